Imports System.Threading
Imports Crm_Ixlavel.DataAccess
Public Class FrmLogin
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

#End Region
    ''' <summary>
    ''' Raised by the login thread with the trimmed user ID converted to an integer, or -1 when the
    ''' login failed; Status is its only handler.
    ''' </summary>
    Public Event ehThreadStatus(ByVal mstat As Integer)

    Private mExit As Boolean
    ' The error of a failed server lookup or login call, shown instead of the wrong-password box.
    Private mError As String
    Public Sub Status(ByVal mstat As Integer)
        ' The login thread raises the event; the form's controls are changed on its own thread.
        If InvokeRequired Then
            ' The form may already be disposed by the close button or the timer, so the call is
            ' skipped once the handle is gone rather than invoking on a destroyed window.
            If IsHandleCreated Then Invoke(New ehThreadStatusEventHandler(AddressOf Status), mstat)
            Exit Sub
        End If
        pg1.Value = 100
        btnLogin.Enabled = True
        ' A result of -1 stops the progress timer and re-enables the button so the user can retry.
        If mstat = -1 Then
            Timer1.Enabled = False
            MsgBox(IIf(mError Is Nothing, "用户名或密码错误!!", mError), MsgBoxStyle.Critical, "警告")
            mError = Nothing
        Else
            mExit = True
            ' The timer closes the form, also when it had stopped at the time-out.
            Timer1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on the background thread from btnLogin_Click, so text boxes and the progress bar are
    ''' reached only through Invoke.
    ''' </summary>
    Private Sub mGetServer()
        Dim tmpserver As String
        Try
            Invoke(New Action(Sub() pg1.Value = 0))
            Timer1.Enabled = True
            Call mGetWs()
            Dim tOrgName As String = mString.mTrim(Invoke(New Func(Of String)(Function() tsorgname.Text)))
            Dim tPass As String
            Dim tUserName As String = mString.mTrim(Invoke(New Func(Of String)(Function() tsUserName.Text)))
            tPass = mString.mTrim(Invoke(New Func(Of String)(Function() tsPassWord.Text)))
            ' The first service call maps the organisation name to a host, and the proxy is then
            ' pointed at that host before the login call.
            tmpserver = ws.mGetiperver(tOrgName)
            ws.Url = "http://" & tmpserver & "/crm_server/crm_service.asmx"
            CurUserInfo = ws.login(tOrgName, tUserName, tPass)
            ' An empty user ID means the credentials were rejected; on success only the
            ' organisation and user name are saved to the "Login" file, which FrmLogin_Load reads
            ' back next time.
            If mString.mTrim(CurUserInfo.userID) <> "" Then
                Dim dcSav As DataColumn
                Dim mDs As New DataSet
                Dim dtSav As New DataTable("Login")
                dcSav = New DataColumn
                dcSav.ColumnName = "OrgName"
                dcSav.DataType = Type.GetType("System.String")
                dtSav.Columns.Add(dcSav)
                dcSav = New DataColumn
                dcSav.ColumnName = "UserName"
                dcSav.DataType = Type.GetType("System.String")
                dtSav.Columns.Add(dcSav)
                mDs.Tables.Add(dtSav)
                Dim dr As DataRow = dtSav.NewRow
                dr("OrgName") = tOrgName
                dr("UserName") = tUserName
                dtSav.Rows.Add(dr)
                mDs.AcceptChanges()
                Call WriteXmlToFile(mDs, "Login")
                mRet = mString.mTrim(CurUserInfo.userID)
            Else
                mRet = -1
            End If
        Catch ee As Exception
            mError = ee.Message
        Finally
        End Try
        ' Raised after the Try block so an exception is still reported; mRet then keeps its
        ' earlier value, initially "-1".
        RaiseEvent ehThreadStatus(CInt(mRet))
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Dispose()
    End Sub

    Private Sub FrmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Preset so a failure before mRet is assigned reports -1.
        mRet = "-1"
        Dim mLogin As DataSet = ReadXmlToDataSet("Login")
        If Not mLogin Is Nothing Then
            ' Each row overwrites the text boxes, so the last row wins; mGetServer writes a single
            ' row.
            For Each DRs As DataRow In mLogin.Tables("Login").Rows
                tsorgname.Text = DRs("OrgName")
                tsUserName.Text = DRs("UserName")
            Next
        End If
    End Sub

    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        ' One step per tick: from 0, the hundredth tick without a result reaches 100 and shows the
        ' time-out message.
        If pg1.Value < 100 Then
            pg1.Value += 1
        End If
        If mExit Then
            Timer1.Enabled = False
            Me.Dispose()
        Else
            If pg1.Value >= 100 Then
                Timer1.Enabled = False
                MsgBox("连接不上服务器！！", MsgBoxStyle.Critical, "警告")
                btnLogin.Enabled = True
            End If
        End If
    End Sub

    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Dim th As New System.Threading.Thread(AddressOf mGetServer)
        ' Removing first keeps repeated clicks from attaching Status twice, which would show each
        ' result twice.
        RemoveHandler ehThreadStatus, AddressOf Status
        AddHandler ehThreadStatus, AddressOf Status
        th.Start()
        btnLogin.Enabled = False
        '清空此表
        globaltab = Nothing
    End Sub
End Class
