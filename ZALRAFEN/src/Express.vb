''' <summary>
''' Turns a search expression typed for one field into a bracketed SQL-style WHERE condition.
''' getExpress stores the field and operator and passes the text to dealExpress. dealExpress pulls
''' tokens from getOneWord, checks that values alternate with and, or and not, recurses into
''' bracketed groups and turns each value into a condition through SeleSearch. Malformed input
''' throws an exception whose message carries the text from the offending token on.
''' </summary>
Public Class Express
    Dim exp As String
    ''' <summary>
    ''' Field and operator set by getExpress and reused by dealExpress for every value, bracketed
    ''' ones included.
    ''' </summary>
    Dim fname As String
    Dim operator1 As String
    Dim wordCount As Integer
    ''' <summary>
    ''' hadWord tells whether the last item was a value or a group, so two values in a row, a
    ''' leading and/or, or a not after a value all throw. Example with field F and Tj_e: a,b reads
    ''' a, then the comma as or, then b, giving F='a' or F='b'.
    ''' </summary>
    Private Function dealExpress(ByVal exp As String) As String
        'check the express can is effectively
        If exp.Length = 0 Then
            Return ""
        End If

        Dim word As String
        Dim expFir As String
        Dim i As Integer
        Dim startP As Integer
        Dim p As Integer
        Dim r As String = ""
        i = 0
        Dim hadWord As Boolean = False
        While i < exp.Length
            'ex is bracket but key
            word = getOneWord(exp, i)
            ' Doubling single quotes keeps a quote in a value inside the literal that SeleSearch
            ' builds.
            word = word.Replace("'", "''")
            Select Case word.ToLower
                Case "("
                    If hadWord = True Then
                        Throw New Exception("两个数值相郊!" & exp.Remove(0, i - word.Length))
                    End If
                    startP = 1
                    p = 0
                    ' i is already past the opening bracket, so the scan starts at depth 1 and p
                    ' stops just past the matching bracket, making p - 1 the inner length. For
                    ' (a,b),c the inner a,b is converted recursively and i moves to the comma.
                    expFir = exp.Remove(0, i)
                    While startP <> 0 And p < expFir.Length
                        If expFir.Substring(p, 1) = "(" Then startP += 1
                        If expFir.Substring(p, 1) = ")" Then startP -= 1
                        p += 1
                    End While
                    If startP = 0 Then
                        r = r & "(" & dealExpress(expFir.Substring(0, p - 1)) & " ) "
                        i = i + p
                        hadWord = True
                    Else
                        Throw New Exception("表达式括号不对称!左括号多。" & exp.Remove(0, i - word.Length))
                    End If
                Case ")"
                    Throw New Exception("表达式括号不对称! 右括号多。" & exp.Remove(0, i - word.Length))
                Case "and", "or", "not" 'keyword
                    ' not may not follow a value, while and/or must; either way the next token
                    ' must be a value.
                    If hadWord = True Then
                        If word.ToLower = "not" Then
                            Throw New Exception("两个数值相郊!" & exp.Remove(0, i - word.Length))
                        End If

                    Else
                        If word.ToLower = "and" Or word.ToLower = "or" Then
                            Throw New Exception("'" & word & "'前面缺少数值!" & exp.Remove(0, i - word.Length))
                        End If
                    End If
                    r = r & " " & word & " "
                    hadWord = False
                Case Else 'word
                    Dim lr As Integer = r.Length
                    If hadWord Then
                        'if it is or/and/not
                        If word.IndexOf("or") = 0 And word.Length > 2 Then
                            If Char.IsLetter(word.Substring(2, 1)) = False Then
                                r = r & " or "
                                word = word.Remove(0, 2)
                            End If
                        End If
                        If word.IndexOf("and") = 0 And word.Length > 3 Then
                            If Char.IsLetter(word.Substring(3, 1)) = False Then
                                r = r & " and "
                                word = word.Remove(0, 3)
                            End If
                        End If
                        If word.IndexOf("not") = 0 And word.Length > 3 Then
                            If Char.IsLetter(word.Substring(3, 1)) = False Then
                                r = r & " not "
                                word = word.Remove(0, 3)
                            End If
                        End If
                    End If
                    If lr = r.Length Then
                        If hadWord Then Throw New Exception("两个数值相郊!" & exp.Remove(0, i - word.Length))
                        r = r & SeleSearch(fname, operator1, word)
                        hadWord = True
                        wordCount += 1
                    Else
                        ' Rewinding i makes getOneWord read the remainder again as a new token.
                        i = i - word.Length
                        hadWord = False
                    End If
            End Select
        End While
        Return r
    End Function

    ''' <summary>
    ''' Reads one token from position p and advances p past it. Letters, digits, spaces and every
    ''' other character except brackets, commas and double quotes form one run; a bracket is a
    ''' one-character token and a comma returns or. Quoted text returns without its quotes and keeps
    ''' commas and brackets inside; empty quotes give an empty value.
    ''' </summary>
    Private Function getOneWord(ByVal e As String, ByRef p As Integer) As String
        Dim exp As String = e.Remove(0, p)
        Dim [ctype] As Integer
        Dim i As Integer
        Dim got As Boolean
        Dim word As String = ""
        Dim char1 As Char
        i = 0
        got = False
        ' Every type sets got, so the body runs once and shares the final i += 1.
        While i < exp.Length And got = False
            char1 = exp.Substring(i, 1)
            [ctype] = getCharType(char1)
            Select Case [ctype]
                'quto *
                Case 0, 1
                    While ([ctype] = 0 Or [ctype] = 1 Or char1 = "*") And i < exp.Length
                        word = word & char1
                        i += 1
                        If i < exp.Length Then
                            char1 = exp.Substring(i, 1)
                            [ctype] = getCharType(char1)
                        End If
                    End While
                    i -= 1
                    got = True
                Case 2 ', blink and bracket, return
                    word = word & char1
                    got = True
                Case 3 ', or ,
                    word = word & "or"
                    got = True
                Case 4 ' " ", ", quto must ignore ,,,
                    i += 1
                    If i < exp.Length Then char1 = exp.Substring(i, 1)
                    While getCharType(char1) <> 4 And i < exp.Length
                        word = word & char1
                        i += 1
                        If i < exp.Length Then
                            char1 = exp.Substring(i, 1)
                            [ctype] = getCharType(char1)
                        End If
                    End While
                    ' An unclosed quote runs to the end; otherwise the shared increment steps over
                    ' the closing quote.
                    If i >= exp.Length Then
                        i -= 1
                    End If
                    got = True
            End Select
            i += 1
        End While
        p = p + i
        getOneWord = word

    End Function

    ''' <summary>
    ''' 0 covers letters and any character not listed, so spaces and operators join a word.
    ''' </summary>
    Private Function getCharType(ByVal c As Char) As Integer
        If Char.IsLetter(c) Then
            Return 0
        ElseIf Char.IsDigit(c) Then
            Return 1
        ElseIf c = "(" Or c = ")" Then
            Return 2
        ElseIf c = "," Then
            Return 3
        ElseIf c = """" Then
            Return 4
        Else
            Return 0
        End If
    End Function
    Public Function getExpress(ByVal fname As String, ByVal [operator] As String, ByVal strExpress As String)
        Me.fname = fname
        Me.operator1 = [operator]
        exp = strExpress
        wordCount = 0
        Dim r As String
        ' Tj_d text is used as written, and an empty expression with another operator still
        ' compares against an empty value.
        If [operator] = "Tj_d" Or strExpress = "" Then
            wordCount = 1
            r = SeleSearch(fname, [operator], strExpress)
        Else
            r = dealExpress(exp)
        End If
        If r <> "" Then
            r = " ( " & r & " ) "
        End If
        Return r
    End Function

    ''' <summary>
    ''' Compares Field with Keyword as a quoted literal, using the operator the code picks; Tj_s,
    ''' Tj_c and Tj_k use like with % wildcards, so Name, Tj_s, ab gives Name like 'ab%'.
    ''' </summary>
    Public Function SeleSearch(ByVal Field As String, ByVal seTy As String, ByVal Keyword As String) As String
        Dim whe As String
        Select Case seTy
            Case "Tj_e" '=
                whe = Field & "='" & Keyword & "'"
            Case "Tj_n" '!=
                whe = Field & "<>'" & Keyword & "'"
            Case "Tj_s" '以*** 开始
                whe = Field & " like '" & Keyword & "%'"
            Case "Tj_c" '包含
                whe = Field & " like '%" & Keyword & "%'"
            Case "Tj_k" '不包含
                whe = Field & " not like '%" & Keyword & "%'"
            Case "Tj_l" '<
                whe = Field & "<'" & Keyword & "'"
            Case "Tj_g" '>
                whe = Field & ">'" & Keyword & "'"
            Case "Tj_m" '<=
                whe = Field & "<='" & Keyword & "'"
            Case "Tj_h" '>=
                whe = Field & ">='" & Keyword & "'"
            Case "Tj_d"
                whe = Keyword
            ' An unlisted code is used as the operator itself, so > gives Field>'Keyword'.
            Case Else
                whe = Field & seTy & "'" & Keyword & "'"
        End Select
        Return whe
    End Function
End Class
