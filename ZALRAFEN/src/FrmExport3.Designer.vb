Partial Class FrmExport3
    Inherits System.Windows.Forms.UserControl

    '窗体重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    Friend WithEvents g1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.g1 = New System.Windows.Forms.GroupBox
        Me.btnSearch = New System.Windows.Forms.Button
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'g1
        '
        Me.g1.Location = New System.Drawing.Point(16, 8)
        Me.g1.Name = "g1"
        Me.g1.Size = New System.Drawing.Size(472, 216)
        Me.g1.TabIndex = 0
        Me.g1.TabStop = False
        Me.g1.Text = "查询条件"
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(320, 232)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.TabIndex = 1
        Me.btnSearch.Text = "下一步>>"
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(408, 232)
        Me.Button7.Name = "Button7"
        Me.Button7.TabIndex = 12
        Me.Button7.Text = "取消"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(232, 232)
        Me.Button1.Name = "Button1"
        Me.Button1.TabIndex = 13
        Me.Button1.Text = "<<上一步"
        '
        'FrmExport3
        '
        Me.ClientSize = New System.Drawing.Size(496, 269)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.g1)
        Me.Name = "FrmExport3"
        Me.Text = "查询条件"
        Me.ResumeLayout(False)

    End Sub

End Class
