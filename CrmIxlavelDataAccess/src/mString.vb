''' <summary>
''' Turns raw field values, which may be DBNull or Nothing, into display or comparison strings, and
''' also merges comma-separated lists and rewrites image sources in HTML. Several formatters pass
''' the value through mTrim first, so DBNull and Nothing become an empty string and an empty input
''' gives an empty output. mTrim also drops every single quote, so quotes never reach the hash, link
''' or email output. mFilterImg gets its src list from mString2.mGetImgSrc and its host from the
''' WebURL setting, and hands its result back through its ByRef argument. The mCheck functions test
''' a value only by trying to assign it to a typed local.
''' </summary>
Public Class mString

    ''' <summary>
    ''' Appends to mSource each item of mDest that isn't in mSource's original list, so "a,b" and
    ''' "b,c" give "a,b,c". msArr isn't refreshed while items are appended, so an item repeated in
    ''' mDest is appended each time it appears.
    ''' </summary>
    Public Shared Sub mMerge(ByRef mSource As String, ByVal mDest As String)
        Dim msArr() As String
        Dim mdArr() As String
        Dim md As String
        Dim index As Integer

        If mDest = "" Then
        ElseIf mSource = "" Then
            mSource = mDest
        Else
            msArr = mSource.Split(",")
            mdArr = mDest.Split(",")
            For Each md In mdArr
                index = System.Array.IndexOf(msArr, md)
                If index = -1 Then
                    mSource = mSource & "," & md
                Else
                    If Not msArr(index) = md Then
                        mSource = mSource & "," & md
                    End If
                End If
            Next
            msArr = Nothing
            mdArr = Nothing
        End If
    End Sub

    Public Shared Function mFilterImg(ByRef shtml As String) As String
        Dim sweburl As String = mGlobals.mGetConfigure("WebURL")
        Dim mImgSrc As String = mString2.mGetImgSrc(shtml)
        Dim mImgnew As String
        If mImgSrc <> "" Then
            Dim mImgArr() As String = mImgSrc.Split(",")
            For Each mImg As String In mImgArr
                If Not Left(mImg, 7) = "http://" AndAlso Not Left(mImg, 8) = "https://" Then
                    mImgnew = Replace(mImg, "http://" & sweburl, "", 1, -1, CompareMethod.Text)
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

    ' 根据行列获取坐标
    Public Shared Function mLoc(ByVal row As Integer, ByVal col As Integer) As String
        ' Pads row and column to at least two digits each, so row 3 and column 12 give "03,12",
        ' while values above 99 keep all their digits.
        Dim mLocR As String
        If row > 9 Then
            mLocR = row.ToString
        Else
            mLocR = "0" & row.ToString
        End If
        mLocR = mLocR & ","
        If col > 9 Then
            mLocR = mLocR & col.ToString
        Else
            mLocR = mLocR & "0" & col.ToString
        End If
        Return mLocR
    End Function

    ' 普通文本
    Public Shared Function mTrim1(ByVal mvalue As Object) As String
        If IsDBNull(mvalue) Or mvalue Is Nothing Then
            Return ""
        Else
            Return mvalue.ToString.Trim
        End If
    End Function

    Public Shared Function mTrim(ByVal mvalue As Object) As String
        If IsDBNull(mvalue) Or mvalue Is Nothing Then
            Return ""
        Else
            ' Unlike mTrim1, this also deletes every single quote, so "it's" becomes "its".
            Return Replace(mvalue.ToString.Trim, "'", "")
        End If
    End Function

    ' 百分比
    Public Shared Function mPercent(ByVal mvalue As Object) As String
        If IsDBNull(mvalue) Or mvalue Is Nothing Then
            Return ""
        Else
            ' The value isn't checked to be a number; " 12.5 " becomes "12.5%".
            Return mvalue.ToString.Trim & "%"
        End If
    End Function

    ' 日期
    Public Shared Function mDate(ByVal mvalue As Object) As String
        Dim mv As String
        Try
            If IsDBNull(mvalue) Or mvalue Is Nothing Then
                mv = ""
            Else
                ' ToShortDateString follows the current culture, so the "1900-1-1" placeholder is
                ' blanked only where the short date form looks like that; text that isn't a date
                ' goes to the Catch and also gives "".
                mv = CDate(mvalue.ToString.Trim).ToShortDateString
                If mv = "1900-1-1" Then mv = ""
            End If
        Catch ex As Exception
            mv = ""
        End Try

        Return mv
    End Function

    ' 密码
    Public Shared Function mCode(ByVal mvalue As Object) As String
        Dim buffer As Byte()
        Dim result As String
        Dim i As Integer
        Dim sha1 As System.Security.Cryptography.SHA1
        Dim mstring As String

        Try
            buffer = Nothing
            sha1 = System.Security.Cryptography.SHA1.Create()
            mstring = mTrim(mvalue)
            ' The trimmed, quote-stripped text is hashed as UTF-16 little-endian bytes, so
            ' Nothing, DBNull and "" all hash the empty text instead of failing.
            buffer = sha1.ComputeHash(System.Text.Encoding.Unicode.GetBytes(mstring))
            mstring = "0x"
            For i = 0 To buffer.Length - 1
                ' Hex doesn't pad, so a byte of 10 adds "A" rather than "0A", and the result is
                ' "0x" plus 20 to 40 hex digits.
                mstring = mstring & Hex(buffer(i))
            Next
            result = mstring
        Catch ex As Exception
            result = ""
        End Try

        Return result
    End Function

    ' EMAIL
    Public Shared Function mEmail(ByVal mvalue As Object) As String
        ' 去除首尾空格
        mvalue = mTrim(mvalue)
        If Not mvalue = "" Then
            mvalue = WebUtility.HtmlEncode(mvalue)
            Return "<a href='mailto:" & mvalue & "'>" & mvalue & "</a>"
        Else
            Return ""
        End If
    End Function

    ' 超链接
    Public Shared Function mHref(ByVal mvalue As Object) As String
        ' 去除首尾空格
        mvalue = mTrim(mvalue)
        If Not mvalue = "" Then
            ' A value with a scheme other than http, https, ftp or mailto is shown as text, not as a link.
            Dim mscheme As Integer = mvalue.IndexOfAny(":/?#".ToCharArray)
            Dim mtext As String = WebUtility.HtmlEncode(mvalue)
            If mscheme > -1 AndAlso mvalue.Chars(mscheme) = ":" AndAlso System.Array.IndexOf(New String() {"http", "https", "ftp", "mailto"}, mvalue.Substring(0, mscheme).ToLower) = -1 Then Return mtext
            Return "<a href='" & mtext & "' target='_blank'>" & mtext & "</a>"
        Else
            Return ""
        End If
    End Function

    ' 是否
    Public Shared Function mCheck(ByVal mvalue As Object) As String
        mvalue = mTrim(mvalue)
        ' Only the exact trimmed text "1" counts as yes; empty, DBNull and "true" all give "否".
        If mvalue = "1" Then
            Return "是"
        Else
            Return "否"
        End If
    End Function

    ' 数字显示
    Public Shared Function mIntview(ByVal mvalue As Object) As String
        ' mInt gives 0 for anything it can't convert, and any zero, including 0.00, equals "0", so
        ' both show as empty.
        mvalue = mInt(mvalue)
        If Not mvalue = "0" Then
            Return mvalue
        Else
            Return ""
        End If
    End Function

    ' 获取数字
    Public Shared Function mInt(ByVal mvalue As Object) As Decimal
        Try
            ' DBNull or text such as "abc" throws and gives 0, and Nothing converts to 0.
            Return CDec(mvalue)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function mCheckInt(ByVal mvalue As Object) As Boolean
        Dim mtmp As Integer
        Dim mrtn As Boolean = True
        Try
            ' The late-bound assignment converts and rounds, so "3.7" passes; DBNull, text that
            ' isn't a number and values outside Integer range throw and give False, while Nothing
            ' becomes 0 and passes.
            mtmp = mvalue
        Catch ex As Exception
            mrtn = False
        End Try
        Return mrtn
    End Function

    Public Shared Function mCheckDouble(ByVal mvalue As Object) As Boolean
        Dim mtmp As Double
        Dim mrtn As Boolean = True
        Try
            mtmp = mvalue
        Catch ex As Exception
            mrtn = False
        End Try
        Return mrtn
    End Function

    Public Shared Function mCheckDate(ByVal mvalue As Object) As Boolean
        Dim mtmp As DateTime
        Dim mrtn As Boolean = True
        Try
            ' Strings are parsed with the current culture, and Nothing becomes the default date
            ' and passes.
            mtmp = mvalue
        Catch ex As Exception
            mrtn = False
        End Try
        Return mrtn
    End Function

End Class
