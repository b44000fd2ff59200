''' <summary>
''' Hosts one child control at a time in mainPanel: mOpen clears the panel and adds the control
''' chosen by key "1", "2" or "3", leaving it empty for any other key. Load shows "1"; mClose clears
''' the panel and disposes the form.
''' </summary>
Public Class mainExport

    Public Sub New()
        MyBase.New()

        '该调用是 Windows Form 设计器所必需的。
        InitializeComponent()

    End Sub

    Public Sub mClose()
        mainPanel.Controls.Clear()
        Me.Dispose()
    End Sub
    Public Sub mOpen(ByVal mName As String)
        mainPanel.Controls.Clear()
        Select Case mName
            Case "1"
                Dim g As New MSForms
                mainPanel.Controls.Add(g)
            Case "2"
                Dim g As New FrmExport2
                mainPanel.Controls.Add(g)
            Case "3"
                Dim g As New FrmExport3
                mainPanel.Controls.Add(g)
        End Select

    End Sub

    Private Sub mainExport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mOpen("1")
    End Sub
End Class
