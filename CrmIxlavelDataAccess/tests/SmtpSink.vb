' The SMTP server that the mail test starts on 127.0.0.1:25: it takes one message and keeps it.
Public Class SmtpSink
    ''' <summary>
    ''' Loopback port 25 is where the mail test expects its message to be delivered.
    ''' </summary>
    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 25)
    Private ReadOnly worker As Threading.Thread
    Private ReadOnly received As New Text.StringBuilder

    Public Sub New()
        listener.Start()
        worker = New Threading.Thread(AddressOf Serve)
        ' Runs in the background, so a session that never ends cannot keep the test process alive.
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>
    ''' Serves a single session. It greets with 220, answers every other command with 250 and
    ''' records it, records body lines after DATA until a lone dot, and closes on QUIT.
    ''' </summary>
    Private Sub Serve()
        Using client As TcpClient = listener.AcceptTcpClient()
            Dim reader As New StreamReader(client.GetStream())
            Dim writer As New StreamWriter(client.GetStream())
            writer.AutoFlush = True
            writer.NewLine = vbCrLf
            writer.WriteLine("220 sink")
            Dim inData As Boolean
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                If inData AndAlso line = "." Then
                    inData = False
                    writer.WriteLine("250 ok")
                ElseIf inData Then
                    received.AppendLine(line)
                ElseIf line.ToUpper().StartsWith("DATA") Then
                    inData = True
                    writer.WriteLine("354 go on")
                ElseIf line.ToUpper().StartsWith("QUIT") Then
                    writer.WriteLine("221 bye")
                    Exit Do
                Else
                    received.AppendLine(line)
                    writer.WriteLine("250 ok")
                End If
            Loop
        End Using
    End Sub

    ' Waits for the client to end the session, then gives all that it sent.
    Public Function Message() As String
        ' The wait is capped at 20 seconds, and stopping the listener frees port 25 for later
        ' tests.
        worker.Join(20000)
        listener.Stop()
        Return received.ToString()
    End Function
End Class
