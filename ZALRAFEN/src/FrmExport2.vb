''' <summary>
''' Lets the user pick which selectable fields of tab go into an export and in what order, then
''' passes the chosen fields on. On load, sourcels is filled with the labels of the tab.fields
''' entries whose selectable flag is set. Add and remove buttons and double-clicks move the selected
''' labels between sourcels and destls, and the four ordering buttons move the selected block within
''' destls. btnGo maps each destls label back to a field, collects the fields in mFields in list
''' order, and asks the parent mainExport to open step "3". Load resets mFields and sets mRet to
''' "cancel", so a count appears in mRet only after btnGo succeeds.
''' </summary>
Public Class FrmExport2
    Inherits System.Windows.Forms.UserControl

#Region " Windows 窗体设计器生成的代码 "

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
    End Sub


#End Region

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        maddItem()
    End Sub

    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        mdelItem()
    End Sub

    ''' <summary>
    ''' ParentForm must already be set when Load runs, because its buttons are assigned without a
    ''' null check.
    ''' </summary>
    Private Sub FrmExport2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Enter triggers btnGo and Esc triggers Button7.
        Me.ParentForm.AcceptButton = Me.btnGo
        Me.ParentForm.CancelButton = Me.Button7
        mFields = Nothing
        If Not IsNothing(tab) Then
            If Not IsNothing(tab.fields) Then
                ' sourcels is cleared only when tab and tab.fields both exist; otherwise any items
                ' it already holds remain.
                Me.sourcels.Items.Clear()
                Dim field As webref1.Field
                For Each field In tab.fields
                    If field.selectable Then
                        Me.sourcels.Items.Add(field.label)
                    End If
                Next
            End If
        End If
        mRet = "cancel"
    End Sub

    Private Sub btnTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTop.Click
        Dim index As Integer
        Dim i As Object
        Dim al As New ArrayList()
        Dim tmpal As New ArrayList()
        ' The selected indices are sorted and then removed from highest to lowest, so each removal
        ' leaves the lower indices still waiting to be removed valid.
        For Each index In Me.destls.SelectedIndices
            al.Add(index)
        Next
        al.Sort()
        For i = al.Count - 1 To 0 Step -1
            tmpal.Add(Me.destls.Items(al(i)).Clone())
            Me.destls.Items.RemoveAt(al(i))
        Next
        ' tmpal holds the items last to first, so inserting each one at 0 restores their order.
        ' With A,B,C,D and B,D selected, tmpal is D,B and the result is B,D,A,C.
        For i = 0 To tmpal.Count - 1
            Me.destls.Items.Insert(0, tmpal(i))
            Me.destls.SetSelected(0, True)
        Next
        al.Clear()
        tmpal.Clear()
    End Sub

    Private Sub btnBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBottom.Click
        Dim index As Integer
        Dim i As Object
        Dim al As New ArrayList()
        Dim tmpal As New ArrayList()
        For Each index In Me.destls.SelectedIndices
            al.Add(index)
        Next
        al.Sort()
        For i = al.Count - 1 To 0 Step -1
            tmpal.Add(Me.destls.Items(al(i)).Clone())
            Me.destls.Items.RemoveAt(al(i))
        Next
        For i = 0 To tmpal.Count - 1
            ' tmpal is in reverse order, so it is appended from its end.
            Me.destls.Items.Add(tmpal(tmpal.Count - 1 - i))
            Me.destls.SetSelected(Me.destls.Items.Count - 1, True)
        Next
        al.Clear()
        tmpal.Clear()
    End Sub

    Private Sub btnPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrev.Click
        Dim index As Integer
        Dim i As Object
        Dim al As New ArrayList()
        Dim tmpal As New ArrayList()
        For Each index In Me.destls.SelectedIndices
            al.Add(index)
        Next
        If al.Count = 0 Then Exit Sub
        al.Sort()
        ' Every removed index is above this target, so the removals do not shift it. The loop
        ' inserts tmpal in reverse at one spot, which keeps the block's order. For A,B,C,D with
        ' C,D selected, the target is 1 and the result is A,C,D,B.
        index = al(0) - 1
        If index < 0 Then index = 0
        For i = al.Count - 1 To 0 Step -1
            tmpal.Add(Me.destls.Items(al(i)).Clone())
            Me.destls.Items.RemoveAt(al(i))
        Next
        For i = 0 To tmpal.Count - 1
            Me.destls.Items.Insert(index, tmpal(i))
            Me.destls.SetSelected(index, True)
        Next
        al.Clear()
        tmpal.Clear()
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Dim index As Integer
        Dim i As Object
        Dim al As New ArrayList()
        Dim tmpal As New ArrayList()
        For Each index In Me.destls.SelectedIndices
            al.Add(index)
        Next
        If al.Count = 0 Then Exit Sub
        al.Sort()
        index = al(al.Count - 1) + 1
        If index > Me.destls.Items.Count - 1 Then index = Me.destls.Items.Count - 1
        ' The label after the block is remembered because the removals shift indices. After
        ' removal, the insert point is found just past that label.
        Dim s As String = Me.destls.Items(index)
        For i = al.Count - 1 To 0 Step -1
            tmpal.Add(Me.destls.Items(al(i)).Clone())
            Me.destls.Items.RemoveAt(al(i))
        Next
        ' If the last item was selected, s is removed and not found. The index then keeps its
        ' clamped pre-removal value, which now exceeds the last index, so ycFlag sends the block
        ' to the end. For A,B,C,D with A,B selected, s is C, the index becomes 1, and the result
        ' is C,A,B,D.
        For i = 0 To Me.destls.Items.Count - 1
            If s = Me.destls.Items(i) Then
                index = i + 1
                Exit For
            End If
        Next
        Dim ycFlag As Boolean
        If index > Me.destls.Items.Count - 1 Then
            ycFlag = True
        End If
        For i = 0 To tmpal.Count - 1
            If ycFlag Then
                Me.destls.Items.Add(tmpal(tmpal.Count - 1 - i))
                Me.destls.SetSelected(Me.destls.Items.Count - 1, True)
            Else
                Me.destls.Items.Insert(index, tmpal(i))
                Me.destls.SetSelected(index, True)
            End If
        Next
        al.Clear()
        tmpal.Clear()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' The parent form must be a mainExport, or this cast throws.
        CType(Me.ParentForm(), mainExport).mClose()
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Dim i As Integer
        Dim field As webref1.Field
        ' Each destls label is matched to the first field in tab.fields with an equal label. The
        ' array grows by one per match, so mFields follows the destls order. Labels with no match
        ' are skipped.
        For i = 0 To Me.destls.Items.Count - 1
            For Each field In tab.fields
                If field.label = Me.destls.Items(i) Then
                    If mFields Is Nothing Then
                        ReDim mFields(0)
                    Else
                        ReDim Preserve mFields(mFields.Length)
                    End If
                    mFields(mFields.Length - 1) = field
                    Exit For
                End If
            Next
        Next
        If mFields Is Nothing OrElse mFields.Length < 1 Then
            MsgBox("字段不能为空!!", MsgBoxStyle.Critical, "警告")
        Else
            ' mRet holds the field count as text, for example "4".
            mRet = CStr(mFields.Length)
            CType(Me.ParentForm(), mainExport).mOpen("3")
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        CType(Me.ParentForm(), mainExport).mOpen("1")
    End Sub

    Private Sub mdelItem()
        Dim index As Integer
        Dim i As Object
        Dim al As New ArrayList()
        For Each index In Me.destls.SelectedIndices
            al.Add(index)
        Next
        al.Sort()
        ' The items are appended to sourcels from the highest index down, so selected B,D arrive
        ' as D,B.
        For i = al.Count - 1 To 0 Step -1
            Me.sourcels.Items.Add(Me.destls.Items(al(i)).Clone())
            Me.destls.Items.RemoveAt(al(i))
        Next
        al.Clear()
    End Sub
    Private Sub maddItem()
        Dim index As Integer
        Dim i As Object
        Dim al As New ArrayList()
        For Each index In Me.sourcels.SelectedIndices
            al.Add(index)
        Next
        al.Sort()
        ' The items go to the end of destls in reverse order of their sourcels positions.
        For i = al.Count - 1 To 0 Step -1
            Me.destls.Items.Add(Me.sourcels.Items(al(i)).Clone())
            Me.sourcels.Items.RemoveAt(al(i))
        Next
        al.Clear()
    End Sub

    Private Sub sourcels_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles sourcels.DoubleClick
        maddItem()
    End Sub

    Private Sub destls_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles destls.DoubleClick
        mdelItem()
    End Sub
End Class
