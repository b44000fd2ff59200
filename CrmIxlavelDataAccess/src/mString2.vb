Imports Microsoft.VisualBasic
Imports System
Imports System.Text
Imports System.Text.RegularExpressions
''' <summary>
''' Most members take or return comma-separated strings, and none of them keeps state between calls.
''' </summary>
Public Class mString2

    Public Shared Function mFilterImg(ByRef shtml As String) As String
        Dim sweburl As String = mGlobals.mGetConfigure("WebURL")
        Dim mImgSrc As String = mGetImgSrc(shtml)
        If mImgSrc <> "" Then
            Dim mImgArr() As String = mImgSrc.Split(",")
            For Each mImg As String In mImgArr
                Dim mImgnew As String = Replace(mImg, "http://" & sweburl, "", 1, -1, CompareMethod.Text)
                If Not Left(mImg, 7) = "http://" AndAlso Not Left(mImg, 8) = "https://" Then
                    If Left(mImgnew, 1) = "/" Then
                        mImgnew = "http://" & sweburl & mImgnew
                    Else
                        mImgnew = "http://" & sweburl & "/" & mImgnew
                    End If
                    ' Only src values that are the whole of mImg change, so a repeated or a longer
                    ' path is not rewritten twice.
                    shtml = Regex.Replace(shtml, "(src\s*=\s*[""']?)" & Regex.Escape(mImg) & "(?=[""'\s>]|$)", Function(m As Match) m.Groups(1).Value & mImgnew, RegexOptions.IgnoreCase)
                End If
            Next
        End If
    End Function

    Public Shared Function mGetImgSrc(ByRef shtml As String) As String
        Dim rStr As String
        Dim regImg As Regex
        ' Group 1 is either a quoted value, ended by a quote or '>', or an unquoted run that ends
        ' at whitespace or '>'; any src attribute matches, not only those of img tags.
        regImg = New Regex("src\s*=\s*(?:[""'](?<1>[^""']*)[""'>]|(?<1>[^\s>]*))", RegexOptions.IgnoreCase + RegexOptions.Compiled)
        If shtml = "" Then
            Return ""
        End If
        Dim mm As Match
        mm = regImg.Match(shtml)
        ' Values are joined with commas, so callers that Split on "," break apart a src that
        ' contains a comma; with no match, rStr stays unset, which VB's = treats as empty.
        While mm.Success
            If rStr = "" Then
                rStr = mm.Groups(1).Value
            Else
                rStr = rStr & "," & mm.Groups(1).Value
            End If
            mm = mm.NextMatch
        End While
        Return rStr
    End Function

    Public Shared Function mGetEmail(ByRef email As String) As String
        Dim remail As String
        Dim regemail As Regex
        ' An address here is word characters with optional - + . joins, an @, and a domain holding
        ' at least one dot, so "a@b" alone doesn't match.
        regemail = New Regex("(?<1>\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*)", RegexOptions.IgnoreCase + RegexOptions.Compiled)
        Dim memail As Match
        If email = "" Then
            Return ""
        End If
        memail = regemail.Match(email)
        ' Every address found is added in order, duplicates included, so two addresses separated
        ' by "; " come back as one string joined by ",".
        While memail.Success
            If Not memail.Groups(1).Value = "" Then
                If remail = "" Then
                    remail = memail.Groups(1).Value
                Else
                    remail = remail & "," & memail.Groups(1).Value
                End If

            End If
            memail = memail.NextMatch
        End While
        Return remail
    End Function

    Public Shared Function misVaildateEmail(ByRef email As String) As Boolean
        Dim regemail As Regex
        Dim memail As Match

        If email = "" Then
            Return False
        End If

        regemail = New Regex("(?<1>\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*)", RegexOptions.IgnoreCase + RegexOptions.Compiled)
        memail = regemail.Match(email)
        ' Success means an address appears anywhere in the text, not that the whole text is one;
        ' email is then narrowed to the first match, which drops any surrounding words or
        ' brackets.
        If memail.Success Then
            email = memail.Groups(1).Value
            regemail = Nothing
            Return True
        Else
            regemail = Nothing
            Return False
        End If
    End Function

    ''' <summary>
    ''' Merges two comma lists in order and drops repeats from both, so "a,a,b" and "b,c" give
    ''' "a,b,c"; if either argument is empty, the other comes back unchanged, repeats included.
    ''' </summary>
    Public Shared Function mInsert(ByVal source As String, ByVal mValue As String) As String
        Dim rstr As String
        Dim ior As String()
        Dim ins As String()
        Dim i As String
        Dim mRes() As String
        Dim v As String

        If mValue = "" Then
            Return source
        End If
        If source = "" Then
            Return mValue
        End If

        ior = source.Split(",")
        ins = mValue.Split(",")
        For Each i In ior
            If mRes Is Nothing Then
                ReDim mRes(0)
                mRes(0) = i
            Else
                If System.Array.IndexOf(mRes, i) = -1 Then
                    ' The array grows by one slot for each new item, and IndexOf needs an exact
                    ' case-sensitive match, so "A" and "a" both stay.
                    ReDim Preserve mRes(mRes.Length)
                    mRes(mRes.Length - 1) = i
                End If
            End If
        Next
        For Each i In ins
            If mRes Is Nothing Then
                ReDim mRes(0)
                mRes(0) = i
            Else
                If System.Array.IndexOf(mRes, i) = -1 Then
                    ReDim Preserve mRes(mRes.Length)
                    mRes(mRes.Length - 1) = i
                End If
            End If
        Next
        For Each v In mRes
            If rstr = "" Then
                rstr = v
            Else
                rstr = rstr & "," & v
            End If
        Next

        Return rstr
    End Function

    Public Shared Function mReRange(ByVal mValue As String) As String
        If mValue = "" Then
            Return ""
        End If
        Dim mv() As String
        Dim i As String
        Dim r As String
        mv = mValue.Split(",")

        ' Drops empty items, so ",a,,b," gives "a,b"; items made of spaces are kept, and a list of
        ' only commas gives an unset string.
        For Each i In mv
            If Not i = "" Then
                If r = "" Then
                    r = i
                Else
                    r = r & "," & i
                End If
            End If
        Next
        Return r
    End Function

    '在源字符串中按照特定格式搜索插入字符串
    Public Shared Function mFindString(ByVal InputString As String, ByVal MatchString As String, ByVal InsertString As String, ByVal intCount As Integer) As String

        ' Inserts InsertString after every intCount-th occurrence of MatchString, so "a,b,c,d"
        ' with ",", "|" and 2 gives "a,b,|c,d". After each insertion, the finished part moves into
        ' arr and the search starts again on the remainder; an intCount of zero or less never
        ' matches, so the input comes back unchanged.
        Dim i As Integer
        Dim CurPos As Integer
        Dim arr As String
        i = 0 '起始插入位置 
        CurPos = 0 '已插入次数 
        Do While True
            i = InputString.IndexOf(MatchString, i)
            If i = -1 Then Exit Do
            i = i + MatchString.Length
            CurPos += 1
            If CurPos = intCount Then
                arr += Mid(InputString, 1, i) + InsertString
                InputString = Right(InputString, InputString.Length - i)
                ' A remainder shorter than MatchString can't hold another match, so the loop stops
                ' and the remainder is appended as it is.
                If InputString.Length < MatchString.Length Then Exit Do
                CurPos = 0
                i = 0
            End If
        Loop
        Return arr & InputString
    End Function

    '查找Start，End之间的子字符串，以逗号分隔返回
    Public Shared Function mGetMidStr(ByVal InputString As String, _
                                        ByVal StartString As String, _
                                        ByVal EndString As String, _
                                        Optional ByVal isFilter As Boolean = True) As String

        ' Collects the text between each StartString and the next EndString, searching without
        ' regard to case and resuming after each end marker, so "[a][b]" with "[" and "]" gives
        ' "a,b". A start marker with no end after it is ignored.
        Dim varLen, varPos, varEnd As Integer
        Dim varNextStr As String

        Dim varNextPos As Integer = 1

        If InputString = "" Then
            Return ""
        End If

        Do While True
            varPos = InStr(varNextPos, InputString, StartString, CompareMethod.Text)
            If (varPos = 0) Then Exit Do
            varEnd = InStr(varPos + 1, InputString, EndString, CompareMethod.Text)
            If (varEnd = 0) Then Exit Do
            varLen = varEnd - varPos
            If varLen < 1 Then Exit Do
            If Not varNextStr = "" Then
                varNextStr = varNextStr & "," & Mid(InputString, varPos + StartString.Length, varEnd - varPos - StartString.Length)
            Else
                varNextStr = Mid(InputString, varPos + StartString.Length, varEnd - varPos - StartString.Length)
            End If

            varNextPos = varEnd + 1
        Loop

        Return varNextStr
    End Function

    ''' <summary>
    ''' Runs the same search as mGetMidStr but returns the pieces as an array, so a piece that
    ''' contains a comma stays whole; Nothing comes back for empty input or no match.
    ''' </summary>
    Public Shared Function mGetMidStrA(ByVal InputString As String, _
                                      ByVal StartString As String, _
                                      ByVal EndString As String, _
                                      Optional ByVal isFilter As Boolean = True) As String()

        Dim varLen, varPos, varEnd As Integer
        Dim varNextStr() As String

        Dim varNextPos As Integer = 1

        If InputString = "" Then
            Return Nothing
        End If

        Do While True
            varPos = InStr(varNextPos, InputString, StartString, CompareMethod.Text)
            If (varPos = 0) Then Exit Do
            varEnd = InStr(varPos + 1, InputString, EndString, CompareMethod.Text)
            If (varEnd = 0) Then Exit Do
            varLen = varEnd - varPos
            If varLen < 1 Then Exit Do
            If varNextStr Is Nothing Then
                ReDim varNextStr(0)
            Else
                ReDim Preserve varNextStr(varNextStr.Length)
            End If
            varNextStr(varNextStr.Length - 1) = Mid(InputString, varPos + StartString.Length, varEnd - varPos - StartString.Length)

            varNextPos = varEnd + 1
        Loop

        Return varNextStr
    End Function

    ''' <summary>
    ''' Replaces each span that runs from StartString up to, but not including, EndString, so
    ''' "a&lt;x&gt;b" with "&lt;", "&gt;" and "-" gives "a-&gt;b". Markers are found without regard
    ''' to case, but Replace swaps every exact copy of the span in the whole string at once.
    ''' </summary>
    Public Shared Function mClearString(ByVal InputString As String, _
                                        ByVal StartString As String, _
                                        ByVal EndString As String, _
                                        ByVal ReplaceString As String) As String
        Dim varPos, varEnd As Integer
        Dim varOldStr As String
        Dim varNextPos As Integer = 1
        Do While True
            varOldStr = InputString
            varPos = InStr(varNextPos, InputString, StartString, CompareMethod.Text)
            If (varPos = 0) Then Exit Do
            varEnd = InStr(varPos, InputString, EndString, CompareMethod.Text)
            If (varEnd = 0) Then Exit Do
            varOldStr = Mid(InputString, varPos, varEnd - varPos)
            InputString = Replace(InputString, varOldStr, ReplaceString)
            ' The next search starts after the replacement, in the changed string.
            varNextPos = varPos + Len(ReplaceString)
        Loop
        Return InputString
    End Function

    '过滤营销文章的过滤
    Public Shared Function mFilter(ByRef mInputStr As String) As String
        ' Reduces article HTML to its text. Style blocks go first, because the tag pass below
        ' would remove only their tags and leave the CSS. Every other tag becomes "~", and then
        ' all whitespace, encoded tags and named entities are removed, so "<p>Hi there</p>" gives
        ' "~Hithere~" while numeric entities such as &#39; stay. The result also replaces
        ' mInputStr.
        If mInputStr = "" Then
            Return mInputStr
        End If
        '过滤style!
        mInputStr = Regex.Replace(mInputStr, "<style(.|\n)*?</style>", "", RegexOptions.IgnoreCase)
        '过滤html标签
        mInputStr = Regex.Replace(mInputStr, "<(.|\n)*?>", "~", RegexOptions.IgnoreCase)
        '过滤空白字符
        mInputStr = Regex.Replace(mInputStr, "\s", "", RegexOptions.IgnoreCase)
        '过滤转义后的标签
        mInputStr = Regex.Replace(mInputStr, "&lt;(.|\n)*?&gt;", "", RegexOptions.IgnoreCase)
        '过滤&rsquo
        mInputStr = Regex.Replace(mInputStr, "&[a-zA-Z]+;", "", RegexOptions.IgnoreCase)
        Return mInputStr
    End Function

    Public Shared Function mSplit(ByRef mInputStr As String, ByVal wd As Integer) As String()
        Dim mRtn() As String
        Dim pos As Integer
        Dim c As Integer
        If mInputStr = "" Then
            Return Nothing
        End If
        c = mInputStr.Length

        pos = 1
        While pos <= c
            If mRtn Is Nothing Then
                ReDim mRtn(0)
            Else
                ReDim Preserve mRtn(mRtn.Length)
            End If
            Dim l As Integer = wd
            Dim ss As String
            Do
                ss = Mid(mInputStr, pos, l)
                ' Each piece starts at wd characters and grows by one character until its size in
                ' Encoding.Default bytes, which follow the machine's code page, exceeds wd*2-2 or
                ' the text runs out. The character that crosses the limit stays in the piece, so
                ' wd 5 and single-byte "abcdefghijkl" give "abcdefghi" and "jkl".
                If System.Text.Encoding.Default.GetBytes(ss).Length > wd * 2 - 2 OrElse pos + l > c Then
                    Exit Do
                Else
                    l += 1
                End If
            Loop
            pos += l
            mRtn(mRtn.Length - 1) = ss
        End While
        Return mRtn
    End Function
End Class
