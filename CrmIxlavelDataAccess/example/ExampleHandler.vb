''' <summary>
''' The library's example: example.axd?do=code, upload (a POSTed image, with id), show (id, fs=1
''' for the thumbnail) or path (name of a setting) runs the library's calls that need a current
''' request. A request that fails is logged by mGlobals.mLog.
''' </summary>
Public Class ExampleHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim request As HttpRequest = context.Request
        Dim errmsg As String = ""
        context.Response.ContentType = "text/plain"
        Try
            Select Case request("do")
                Case "code"
                    ValidateCode.CreateCheckCodeImage(ValidateCode.RndNum(4))
                Case "upload"
                    Dim img As New mImage
                    img.mInputImage(request.Files(0).InputStream, request("id"), errmsg)
                    context.Response.Write(If(errmsg = "", "ok", errmsg))
                Case "show"
                    mImage.mShowImage(request("id"), errmsg, request("fs"))
                Case "path"
                    context.Response.Write(mGlobals.mGetPath(request("name")))
                Case Else
                    Throw New ArgumentException("unknown request: " & request("do"))
            End Select
        Catch ex As Exception When Not TypeOf ex Is Threading.ThreadAbortException
            mGlobals.mLog(ex, request("do"))
            context.Response.StatusCode = 500
            context.Response.Write(ex.Message)
        End Try
    End Sub
End Class
