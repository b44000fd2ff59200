<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MSForms
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents GlobalList As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents btnGet As System.Windows.Forms.Button
    Friend WithEvents pg1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Timer1 As System.Timers.Timer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnNext = New System.Windows.Forms.Button
        Me.GlobalList = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.btnGet = New System.Windows.Forms.Button
        Me.pg1 = New System.Windows.Forms.ProgressBar
        Me.Timer1 = New System.Timers.Timer
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(320, 312)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.TabIndex = 0
        Me.btnNext.Text = "下一步>>"
        '
        'GlobalList
        '
        Me.GlobalList.ItemHeight = 12
        Me.GlobalList.Location = New System.Drawing.Point(16, 32)
        Me.GlobalList.Name = "GlobalList"
        Me.GlobalList.Size = New System.Drawing.Size(480, 268)
        Me.GlobalList.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "选择要查询的对象"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(416, 312)
        Me.Button2.Name = "Button2"
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "取消"
        '
        'btnGet
        '
        Me.btnGet.Location = New System.Drawing.Point(208, 312)
        Me.btnGet.Name = "btnGet"
        Me.btnGet.Size = New System.Drawing.Size(96, 23)
        Me.btnGet.TabIndex = 4
        Me.btnGet.Text = "刷新数据对象"
        '
        'pg1
        '
        Me.pg1.Location = New System.Drawing.Point(24, 344)
        Me.pg1.Name = "pg1"
        Me.pg1.Size = New System.Drawing.Size(472, 23)
        Me.pg1.TabIndex = 40
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        Me.Timer1.SynchronizingObject = Me
        '
        'MSForms
        '
        Me.Controls.Add(Me.pg1)
        Me.Controls.Add(Me.btnGet)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GlobalList)
        Me.Controls.Add(Me.btnNext)
        Me.Name = "MSForms"
        Me.Size = New System.Drawing.Size(504, 376)
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
