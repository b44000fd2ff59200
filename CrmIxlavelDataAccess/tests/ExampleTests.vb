' The library's example (example/), served at /crmlib by stubs/crm_server/start, which the
' README's test command runs.
Public Class ExampleTests
    ''' <summary>
    ''' Each request names its action in do=, and each test appends the rest of the query to this
    ''' prefix.
    ''' </summary>
    Private Const Url As String = "http://127.0.0.1/crmlib/example.axd?do="
    ''' <summary>
    ''' Resolved four directories up from the test binary, so the checks read the files that the
    ''' served example writes under its own App_Data.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../example"))

    Private Shared Function Picture(ByVal bytes As Byte()) As Bitmap
        Return New Bitmap(New MemoryStream(bytes))
    End Function

    ''' <summary>
    ''' Posts a fresh 60x40 image as a multipart file under the given id; the handler answers "ok"
    ''' only when the upload left its error message empty.
    ''' </summary>
    Private Shared Sub Upload(ByVal id As String)
        Dim file As String = Path.GetTempFileName()
        Using bmp As New Bitmap(60, 40)
            bmp.Save(file, Imaging.ImageFormat.Png)
        End Using
        Assert.Equal("ok", System.Text.Encoding.UTF8.GetString(New WebClient().UploadFile(Url & "upload&id=" & id, file)))
    End Sub

    <Fact>
    Public Sub CheckCodeIsAPicture()
        Dim bytes As Byte() = New WebClient().DownloadData(Url & "code")
        ' Compares the first four bytes with a fixed image signature, then checks that the body
        ' decodes to a 72x20 picture.
        Assert.Equal(New Byte() {&H89, &H50, &H4E, &H47}, bytes.Take(4).ToArray())
        Assert.Equal(New Size(72, 20), Picture(bytes).Size)
    End Sub

    <Fact>
    Public Sub UploadStoresTheImageAndAHalfSizeThumbnail()
        Upload("up1")
        Assert.Equal(New Size(60, 40), Drawing.Image.FromFile(Path.Combine(Folder, "App_Data/img/up1.jpg")).Size)
        ' The thumbnail halves each side, so 60x40 becomes 30x20.
        Assert.Equal(New Size(30, 20), Drawing.Image.FromFile(Path.Combine(Folder, "App_Data/img/small/up1.jpg")).Size)
    End Sub

    <Fact>
    Public Sub ShowGivesTheStoredImageOrItsThumbnail()
        Upload("show1")
        Assert.Equal(New Size(60, 40), Picture(New WebClient().DownloadData(Url & "show&id=show1")).Size)
        Assert.Equal(New Size(30, 20), Picture(New WebClient().DownloadData(Url & "show&id=show1&fs=1")).Size)
    End Sub

    <Fact>
    Public Sub PathMapsTheVirtualPathOfASetting()
        Assert.Equal(Path.Combine(Folder, "App_Data", "img"), New WebClient().DownloadString(Url & "path&name=ImageFolder"))
    End Sub

    <Fact>
    Public Sub AFailedRequestIsLoggedWithItsUrl()
        ' A random id that was never uploaded makes show fail, so the handler logs the error and
        ' answers 500, which WebClient turns into a WebException.
        Dim id As String = "none" & Guid.NewGuid().ToString("N")
        Dim ex As WebException = Assert.Throws(Of WebException)(Function() New WebClient().DownloadData(Url & "show&id=" & id))
        Assert.Equal(HttpStatusCode.InternalServerError, CType(ex.Response, HttpWebResponse).StatusCode)
        Dim log As String = File.ReadAllText(Path.Combine(Folder, "App_Data/mylog.txt"))
        Assert.Contains("错误发生在: " & Url & "show&id=" & id & vbCrLf & "错误信息:App_Data/img/" & id & ".jpg", log)
    End Sub
End Class
