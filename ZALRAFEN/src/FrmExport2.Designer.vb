<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmExport2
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
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents sourcels As System.Windows.Forms.ListBox
    Friend WithEvents destls As System.Windows.Forms.ListBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnDel As System.Windows.Forms.Button
    Friend WithEvents btnTop As System.Windows.Forms.Button
    Friend WithEvents btnPrev As System.Windows.Forms.Button
    Friend WithEvents btnBottom As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.sourcels = New System.Windows.Forms.ListBox
        Me.destls = New System.Windows.Forms.ListBox
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnDel = New System.Windows.Forms.Button
        Me.btnTop = New System.Windows.Forms.Button
        Me.btnPrev = New System.Windows.Forms.Button
        Me.btnBottom = New System.Windows.Forms.Button
        Me.btnNext = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Button7 = New System.Windows.Forms.Button
        Me.btnGo = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'sourcels
        '
        Me.sourcels.ItemHeight = 12
        Me.sourcels.Location = New System.Drawing.Point(24, 48)
        Me.sourcels.Name = "sourcels"
        Me.sourcels.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.sourcels.Size = New System.Drawing.Size(184, 256)
        Me.sourcels.TabIndex = 0
        '
        'destls
        '
        Me.destls.ItemHeight = 12
        Me.destls.Location = New System.Drawing.Point(280, 48)
        Me.destls.Name = "destls"
        Me.destls.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.destls.Size = New System.Drawing.Size(184, 256)
        Me.destls.TabIndex = 1
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(216, 96)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(56, 23)
        Me.btnAdd.TabIndex = 2
        Me.btnAdd.Text = "添加>>"
        '
        'btnDel
        '
        Me.btnDel.Location = New System.Drawing.Point(216, 176)
        Me.btnDel.Name = "btnDel"
        Me.btnDel.Size = New System.Drawing.Size(56, 23)
        Me.btnDel.TabIndex = 3
        Me.btnDel.Text = "<<删除"
        '
        'btnTop
        '
        Me.btnTop.Location = New System.Drawing.Point(472, 80)
        Me.btnTop.Name = "btnTop"
        Me.btnTop.Size = New System.Drawing.Size(56, 24)
        Me.btnTop.TabIndex = 4
        Me.btnTop.Text = "顶部"
        '
        'btnPrev
        '
        Me.btnPrev.Location = New System.Drawing.Point(472, 128)
        Me.btnPrev.Name = "btnPrev"
        Me.btnPrev.Size = New System.Drawing.Size(56, 24)
        Me.btnPrev.TabIndex = 5
        Me.btnPrev.Text = "向上"
        '
        'btnBottom
        '
        Me.btnBottom.Location = New System.Drawing.Point(472, 224)
        Me.btnBottom.Name = "btnBottom"
        Me.btnBottom.Size = New System.Drawing.Size(56, 24)
        Me.btnBottom.TabIndex = 6
        Me.btnBottom.Text = "底部"
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(472, 176)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(56, 24)
        Me.btnNext.TabIndex = 7
        Me.btnNext.Text = "向下"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(40, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "可选择字段："
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(280, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "已有字段："
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(408, 328)
        Me.Button7.Name = "Button7"
        Me.Button7.TabIndex = 11
        Me.Button7.Text = "取消"
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(320, 328)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.TabIndex = 10
        Me.btnGo.Text = "下一步>>"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(232, 328)
        Me.Button1.Name = "Button1"
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "<<上一步"
        '
        'FrmExport2
        '
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnBottom)
        Me.Controls.Add(Me.btnPrev)
        Me.Controls.Add(Me.btnTop)
        Me.Controls.Add(Me.btnDel)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.destls)
        Me.Controls.Add(Me.sourcels)
        Me.Name = "FrmExport2"
        Me.Size = New System.Drawing.Size(536, 365)
        Me.ResumeLayout(False)

    End Sub

End Class
