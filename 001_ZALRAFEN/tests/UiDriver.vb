' Plays the add-in's user: each step waits, on the timer of the thread that shows the dialogs,
' until it can act on an open form, then acts; the step is taken off before it acts, since an
' act may open a modal dialog that runs the next steps.
Public Class UiDriver
    Private ReadOnly steps As New Queue(Of KeyValuePair(Of Func(Of Boolean), Action))
    Private WithEvents clock As New Timer With {.Interval = 150}
    Private failure As Exception

    Public Sub Add(ByVal ready As Func(Of Boolean), ByVal act As Action)
        steps.Enqueue(New KeyValuePair(Of Func(Of Boolean), Action)(ready, act))
    End Sub

    ' Runs start (a menu button, say) with the steps playing, waits until all are done.
    Public Sub Run(ByVal start As Action, Optional ByVal seconds As Integer = 30)
        clock.Start()
        Try
            start()
            Dim limit As Date = Now.AddSeconds(seconds)
            Do While steps.Count > 0 AndAlso failure Is Nothing AndAlso Now < limit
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
            If steps.Count > 0 AndAlso steps.Peek().Key.Invoke() Then steps.Dequeue().Value.Invoke()
        Catch ex As Exception
            failure = ex
            For Each f As Form In OpenForms()
                f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
            Next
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

    ' The control with this name inside parent.
    Public Shared Function Ctl(ByVal parent As Control, ByVal name As String) As Object
        Return parent.Controls.Find(name, True)(0)
    End Function
End Class
