' Logs an exception with its request URL, message and stack trace through mGlobals.mWriteLog, like
' mGlobals.mLog without the extra-message line.
Option Strict Off
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Module CommonModule

    Public Sub mLog(ByVal objErr As Exception)
        Dim ErrMsg As String = "错误被全局程序获得" & vbCrLf
        ' Reads HttpContext.Current, so it only works during a web request.
        ErrMsg &= "错误发生在: " & System.Web.HttpContext.Current.Request.Url.ToString & vbCrLf
        ErrMsg &= "错误信息:" & objErr.Message.ToString() & vbCrLf
        ErrMsg &= "堆栈跟踪:" & objErr.StackTrace.ToString() & vbCrLf
        mGlobals.mWriteLog(ErrMsg)
    End Sub

End Module
