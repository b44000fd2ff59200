''' <summary>
''' Lists the remote data objects a user can pick and hands the chosen one to the parent mainExport
''' form. The list is filled on load from the shared globaltab array, or by a worker thread started
''' from btnGet that describes every object type. The names go to mTabValue, the labels to
''' GlobalList and the full descriptions to globaltab, all at the same indices. The thread reports
''' through the ehThreadStatus event, handled by Status, while Timer1 advances the progress bar and
''' gives up at 100 unless Status has set mExit first.
''' </summary>
Public Class MSForms
    ''' <summary>
    ''' Object names at the same indices as the list items, so btnNext can use SelectedIndex for
    ''' both.
    ''' </summary>
    Dim mTabValue() As String
    Public Event ehThreadStatus(ByVal mstat As Integer)
    ''' <summary>
    ''' Set when a fetch finishes, so Timer1 stops without reporting a timeout.
    ''' </summary>
    Dim mExit As Boolean
    ''' <summary>
    ''' -1 stops Timer1 and shows the no-objects warning; any other value sets mExit so the next
    ''' tick stops the timer.
    ''' </summary>
    Public Sub Status(ByVal mstat As Integer)
        ' The refresh thread raises the event; the page's controls are changed on its own thread.
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(New ehThreadStatusEventHandler(AddressOf Status), mstat)
            Exit Sub
        End If
        pg1.Value = 100
        btnGet.Enabled = True
        If mstat = -1 Then
            Timer1.Enabled = False
            MsgBox("没有可访问对象!!", MsgBoxStyle.Critical, "警告")
        Else
            mExit = True
        End If
    End Sub

    Private Sub MSForms_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ParentForm.AcceptButton = btnGet
        Me.ParentForm.CancelButton = Button2
        ' Reuses descriptions from an earlier fetch instead of calling the service again.
        If Not globaltab Is Nothing Then
            mTabValue = Nothing
            Dim tab As webref1.DescribeSObjectResult
            For Each tab In globaltab
                If mTabValue Is Nothing Then
                    ReDim mTabValue(0)
                Else
                    ' Grows the array by one slot while keeping the earlier names.
                    ReDim Preserve mTabValue(mTabValue.Length)
                End If
                mTabValue(mTabValue.Length - 1) = tab.name
                GlobalList.Items.Add(tab.label)
            Next
        Else
            btnGet.Text = "得到数据对象"
        End If
        If GlobalList.Items.Count < 1 Then
            btnNext.Enabled = False
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        CType(Me.ParentForm, mainExport).mClose()
    End Sub
    ''' <summary>
    ''' Runs on a worker thread, so list, button and progress changes go through Invoke.
    ''' </summary>
    Private Sub mGetObjects()
        Dim recType As String
        Try
            mGetWs()

            Invoke(New Action(Sub() pg1.Value = 0))
            Timer1.Enabled = True

            ' Each type name costs one describeSObject call, and both arrays grow one slot per
            ' type so an index matches a list position.
            mTabValue = Nothing
            Dim globalsResult As webref1.DescribeGlobalResult = ws.describeGlobal()
            If Not globalsResult Is Nothing Then
                If Not globalsResult.types Is Nothing Then
                    For Each recType In globalsResult.types
                        If mTabValue Is Nothing Then
                            ReDim mTabValue(0)
                            ReDim globaltab(0)
                        Else
                            ReDim Preserve mTabValue(mTabValue.Length)
                            ReDim Preserve globaltab(globaltab.Length)
                        End If
                        Dim giResult As webref1.DescribeSObjectResult = ws.describeSObject(recType)
                        mTabValue(mTabValue.Length - 1) = giResult.name
                        Invoke(New Action(Sub() GlobalList.Items.Add(giResult.label)))
                        globaltab(globaltab.Length - 1) = giResult
                    Next
                End If
            End If
            ' Either result goes through Status, which re-enables btnGet and fills the progress
            ' bar.
            If GlobalList.Items.Count < 1 Then
                Invoke(New Action(Sub() btnNext.Enabled = False))
                RaiseEvent ehThreadStatus(-1)
            Else
                Invoke(New Action(Sub() btnNext.Enabled = True))
                RaiseEvent ehThreadStatus(1)
            End If
        Catch ex As Exception
            ' A failed call shows that there are no objects instead of ending the program.
            RaiseEvent ehThreadStatus(-1)
        End Try
    End Sub
    Private Sub btnGet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGet.Click
        globaltab = Nothing
        GlobalList.Items.Clear()
        Dim td As New System.Threading.Thread(AddressOf mGetObjects)
        ' Removing before adding keeps a single subscription however often the button is clicked.
        RemoveHandler Me.ehThreadStatus, AddressOf Me.Status
        AddHandler Me.ehThreadStatus, AddressOf Me.Status

        td.Start()
        btnGet.Enabled = False
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        If GlobalList.SelectedIndex < 0 Then Exit Sub
        ' Stores the selected description and name before the parent opens page "2".
        tab = globaltab(GlobalList.SelectedIndex)
        mCurTab = mTabValue(GlobalList.SelectedIndex)
        CType(Me.ParentForm, mainExport).mOpen("2")
    End Sub

    ''' <summary>
    ''' Each tick adds one percent; reaching 100 before Status sets mExit counts as a failed
    ''' connection.
    ''' </summary>
    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        If pg1.Value < 100 Then pg1.Value += 1
        If mExit Then
            Timer1.Enabled = False
            Exit Sub
        End If
        If pg1.Value >= 100 Then
            Timer1.Enabled = False
            MsgBox("连接不上服务器！！", MsgBoxStyle.Critical, "警告")
            btnGet.Enabled = True
        End If
    End Sub
End Class
