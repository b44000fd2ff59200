' Plays the add-in's user: each step waits, on a timer of the thread that shows the dialogs,
' until it can act on an open form, then acts. The act is posted to run outside the timer's
' tick, since it may open a modal dialog in which the next steps run.
Public Class UiDriver
    Private ReadOnly steps As New Queue(Of KeyValuePair(Of Func(Of Boolean), Action))
    Private WithEvents clock As New Timer With {.Interval = 150}
    Private failure As Exception
    Private deadline As Date
    Private ReadOnly poster As New Control
    Private posted As Boolean

    Public Sub Add(ByVal ready As Func(Of Boolean), ByVal act As Action)
        steps.Enqueue(New KeyValuePair(Of Func(Of Boolean), Action)(ready, act))
    End Sub

    ' Runs start (a menu button, say) with the steps playing, waits until all are done; past
    ' the deadline the open forms are closed and the run fails.
    Public Sub Run(ByVal start As Action, Optional ByVal seconds As Integer = 60)
        deadline = Now.AddSeconds(seconds)
        poster.CreateControl()
        clock.Start()
        Try
            start()
            Do While steps.Count > 0 AndAlso failure Is Nothing AndAlso Now < deadline
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
        Finally
            clock.Stop()
        End Try
        If failure IsNot Nothing Then Throw failure
        Assert.Empty(steps)
    End Sub

    Private Sub clock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles clock.Tick
        Try
            If Now > deadline Then Throw New TimeoutException(steps.Count & " steps not done")
            If Not posted AndAlso steps.Count > 0 AndAlso steps.Peek().Key.Invoke() Then
                posted = True
                poster.BeginInvoke(New Action(Of Action)(AddressOf Act), steps.Dequeue().Value)
            End If
        Catch ex As Exception
            If failure Is Nothing Then failure = ex
            For Each f As Form In OpenForms()
                f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
            Next
        End Try
    End Sub

    Private Sub Act(ByVal act As Action)
        posted = False
        Try
            act()
        Catch ex As Exception
            If failure Is Nothing Then failure = ex
        End Try
    End Sub

    Public Shared Function OpenForms() As Form()
        Return Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso Not f.IsDisposed).ToArray()
    End Function

    ' The open form with this name, or Nothing.
    Public Shared Function Form(ByVal name As String) As Form
        Return OpenForms().FirstOrDefault(Function(f) f.Name = name)
    End Function

    ' The open message box with this caption, or Nothing.
    Public Shared Function Box(ByVal caption As String) As Form
        Return OpenForms().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Text = caption)
    End Function

    Public Shared Function BoxText(ByVal box As Form) As String
        Return box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
    End Function

    Public Shared Sub Close(ByVal f As Form)
        f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
    End Sub

    ' The control with this name on the open form with formName, or Nothing.
    Public Shared Function Find(ByVal formName As String, ByVal name As String) As Object
        Dim f As Form = Form(formName)
        If f Is Nothing Then Return Nothing
        Return f.Controls.Find(name, True).FirstOrDefault()
    End Function
End Class
