<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The login, query and update jobs, run through the add-in's menu and forms against the CRM
' service stand-in (stubs/crm_server), which the README's test command starts.
Public Class JobTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own host, add-in, menu and
    ''' driver; only the add-in's shared fields carry over between tests.
    ''' </summary>
    Private ReadOnly app As New Excel.Application
    Private ReadOnly addin As New Connect
    ''' <summary>
    ''' Indexed from 1: login, query, update, as ConnectTests checks by caption.
    ''' </summary>
    Private ReadOnly buttons As CommandBarControls
    Private ReadOnly ui As New UiDriver
    ''' <summary>
    ''' Set from the update dialog's mupdate box by AddSend and by the unreachable-service test,
    ''' then checked after Press(3) returns.
    ''' </summary>
    Private report As String
    ''' <summary>
    ''' The add-in's shared-state type, reached by reflection; the tests read its ds, mnewobject and
    ''' ws fields and change ws.
    ''' </summary>
    Private ReadOnly globals As Type = GetType(Connect).Assembly.GetType("_ZALRAFEN.GlobalFunction")

    Public Sub New()
        ' As under a debugger: a form's control touched from another thread throws.
        Control.CheckForIllegalCrossThreadCalls = True
        app.ActiveWorkbook = New Excel.Workbook
        addin.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        addin.OnStartupComplete(Nothing)
        ' Single fails the constructor unless startup left exactly one popup on the bar.
        buttons = app.CommandBars("Worksheet Menu Bar").Controls.OfType(Of CommandBarPopup).Single().Controls
    End Sub

    ''' <summary>
    ''' Steps must be queued with ui.Add before Press: Run executes the button, whose form is modal,
    ''' plays the queue from its timer until it is empty, and rethrows the first step failure.
    ''' </summary>
    Private Sub Press(ByVal index As Integer)
        ui.Run(Sub() CType(buttons(index), CommandBarButton).Execute())
    End Sub

    Private Function Cells(ByVal ParamArray names() As String) As String()
        Dim sheet As Excel.Worksheet = app.ActiveWorkbook.ActiveSheet
        ' Trims each cell's value with the add-in's own helper; the assertions below rely on an
        ' empty cell reading as an empty string, as A6 and D1 do.
        Return names.Select(Function(n) Crm_Ixlavel.DataAccess.mString.mTrim(sheet.Range(n).Value)).ToArray()
    End Function

    ''' <summary>
    ''' A step's ready test: true once the named form is open and visible and holds a control with
    ''' that name, searched through nested containers.
    ''' </summary>
    Private Shared Function Ready(ByVal formName As String, ByVal name As String) As Func(Of Boolean)
        Return Function() UiDriver.Find(formName, name) IsNot Nothing
    End Function

    ''' <summary>
    ''' Compares the box's text, then closes it by posting Close, which lets the add-in's MessageBox
    ''' call return.
    ''' </summary>
    Private Shared Function BoxSays(ByVal caption As String, ByVal text As String) As Action
        Return Sub()
                   Assert.Equal(text, UiDriver.BoxText(UiDriver.Box(caption)))
                   UiDriver.Close(UiDriver.Box(caption))
               End Sub
    End Function

    ''' <summary>
    ''' Queues one step for the login form that Press(1) opens; all three fields are filled before
    ''' btnLogin is clicked, so the service gets org demo, user admin and this password.
    ''' </summary>
    Private Sub AddLogin(ByVal password As String)
        ui.Add(Ready("FrmLogin", "btnLogin"),
               Sub()
                   UiDriver.Find("FrmLogin", "tsorgname").Text = "demo"
                   UiDriver.Find("FrmLogin", "tsUserName").Text = "admin"
                   UiDriver.Find("FrmLogin", "tsPassWord").Text = password
                   UiDriver.Find("FrmLogin", "btnLogin").PerformClick()
               End Sub)
    End Sub

    ''' <summary>
    ''' Used by every test that needs query or update; a successful login enables buttons 2 and 3.
    ''' </summary>
    Private Sub LogIn()
        AddLogin("pass123")
        Press(1)
    End Sub

    ' Page 1 of the query wizard: the service's objects, then the one with this label.
    Private Sub AddPickObject(ByVal label As String)
        ' btnGet asks the service for its objects; the next step waits until both are listed,
        ' since the list fills only once the answer is in.
        ui.Add(Ready("mainExport", "btnGet"), Sub() UiDriver.Find("mainExport", "btnGet").PerformClick())
        ui.Add(Function() UiDriver.Find("mainExport", "GlobalList") IsNot Nothing AndAlso UiDriver.Find("mainExport", "GlobalList").Items.Count = 2,
               Sub()
                   Dim list As ListBox = UiDriver.Find("mainExport", "GlobalList")
                   ' A label not in the list gives IndexOf -1, which leaves nothing selected
                   ' before btnNext.
                   Assert.Equal(New Object() {"客户", "销售机会"}, list.Items.Cast(Of Object).ToArray())
                   list.SelectedIndex = list.Items.IndexOf(label)
                   UiDriver.Find("mainExport", "btnNext").PerformClick()
               End Sub)
    End Sub

    ' Page 2: the fields with these labels, in this order.
    Private Sub AddPickFields(ByVal ParamArray labels() As String)
        ui.Add(Ready("mainExport", "sourcels"),
               Sub()
                   Dim source As ListBox = UiDriver.Find("mainExport", "sourcels")
                   For Each label As String In labels
                       ' Clearing before each pick makes btnAdd move just that one field, so the
                       ' chosen fields end up in the order of labels.
                       source.ClearSelected()
                       source.SetSelected(source.Items.IndexOf(label), True)
                       UiDriver.Find("mainExport", "btnAdd").PerformClick()
                   Next
                   UiDriver.Find("mainExport", "btnGo").PerformClick()
               End Sub)
    End Sub

    ' Page 3: one condition, or none, then the query.
    Private Sub AddSearch(ByVal field As String, ByVal op As String, ByVal value As String)
        ui.Add(Ready("mainExport", "btnSearch"),
               Sub()
                   ' fd0, op0 and va0 are the first condition row, named by SearchBar with the row
                   ' index. A Nothing field or operator leaves that box at its starting choice;
                   ' the tests pass Nothing with an empty value to query without a condition.
                   Dim fd As ComboBox = UiDriver.Find("mainExport", "fd0"), opc As ComboBox = UiDriver.Find("mainExport", "op0")
                   If field IsNot Nothing Then fd.SelectedIndex = fd.Items.IndexOf(field)
                   If op IsNot Nothing Then opc.SelectedIndex = opc.Items.IndexOf(op)
                   UiDriver.Find("mainExport", "va0").Text = value
                   UiDriver.Find("mainExport", "btnSearch").PerformClick()
               End Sub)
    End Sub

    ' The update dialog: checks what it lists, sends it, keeps its report once the query has run
    ' again, and closes.
    Private Sub AddSend(ByVal check As Action)
        ' ds is the add-in's shared result. The second step waits until it holds a different
        ' object than before the send, taken as the sign that the query has run again, and only
        ' then reads the report.
        Dim data As Reflection.FieldInfo = globals.GetField("ds")
        Dim before As Object = Nothing
        ui.Add(Ready("FrmInput", "Button1"),
               Sub()
                   ' check runs first, while the dialog still shows the pending changes.
                   check()
                   before = data.GetValue(Nothing)
                   UiDriver.Find("FrmInput", "Button1").PerformClick()
               End Sub)
        ui.Add(Function() data.GetValue(Nothing) IsNot before,
               Sub()
                   report = UiDriver.Find("FrmInput", "mupdate").Text
                   UiDriver.Find("FrmInput", "Button3").PerformClick()
               End Sub)
    End Sub

    <Fact>
    Public Sub LoginEnablesQueryAndUpdateAndIsRemembered()
        LogIn()
        Assert.True(buttons(2).Enabled)
        Assert.True(buttons(3).Enabled)
        ' The login is saved as Login.xml beside the test binaries.
        Dim saved As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Login.xml"))
        Assert.Contains("<OrgName>demo</OrgName>", saved)
        ' The second Press(1) reopens the form with the saved org and user filled in; Button2
        ' closes it without logging in.
        ui.Add(Ready("FrmLogin", "tsorgname"),
               Sub()
                   Assert.Equal("demo", UiDriver.Find("FrmLogin", "tsorgname").Text)
                   Assert.Equal("admin", UiDriver.Find("FrmLogin", "tsUserName").Text)
                   UiDriver.Find("FrmLogin", "Button2").PerformClick()
               End Sub)
        Press(1)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        AddLogin("wrong")
        ui.Add(Function() UiDriver.Box("警告") IsNot Nothing, BoxSays("警告", "用户名或密码错误!!"))
        ' After the box closes, the form must still be open with btnLogin enabled again before
        ' Button2 closes it.
        ui.Add(Function() UiDriver.Box("警告") Is Nothing AndAlso UiDriver.Find("FrmLogin", "btnLogin").Enabled,
               Sub() UiDriver.Find("FrmLogin", "Button2").PerformClick())
        Press(1)
        ' The refused login leaves query and update disabled.
        Assert.False(buttons(2).Enabled)
        Assert.False(buttons(3).Enabled)
    End Sub

    <Fact>
    Public Sub LoginTimeOutIsShownOnce()
        ' Time the warning was closed; the last step waits 2.5 seconds past it to see that no
        ' second box appears.
        Dim shown As Date
        ui.Add(Ready("FrmLogin", "pg1"),
               Sub()
                   ' A login that has run for 99 seconds.
                   Dim login As Form = UiDriver.Form("FrmLogin")
                   ' Timer1 is private, so reflection enables it; with the bar at 99 the test
                   ' expects its ticks to raise the timeout warning.
                   UiDriver.Find("FrmLogin", "pg1").Value = 99
                   login.GetType().GetProperty("Timer1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(login).Enabled = True
               End Sub)
        ui.Add(Function() UiDriver.Box("警告") IsNot Nothing,
               Sub()
                   BoxSays("警告", "连接不上服务器！！")()
                   shown = Now
               End Sub)
        ui.Add(Function() Now > shown.AddSeconds(2.5),
               Sub()
                   Assert.Null(UiDriver.Box("警告"))
                   UiDriver.Find("FrmLogin", "Button2").PerformClick()
               End Sub)
        Press(1)
    End Sub

    <Fact>
    Public Sub QueryFillsTheSheet()
        LogIn()
        AddPickObject("客户")
        AddPickFields("客户名称", "市场份额")
        AddSearch("市场份额", "大于", "5")
        Press(2)
        ' Column A carries the record ID under 编号, then the chosen fields follow in their chosen
        ' order.
        Assert.Equal(New String() {"编号", "客户名称", "市场份额"}, Cells("A1", "B1", "C1"))
        Assert.Equal(New String() {"5", "江南纺织", "6.25", "4", "西部物流", "20"}, Cells("A2", "B2", "C2", "A3", "B3", "C3"))
        ' Row 6 follows the last data row: its A cell is empty, yet the sheet stub records it as
        ' bold and grey, like the bold header row 1.
        Assert.Equal(New String() {"1", "华东机械", "12.5", ""}, Cells("A5", "B5", "C5", "A6"))
        Dim sheet As Excel.Worksheet = app.ActiveWorkbook.ActiveSheet
        Assert.Equal(New Integer() {1, 6}, sheet.BoldRows.OrderBy(Function(r) r).ToArray())
        Assert.Equal(RGB(200, 200, 200), sheet.RowColors(6))
    End Sub

    <Fact>
    Public Sub PageTwoMovesAndOrdersTheChosenFields()
        LogIn()
        AddPickObject("客户")
        ui.Add(Ready("mainExport", "destls"),
               Sub()
                   Dim source As ListBox = UiDriver.Find("mainExport", "sourcels"), dest As ListBox = UiDriver.Find("mainExport", "destls")
                   Dim move = Sub(list As ListBox, label As String, button As String)
                                  list.ClearSelected()
                                  list.SetSelected(list.Items.IndexOf(label), True)
                                  UiDriver.Find("mainExport", button).PerformClick()
                              End Sub
                   ' Items 1 and 3 are selected together, so one btnAdd moves both; 客户名称 then goes
                   ' to the end of destls.
                   source.SetSelected(1, True)
                   source.SetSelected(3, True)
                   UiDriver.Find("mainExport", "btnAdd").PerformClick()
                   move(source, "客户名称", "btnAdd")
                   Assert.Equal(New Object() {"市场份额", "城市", "客户名称"}, dest.Items.Cast(Of Object).ToArray())
                   ' Trace: btnTop gives 客户名称, 市场份额, 城市; btnNext then moves it down one place to
                   ' the asserted order.
                   move(dest, "客户名称", "btnTop")
                   move(dest, "客户名称", "btnNext")
                   Assert.Equal(New Object() {"市场份额", "客户名称", "城市"}, dest.Items.Cast(Of Object).ToArray())
                   move(dest, "市场份额", "btnBottom")
                   move(dest, "城市", "btnPrev")
                   Assert.Equal(New Object() {"城市", "客户名称", "市场份额"}, dest.Items.Cast(Of Object).ToArray())
                   ' 城市 is still selected at index 0, so with index 1 added both move to the
                   ' bottom in their order; btnNext then finds the selection already at the end
                   ' and changes nothing.
                   dest.SetSelected(1, True)
                   UiDriver.Find("mainExport", "btnBottom").PerformClick()
                   Assert.Equal(New Object() {"市场份额", "城市", "客户名称"}, dest.Items.Cast(Of Object).ToArray())
                   UiDriver.Find("mainExport", "btnNext").PerformClick()
                   Assert.Equal(New Object() {"市场份额", "城市", "客户名称"}, dest.Items.Cast(Of Object).ToArray())
                   ' btnDel sends 城市 back to the end of sourcels, and the headers below show it is
                   ' no longer queried.
                   move(dest, "城市", "btnDel")
                   Assert.Equal(New Object() {"员工人数", "城市"}, source.Items.Cast(Of Object).ToArray())
                   UiDriver.Find("mainExport", "btnGo").PerformClick()
               End Sub)
        AddSearch(Nothing, Nothing, "")
        Press(2)
        Assert.Equal(New String() {"编号", "市场份额", "客户名称", ""}, Cells("A1", "B1", "C1", "D1"))
    End Sub

    <Fact>
    Public Sub PageTwoWithoutFieldsSaysSoAndStays()
        LogIn()
        AddPickObject("客户")
        ' btnGo is pressed with no field chosen.
        ui.Add(Ready("mainExport", "btnGo"), Sub() UiDriver.Find("mainExport", "btnGo").PerformClick())
        ui.Add(Function() UiDriver.Box("警告") IsNot Nothing, BoxSays("警告", "字段不能为空!!"))
        ' The wizard must still be on page 2 after the warning; Button7 closes it.
        ui.Add(Function() UiDriver.Box("警告") Is Nothing AndAlso UiDriver.Find("mainExport", "sourcels") IsNot Nothing,
               Sub() UiDriver.Find("mainExport", "Button7").PerformClick())
        Press(2)
    End Sub

    <Fact>
    Public Sub UpdateSendsAChangedRowAndANewOne()
        LogIn()
        AddPickObject("销售机会")
        AddPickFields("主题", "金额")
        AddSearch(Nothing, Nothing, "")
        Press(2)
        Dim sheet As Excel.Worksheet = app.ActiveWorkbook.ActiveSheet
        Assert.Equal(New String() {"3", "仓储系统"}, Cells("A3", "B3"))
        ' Changes record 3's subject and amount, and adds a row below the data with A7 set to new;
        ' the update dialog counts these as one change and one new record.
        sheet.Range("B3").Value = "仓储系统二期"
        sheet.Range("C3").Value = "450000"
        sheet.Range("A7").Value = "new"
        sheet.Range("B7").Value = "展会合作"
        sheet.Range("C7").Value = "30000"
        AddSend(Sub()
                    Assert.Contains("共修改1条记录", UiDriver.Find("FrmInput", "mupdate").Text)
                    Assert.Contains("共新建1条记录", UiDriver.Find("FrmInput", "mupdate").Text)
                    ' mnewobject holds the records to create; their fields carry the service's
                    ' field names with the sheet's values.
                    Dim made As _ZALRAFEN.webref1.sObject() = globals.GetField("mnewobject").GetValue(Nothing)
                    Assert.Equal(New String() {"title=展会合作", "amount=30000"}, made(0).fields.Select(Function(f) f.fieldname & "=" & f.fieldvalue).ToArray())
                End Sub)
        Press(3)
        Assert.Contains("共更新1条记录，更新情况如下：" & vbCrLf & "记录ID:3" & vbCrLf & "状态:成功", report)
        Assert.Contains("共创建1条记录", report)
        Assert.DoesNotContain("失败", report)
        ' After the update the query runs again: the created record has an ID above 4 and is
        ' listed first, and record 3 moves from row 3 to row 4.
        Assert.True(CInt(Cells("A2")(0)) > 4)
        Assert.Equal(New String() {"展会合作", "30000"}, Cells("B2", "C2"))
        Assert.Equal(New String() {"3", "仓储系统二期", "450000"}, Cells("A4", "B4", "C4"))
        Dim ws As New _ZALRAFEN.webref1.Crm_Service With {.Url = "http://127.0.0.1/crm_server/crm_service.asmx"}
        Dim row As DataRow = ws.query("select title, amount from opportunity where id = 3").Tables("result").Rows(0)
        Assert.Equal("仓储系统二期", row("title"))
        Assert.Equal(450000.0, CDbl(row("amount")))
    End Sub

    <Fact>
    Public Sub UpdateShowsTheServiceRefusingAValue()
        LogIn()
        AddPickObject("销售机会")
        AddPickFields("可能性")
        AddSearch("可能性", "等于", "50")
        Press(2)
        Assert.Equal(New String() {"4", "50"}, Cells("A2", "B2"))
        app.ActiveWorkbook.ActiveSheet.Range("B2").Value = "abc"
        AddSend(Sub() Assert.Contains("共修改1条记录", UiDriver.Find("FrmInput", "mupdate").Text))
        Press(3)
        ' The service rejects the non-numeric probability and its error code and text go into the
        ' report; the re-query shows the stored 50 unchanged.
        Assert.Contains("记录ID:4" & vbCrLf & "状态:失败" & vbCrLf & "出错情况:" & vbCrLf & "错误代码:INVALID_FIELD_VALUE错误信息:不是数字: probability=abc", report)
        Assert.Equal(New String() {"4", "50"}, Cells("A2", "B2"))
    End Sub

    <Fact>
    Public Sub AServiceThatCannotBeReachedIsReported()
        LogIn()
        AddPickObject("销售机会")
        AddPickFields("可能性")
        AddSearch("可能性", "等于", "50")
        Press(2)
        app.ActiveWorkbook.ActiveSheet.Range("B2").Value = "55"
        ' ws is the add-in's shared service object, so its URL is changed here and restored in
        ' Finally for the later tests; with port 9 each call fails.
        Dim service As _ZALRAFEN.webref1.Crm_Service = globals.GetField("ws").GetValue(Nothing)
        Dim url As String = service.Url
        service.Url = "http://127.0.0.1:9/crm_server/crm_service.asmx"
        Try
            ui.Add(Ready("FrmInput", "Button1"), Sub() UiDriver.Find("FrmInput", "Button1").PerformClick())
            ui.Add(Function() UiDriver.Box("警告") IsNot Nothing, BoxSays("警告", "没有可访问对象!!"))
            ui.Add(Function() UiDriver.Box("警告") Is Nothing,
                   Sub()
                       report = UiDriver.Find("FrmInput", "mupdate").Text
                       UiDriver.Find("FrmInput", "Button3").PerformClick()
                   End Sub)
            Press(3)
            ' The failed send gives a warning and leaves the report at 未更新.
            Assert.StartsWith("远程更新情况：未更新" & vbCrLf & "共修改1条记录", report)
            Assert.DoesNotContain("已更新", report)
            ' The query wizard's btnGet fails the same way through the same service object;
            ' Button2 then closes the wizard.
            ui.Add(Ready("mainExport", "btnGet"), Sub() UiDriver.Find("mainExport", "btnGet").PerformClick())
            ui.Add(Function() UiDriver.Box("警告") IsNot Nothing, BoxSays("警告", "没有可访问对象!!"))
            ui.Add(Function() UiDriver.Box("警告") Is Nothing AndAlso UiDriver.Find("mainExport", "btnGet").Enabled,
                   Sub() UiDriver.Find("mainExport", "Button2").PerformClick())
            Press(2)
        Finally
            service.Url = url
        End Try
    End Sub
End Class
