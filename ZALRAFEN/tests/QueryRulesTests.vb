''' <summary>
''' Checks the query rules. Express turns a field, an operator code and the typed value into a
''' bracketed condition string, and SearchBar lays out condition rows on a host control. Operator
''' codes map to comparisons and likes, the value is quoted with single quotes doubled, commas
''' become or, and brackets with and or not combine parts. Badly placed parts throw with a message.
''' </summary>
Public Class QueryRulesTests
    Private Shared Function Expr(ByVal op As String, ByVal value As String) As String
        Return New Express().getExpress("name", op, value)
    End Function

    <Fact>
    Public Sub EachOperatorMakesItsCondition()
        Assert.Equal(" ( name='abc' ) ", Expr("Tj_e", "abc"))
        Assert.Equal(" ( name<>'abc' ) ", Expr("Tj_n", "abc"))
        Assert.Equal(" ( name like 'abc%' ) ", Expr("Tj_s", "abc"))
        Assert.Equal(" ( name like '%abc%' ) ", Expr("Tj_c", "abc"))
        Assert.Equal(" ( name not like '%abc%' ) ", Expr("Tj_k", "abc"))
        Assert.Equal(" ( name<'12' ) ", Expr("Tj_l", "12"))
        Assert.Equal(" ( name>'12' ) ", Expr("Tj_g", "12"))
        Assert.Equal(" ( name<='12' ) ", Expr("Tj_m", "12"))
        Assert.Equal(" ( name>='12' ) ", Expr("Tj_h", "12"))
        Assert.Equal(" ( name='' ) ", Expr("Tj_e", ""))
    End Sub

    <Fact>
    Public Sub CommasBracketsKeywordsAndQuotesCombineConditions()
        ' A comma splits the value into alternatives joined by or; inside double quotes it stays
        ' part of the value.
        Assert.Equal(" ( name='a' or name='b' ) ", Expr("Tj_e", "a,b"))
        Assert.Equal(" ( (name='a' )  and (name='b' or name='c' )  ) ", Expr("Tj_e", "(a)and(b,c)"))
        Assert.Equal(" ( name='a' or  not (name='b' )  ) ", Expr("Tj_e", "a,not(b)"))
        Assert.Equal(" ( name='a, b' ) ", Expr("Tj_e", """a, b"""))
        Assert.Equal(" ( name='o''k' ) ", Expr("Tj_e", "o'k"))
    End Sub

    <Fact>
    Public Sub UnbalancedOrMisplacedPartsAreRefused()
        ' Each refusal is an exception whose message names the fault; only its start is compared.
        Assert.StartsWith("表达式括号不对称!左括号多。", Assert.ThrowsAny(Of Exception)(Function() Expr("Tj_e", "(a")).Message)
        Assert.StartsWith("表达式括号不对称! 右括号多。", Assert.ThrowsAny(Of Exception)(Function() Expr("Tj_e", "a)")).Message)
        Assert.StartsWith("'and'前面缺少数值!", Assert.ThrowsAny(Of Exception)(Function() Expr("Tj_e", "and(a)")).Message)
        Assert.StartsWith("两个数值相郊!", Assert.ThrowsAny(Of Exception)(Function() Expr("Tj_e", "(a)(b)")).Message)
    End Sub

    <Fact>
    Public Sub SearchBarAddsAndRemovesConditionRows()
        Dim host As New GroupBox
        Dim bar As New SearchBar(host)
        ' Each row adds four controls to the host: a label plus fd, op and va boxes named with the
        ' row index. The field list gains a --不限-- first entry, and two operators give three
        ' items.
        bar.mAddSearch(New String() {"等于", "包含"}, New String() {"名称", "金额"})
        bar.mAddSearch(New String() {"等于", "包含"}, New String() {"名称", "金额"})
        Assert.Equal(2, bar.Count)
        Assert.Equal(8, host.Controls.Count)
        Dim row As SearchBar.Con = bar(1)
        Assert.Equal("查询条件2:", row.mlb.Text)
        Assert.Equal(New String() {"fd1", "op1", "va1"}, New String() {row.mfd.Name, row.mop.Name, row.mva.Name})
        Assert.Equal(45, row.mfd.Top)
        Assert.Equal(New Object() {"--不限--", "名称", "金额"}, row.mfd.Items.Cast(Of Object).ToArray())
        Assert.Equal(0, row.mop.SelectedIndex)
        Assert.Equal(3, row.mop.Items.Count)
        ' Remove drops the last row and its four controls, so va0 of the first row stays on the
        ' host.
        bar.Remove()
        Assert.Equal(1, bar.Count)
        Assert.Equal(4, host.Controls.Count)
        Assert.Same(bar(0).mva, host.Controls("va0"))
    End Sub
End Class
