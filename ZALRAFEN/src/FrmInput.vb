Imports Crm_Ixlavel.DataAccess
''' <summary>
''' Shows the pending updates and new records, sends them to the CRM service on a worker thread when
''' Button1 is clicked, and reports each save result. A timer-driven progress bar warns when no
''' answer arrives in time.
''' </summary>
Public Class FrmInput
    ''' <summary>
    ''' Raised from the worker thread with 1 after the saves have been reported, or with -1 when a
    ''' call failed.
    ''' </summary>
    Public Event ehThreadStatus(ByVal mstat As Integer)

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
    End Sub

    Public Sub Status(ByVal mstat As Integer)
        ' The update thread raises the event; the form's controls are changed on its own thread.
        If InvokeRequired Then
            ' Invoke re-enters Status on the form's thread; once the window handle is gone, the
            ' status is dropped.
            If IsHandleCreated Then Invoke(New ehThreadStatusEventHandler(AddressOf Status), mstat)
            Exit Sub
        End If
        pg1.Value = 100
        ' -1 stops the timer and warns; otherwise mExit tells the next tick to stop the timer
        ' without the timeout message.
        If mstat = -1 Then
            Timer1.Enabled = False
            MsgBox("没有可访问对象!!", MsgBoxStyle.Critical, "警告")
        Else
            mExit = True
        End If
    End Sub


    ''' <summary>
    ''' Runs on the worker. It sends mupdateobject through update, then mnewobject through create,
    ''' and appends each result's ID, status and errors to mUpdateStr. It then shows the text,
    ''' raises the status event, and finally reloads ds with mSelectStr.
    ''' </summary>
    Private Sub mUpdateData()
        Timer1.Enabled = True
        Try
            If Not IsNothing(ds) Then
                ds.Clear()
            End If
            ' Each array stays Nothing when its input is Nothing, so the matching report block
            ' below is skipped.
            Dim objResult(), upResult() As webref1.SaveResult

            If Not mupdateobject Is Nothing Then
                upResult = ws.update(mupdateobject)
            End If
            If Not mnewobject Is Nothing Then
                objResult = ws.create(mnewobject)

            End If
            mUpdateStr = mUpdateStr & "远程更新情况：已更新" & vbCrLf

            If Not upResult Is Nothing Then
                mUpdateStr = mUpdateStr & "共更新" & upResult.Length.ToString & "条记录，更新情况如下：" & vbCrLf
                For Each result As webref1.SaveResult In upResult
                    mUpdateStr &= "记录ID:" & result.ID.ToString & vbCrLf
                    If result.success Then
                        mUpdateStr &= "状态:成功" & vbCrLf
                    Else
                        mUpdateStr &= "状态:失败" & vbCrLf
                    End If
                    If Not result.errors Is Nothing Then
                        mUpdateStr &= "出错情况:" & vbCrLf
                        For Each e As webref1.Errors In result.errors
                            mUpdateStr &= "错误代码:" & e.StatusCode.ToString
                            mUpdateStr &= "错误信息:" & e.message & vbCrLf
                        Next
                    End If
                Next
            End If
            If Not objResult Is Nothing Then
                mUpdateStr = mUpdateStr & "共创建" & objResult.Length.ToString & "条记录，更新情况如下：" & vbCrLf
                For Each result As webref1.SaveResult In objResult
                    mUpdateStr &= "记录ID:" & result.ID.ToString & vbCrLf
                    If result.success Then
                        mUpdateStr &= "状态:成功" & vbCrLf
                    Else
                        mUpdateStr &= "状态:失败" & vbCrLf
                    End If
                    If Not result.errors Is Nothing Then
                        mUpdateStr &= "出错情况:" & vbCrLf
                        For Each e As webref1.Errors In result.errors
                            mUpdateStr &= "错误代码:" & e.StatusCode.ToString
                            mUpdateStr &= "错误信息:" & e.message & vbCrLf
                        Next
                    End If
                Next
            End If
            ' The text box belongs to the form's thread, so it is set through Invoke.
            Invoke(New Action(Sub() mupdate.Text = mUpdateStr))
            ' Raised before the query, so the bar completes while ds is still being reloaded.
            RaiseEvent ehThreadStatus(1)
            ds = ws.query(mSelectStr)
        Catch ex As Exception
            ' A failed call is reported in the form instead of ending the program.
            mUpdateStr &= ex.Message & vbCrLf
            If IsHandleCreated Then Invoke(New Action(Sub() mupdate.Text = mUpdateStr))
            RaiseEvent ehThreadStatus(-1)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim th As New System.Threading.Thread(AddressOf mUpdateData)
        AddHandler ehThreadStatus, AddressOf Status
        th.Start()
        ' Disabled so that a second click cannot start another send and add the handler again.
        Button1.Enabled = False
    End Sub

    ''' <summary>
    ''' Lists the counts and IDs about to be sent; when there is nothing to send, Button1 stays
    ''' disabled.
    ''' </summary>
    Private Sub FrmInput_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim mFlag As Boolean
        mUpdateStr = ""
        mUpdateStr &= "远程更新情况：未更新" & vbCrLf
        If Not mupdateobject Is Nothing Then
            mUpdateStr = mUpdateStr & "共修改" & mupdateobject.Length.ToString & "条记录，修改情况如下：" & vbCrLf

            For Each obj As webref1.sObject In mupdateobject
                mUpdateStr &= "记录ID：" & obj.ID & vbCrLf
            Next
            mFlag = True

        End If
        If Not mnewobject Is Nothing Then
            mUpdateStr = mUpdateStr & "共新建" & mnewobject.Length.ToString & "条记录 " & vbCrLf
            mFlag = True
        End If
        mupdate.Text = mUpdateStr
        If mFlag = False Then
            Button1.Enabled = False
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Dispose()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Set by Status after a successful send.
    ''' </summary>
    Dim mExit As Boolean
    ''' <summary>
    ''' Each tick moves the bar one step. Unless mExit is set first, reaching 100 ends the wait with
    ''' a connection warning, so the timeout is 100 ticks.
    ''' </summary>
    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        If pg1.Value < 100 Then
            pg1.Value += 1
        End If
        If mExit Then
            Timer1.Enabled = False
        Else
            If pg1.Value >= 100 Then
                Timer1.Enabled = False
                MsgBox("连接不上服务器！！", MsgBoxStyle.Critical, "警告")
            End If
        End If

    End Sub


End Class
