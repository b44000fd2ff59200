''' <summary>
''' Fixes the output of the text helpers in mString, mString2 and mFormat: cleaning values, building
''' HTML links and fragments, parsing HTML and comma lists, and formatting paging and status text.
''' mDate depends on the thread culture, so its test pins the culture.
''' </summary>
Public Class TextTests
    <Fact>
    Public Sub CleansAndShowsText()
        ' mTrim trims and drops single quotes, while mTrim1 only trims.
        Assert.Equal("ab", mString.mTrim(" a'b "))
        Assert.Equal("a'b", mString.mTrim1(" a'b "))
        Assert.Equal("12%", mString.mPercent(" 12 "))
        Assert.Equal("<a href='mailto:a@b.cn'>a@b.cn</a>", mString.mEmail(" a@b.cn "))
        Assert.Equal("<a href='http://x.cn' target='_blank'>http://x.cn</a>", mString.mHref("http://x.cn"))
        ' Angle brackets are HTML-encoded both in the link target and in its text.
        Assert.Equal("<a href='mailto:a&lt;b&gt;@b.cn'>a&lt;b&gt;@b.cn</a>", mString.mEmail("a<b>@b.cn"))
        Assert.Equal("<a href='x.cn/?a=1&amp;b=&lt;i&gt;' target='_blank'>x.cn/?a=1&amp;b=&lt;i&gt;</a>", mString.mHref("x.cn/?a=1&b=<i>"))
        Assert.Equal("JavaScript:void(0)", mString.mHref("JavaScript:void(0)"))
        Assert.Equal("是", mString.mCheck(1))
        Assert.Equal(12.5D, mString.mInt("12.5"))
        Assert.Equal("7", mString.mIntview("7"))
        Assert.Equal("03,12", mString.mLoc(3, 12))
        Dim merged As String = "a,b"
        ' mMerge changes its ByRef argument and adds only the items it lacks, so a,b merged with
        ' b,c gives a,b,c.
        mString.mMerge(merged, "b,c")
        Assert.Equal("a,b,c", merged)
        Assert.True(mString.mCheckInt("12"))
        Assert.True(mString.mCheckDouble("1.5"))
        Assert.True(mString.mCheckDate("2020-01-02"))
        Assert.Equal("0x9F4F41A848514162050E3D68C1A7ABB441DC2B5", mString.mCode(" abc "))
    End Sub

    <Fact>
    Public Sub EmptyAndInvalidValuesShowNothing()
        For Each v As Object In New Object() {Nothing, DBNull.Value}
            Assert.Equal("", mString.mTrim(v))
            Assert.Equal("", mString.mTrim1(v))
            Assert.Equal("", mString.mPercent(v))
            Assert.Equal("", mString.mDate(v))
        Next
        Assert.Equal("", mString.mEmail("  "))
        Assert.Equal("", mString.mHref(Nothing))
        Assert.Equal("否", mString.mCheck("0"))
        Assert.Equal(0D, mString.mInt("abc"))
        Assert.Equal("", mString.mIntview("abc"))
        Assert.False(mString.mCheckInt("x"))
        Assert.False(mString.mCheckDouble("x"))
        Assert.False(mString.mCheckDate("x"))
        Dim merged As String = ""
        mString.mMerge(merged, "c")
        Assert.Equal("c", merged)
    End Sub

    <Fact>
    Public Sub DateHidesTheEmptyDate()
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' A cloned zh-CN culture with the pattern yyyy-M-d fixes mDate's output, and the Finally
        ' restores the thread culture for the other tests.
        Dim zh As CultureInfo = CType(New CultureInfo("zh-CN").Clone(), CultureInfo)
        zh.DateTimeFormat.ShortDatePattern = "yyyy-M-d"
        zh.DateTimeFormat.DateSeparator = "-"
        Thread.CurrentThread.CurrentCulture = zh
        Try
            Assert.Equal("2020-3-4", mString.mDate(" 2020-03-04 "))
            ' 1900-01-01 counts as the empty date and shows as nothing.
            Assert.Equal("", mString.mDate("1900-01-01"))
            Assert.Equal("", mString.mDate("no date"))
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub ParsesHtmlAndLists()
        Assert.Equal("a.gif,b.png", mString2.mGetImgSrc("<img src='a.gif'><IMG SRC = b.png>"))
        Assert.Equal("a@b.cn,c.d@e.com.cn", mString2.mGetEmail("to a@b.cn or c.d@e.com.cn"))
        Dim mail As String = "name: a@b.cn;"
        ' On success the ByRef argument is replaced by the address found in it.
        Assert.True(mString2.misVaildateEmail(mail))
        Assert.Equal("a@b.cn", mail)
        Assert.False(mString2.misVaildateEmail("none"))
        Assert.Equal("a,b,c", mString2.mInsert("a,b,a", "b,c"))
        Assert.Equal("a,b", mString2.mReRange(",a,,b,"))
        ' A | follows every second separator, giving 1,2, then 3,4, then the rest.
        Assert.Equal("1,2,|3,4,|5", mString2.mFindString("1,2,3,4,5", ",", "|", 2))
        ' Only text between a complete pair of markers is taken, so the unclosed [c is ignored.
        Assert.Equal("a,b", mString2.mGetMidStr("[a] [b] [c", "[", "]"))
        Assert.Equal(New String() {"a", "b"}, mString2.mGetMidStrA("[a] [b] [c", "[", "]"))
        ' Everything from = up to the next ; is replaced by the given text, here =?.
        Assert.Equal("id=?;name=?;", mString2.mClearString("id=1;name=two;", "=", ";", "=?"))
        Assert.Equal("a=;b=;c=;", mString2.mClearString("a=123;b=4;c=5;", "=", ";", "="))
        ' The style block, the tags and the entity are removed, spaces are dropped, and the result
        ' is wrapped in ~.
        Assert.Equal("~Hithere~", mString2.mFilter("<style>p{}</style><p>Hi &amp; there</p>"))
    End Sub

    <Fact>
    Public Sub FilterImgPointsRelativeImagesAtWebURL()
        Dim html As String = "<img src='/p/a.gif'><img src=img/b.gif><img src='http://x.cn/c.gif'>"
        Dim expected As String = "<img src='http://www.crm.test/p/a.gif'><img src=http://www.crm.test/img/b.gif><img src='http://x.cn/c.gif'>"
        Dim s1 As String = html
        mString2.mFilterImg(s1)
        Assert.Equal(expected, s1)
        Dim s2 As String = html
        mString.mFilterImg(s2)
        Assert.Equal(expected, s2)
        ' Each repeated source is rewritten once and never prefixed twice, and the mString and
        ' mString2 versions must agree.
        Dim repeated As String = "<img src='a.gif'><img src='p/a.gif'><img src='a.gif'><img src='https://x.cn/d.gif'>"
        expected = "<img src='http://www.crm.test/a.gif'><img src='http://www.crm.test/p/a.gif'><img src='http://www.crm.test/a.gif'><img src='https://x.cn/d.gif'>"
        Dim s3 As String = repeated, s4 As String = repeated
        mString2.mFilterImg(s3)
        mString.mFilterImg(s4)
        Assert.Equal(expected, s3)
        Assert.Equal(expected, s4)
    End Sub

    <Fact>
    Public Sub SplitKeepsEachPieceWithinItsWidth()
        ' With width 5 the expected pieces are nine characters long, and an empty input gives
        ' Nothing.
        Assert.Equal(New String() {"abcdefghi", "jklmnopqr", "st"}, mString2.mSplit("abcdefghijklmnopqrst", 5))
        Assert.Equal(New String() {"ab"}, mString2.mSplit("ab", 5))
        Assert.Null(mString2.mSplit("", 5))
    End Sub

    <Fact>
    Public Sub FormatsPagesPricesStatusAndStars()
        ' Page 3, at 20 per page with 5 items on it, covers records 41 to 45: (3 - 1) * 20 + 1 and
        ' 40 + 5.
        Assert.Equal("满足查询条件共有<font color=red>45</font>条记录 ,这是第41-45条", mFormat.mPage_items(45, 3, 20, 5))
        Assert.Equal("满足查询条件共有<font color=red>0</font>条记录 ,这是第0 -0条", mFormat.mPage_items(0, 0, 20, 0))
        ' The first page has no backward link and the last has no forward link; the links call
        ' fNav with 1 or -1.
        Assert.Equal("前一页&nbsp;&nbsp;<B>1</B>/<B>3</B>&nbsp;&nbsp;<a href='javascript:fNav(2,1)' class=a2>后一页</a>", mFormat.mPage_pages(1, 3))
        Assert.Equal("<a href='javascript:fNav(2,-1)' class=a1>前一页</a>&nbsp;&nbsp;<B>3</B>/<B>3</B>&nbsp;&nbsp;后一页", mFormat.mPage_pages(3, 3))
        Assert.Equal("<img src=images/star_b.gif><img src=images/star_b.gif><img src=images/star_b.gif><img src=images/star_d.gif><img src=images/star_d.gif>", mFormat.mPage_image(3))
        Assert.Equal("面议", mFormat.mPrice("¥", 0))
        Assert.Equal("¥1,234.00", mFormat.mPrice("¥", 1234))
        Assert.Equal("<span style='color:#ff0000'>未发布</span>", mFormat.mStat(0, "1"))
        Assert.Equal("<span style='color:#ff0000'>未回复</span>", mFormat.mStat(1, "0"))
        ' 0 with "0" gives Nothing, while mStat1 gives plain text without the red span.
        Assert.Null(mFormat.mStat(0, "0"))
        Assert.Equal("已发布", mFormat.mStat1(1, "1"))
        Assert.Equal("未回复", mFormat.mStat1(1, "0"))
    End Sub
End Class
