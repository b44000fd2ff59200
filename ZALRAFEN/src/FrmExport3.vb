Imports Crm_Ixlavel.DataAccess
Public Class FrmExport3

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
    End Sub

    Dim mSearch As SearchBar

    Dim mfd As String()
    Dim mfdtype As String()
    Dim mfdname As String()
    Dim mpreSql As String

    ''' <summary>
    ''' Builds three parallel arrays (label, type, column name at the same index for each field)
    ''' from tab.fields, and the select prefix "select id,&lt;columns&gt; from &lt;table&gt;" from
    ''' mFields and mCurTab.
    ''' </summary>
    Private Sub mBind()
        '准备数据源
        mpreSql = "select id "
        mGetWs()

        For Each f As webref1.Field In tab.fields
            ' Each pass grows the arrays by one slot and fills the last index. The first pass
            ' allocates length 1, so three fields give arrays of length 3.
            If mfd Is Nothing Then
                ReDim mfd(0)
                ReDim mfdtype(0)
                ReDim mfdname(0)
            Else
                ReDim Preserve mfd(mfd.Length)
                ReDim Preserve mfdtype(mfdtype.Length)
                ReDim Preserve mfdname(mfdname.Length)
            End If
            mfd(mfd.Length - 1) = f.label
            mfdtype(mfdtype.Length - 1) = f.type
            mfdname(mfdname.Length - 1) = f.nameField
        Next
        '添加列域
        For Each f As webref1.Field In mFields
            mpreSql &= "," & f.nameField

        Next

        '添加表
        mpreSql &= " from " & mCurTab
    End Sub

    Private Sub FrmExport3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ParentForm.AcceptButton = Me.btnSearch
        ParentForm.CancelButton = Me.Button7
        mSearch = New SearchBar(g1)
        mBind()
        ' Five search rows are created, each offering the same operators and field labels.
        mSearch.mAddSearch(mOp, mfd)
        mSearch.mAddSearch(mOp, mfd)
        mSearch.mAddSearch(mOp, mfd)
        mSearch.mAddSearch(mOp, mfd)
        mSearch.mAddSearch(mOp, mfd)
    End Sub

    Private Function mGetFilter(ByVal fd As String, ByVal op As String, ByVal value As String) As String
        Return New Express().getExpress(fd, op, value)
    End Function

    Private Function mGetWhereStr() As String
        ' The constant "1=1" lets every condition be appended uniformly with " and ", and gives a
        ' valid clause when no row is filled.
        Dim mstr As String = " where 1=1  "
        Dim i As Integer
        Dim strfd, strtype, strop, strva, strctl As String
        Dim j, k As Integer
        For i = 0 To mSearch.Count - 1
            j = mSearch.Item(i).mfd.SelectedIndex
            k = mSearch.Item(i).mop.SelectedIndex
            ' Index 0 in either dropdown means nothing chosen, and the row is skipped. Otherwise
            ' the dropdown sits one ahead of the arrays, so j=3 reads mfdname(2).
            If j > 0 AndAlso k > 0 Then
                strfd = mfdname(j - 1)
                strtype = mfdtype(j - 1)
                strop = mOpE(k - 1)
                strva = mTrim(mSearch.Item(i).mva.Text)
                strctl = strtype.ToLower
                Select Case strctl

                    Case "数字", "百分比"

                        ' For number and percentage fields, single quotes are stripped from the
                        ' expression so the value is compared unquoted.
                        mstr &= " and " & Replace(mGetFilter(strfd, strop, strva), "'", "")
                    Case Else
                        mstr = mstr & " and " & mGetFilter(strfd, strop, strva)
                End Select
            End If
        Next
        Return mstr & " order by id desc "

    End Function

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click


        mGetWs()
        ' mpreSql must already have been built by mBind during Load. The query result is stored in
        ' ds before the parent form is closed.
        mSelectStr = mpreSql & mGetWhereStr()
        ds = ws.query(mSelectStr)
        CType(ParentForm, mainExport).mClose()

    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        CType(ParentForm, mainExport).mClose()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Asks the parent export form to switch to the view identified by "2".
        CType(ParentForm, mainExport).mOpen("2")
    End Sub
End Class
