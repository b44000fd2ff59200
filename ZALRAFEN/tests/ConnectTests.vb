Public Class ConnectTests
    ' The menus on the bar: the stand-in's bar holds only what the add-in puts there.
    Private Shared Function Menus(ByVal app As Excel.Application) As List(Of CommandBarPopup)
        Return app.CommandBars("Worksheet Menu Bar").Controls.OfType(Of CommandBarPopup).ToList()
    End Function

    <Fact>
    Public Sub BuildsTheMenuOnceAndRemovesIt()
        Dim app As New Excel.Application
        app.ActiveWorkbook = New Excel.Workbook
        Dim addin As New Connect
        addin.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        addin.OnStartupComplete(Nothing)
        ' A window activation after startup must not add a second popup, which Assert.Single then
        ' checks.
        app.ActivateWindow(app.ActiveWorkbook, New Excel.Window)
        Dim found As List(Of CommandBarPopup) = Menus(app)
        Assert.Single(found)
        Dim buttons As CommandBarControls = found(0).Controls
        Assert.Equal(3, buttons.Count)
        Assert.Equal("远程登陆", buttons(1).Caption)
        Assert.Equal("远程数据查询", buttons(2).Caption)
        Assert.Equal("远程数据更新", buttons(3).Caption)
        Assert.True(buttons(1).Enabled)
        Assert.False(buttons(2).Enabled)
        Assert.False(buttons(3).Enabled)
        ' Close returns True only if a BeforeClose handler cancelled, so False means the add-in
        ' let the workbook close.
        Assert.False(app.ActiveWorkbook.Close())
        addin.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Assert.Empty(Menus(app))
    End Sub

    <Fact>
    Public Sub ShowsTheErrorBoxWhenTheServerDoesNotResolve()
        Dim server As Reflection.FieldInfo = GetType(Connect).Assembly.GetType("_ZALRAFEN.GlobalFunction").GetField("mServerName")
        ' mServerName is a shared field, so its value is kept here and put back in the Finally
        ' below for the tests that follow.
        Dim saved As Object = server.GetValue(Nothing)
        ' Names under the reserved .example domain never resolve, so startup cannot reach the
        ' server.
        server.SetValue(Nothing, "cn1.service.example")
        Dim app As New Excel.Application
        app.ActiveWorkbook = New Excel.Workbook
        Dim addin As New Connect
        addin.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        Dim text As String = Nothing
        Dim ui As New UiDriver
        ui.Add(Function() UiDriver.Box("错误信息") IsNot Nothing,
               Sub()
                   text = UiDriver.BoxText(UiDriver.Box("错误信息"))
                   UiDriver.Close(UiDriver.Box("错误信息"))
               End Sub)
        Try
            ' OnStartupComplete runs inside Run so that the driver's timer can read and close the
            ' modal error box.
            ui.Run(Sub() addin.OnStartupComplete(Nothing))
        Finally
            server.SetValue(Nothing, saved)
        End Try
        Assert.EndsWith("服务器,请检查您的网络是否连接上Internet", text)
        Assert.Single(Menus(app))
    End Sub
End Class
