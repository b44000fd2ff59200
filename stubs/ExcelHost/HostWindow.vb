' Stand-in for Excel, the add-in's host: it opens a workbook with one empty sheet, makes the
' add-in by its ProgId and calls it as Excel does, and shows one window: a menu bar that mirrors
' the "Worksheet Menu Bar" command bar and a grid that mirrors the active sheet.

Public Module Program
    <STAThread()>
    Public Sub Main()
        Application.Run(New HostWindow)
    End Sub
End Module

Public Class HostWindow
    Inherits Form
    Private ReadOnly app As New Excel.Application
    Private ReadOnly addin As IDTExtensibility2
    Private ReadOnly bar As New MenuStrip
    Private WithEvents grid As New DataGridView
    Private showing As Boolean

    Public Sub New()
        app.ActiveWorkbook = New Excel.Workbook
        Reflection.Assembly.Load("ZALRAFEN")
        addin = CreateObject("ZALRAFEN.Connect")
        addin.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        addin.OnStartupComplete(Nothing)
        Text = "Book1 - Excel"
        Size = New Size(900, 600)
        grid.Dock = DockStyle.Fill
        grid.AllowUserToAddRows = False
        grid.RowHeadersWidth = 60
        For c As Integer = 0 To 25
            grid.Columns.Add(ChrW(65 + c), ChrW(65 + c))
        Next
        Controls.Add(grid)
        Controls.Add(bar)
        MainMenuStrip = bar
        ShowMenu()
        ShowSheet()
    End Sub

    Private ReadOnly Property Sheet() As Excel.Worksheet
        Get
            Return app.ActiveWorkbook.ActiveSheet
        End Get
    End Property

    ' The workbook's window opens once; focus coming back (after a message box, say) is no
    ' new activation.
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        app.ActivateWindow(app.ActiveWorkbook, New Excel.Window)
        ShowMenu()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If app.ActiveWorkbook.Close() Then
            e.Cancel = True
            Return
        End If
        addin.OnBeginShutdown(Nothing)
        addin.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
    End Sub

    Private Sub ShowMenu()
        bar.Items.Clear()
        For Each ctl As CommandBarControl In app.CommandBars("Worksheet Menu Bar").Controls
            Dim item As New ToolStripMenuItem(ctl.Caption)
            item.Enabled = ctl.Enabled
            item.Visible = ctl.Visible
            If TypeOf ctl Is CommandBarPopup Then
                For Each child As CommandBarControl In CType(ctl, CommandBarPopup).Controls
                    Dim sub1 As New ToolStripMenuItem(child.Caption)
                    sub1.Enabled = child.Enabled
                    sub1.Tag = child
                    AddHandler sub1.Click, AddressOf Press
                    item.DropDownItems.Add(sub1)
                Next
            End If
            bar.Items.Add(item)
        Next
    End Sub

    Private Sub Press(ByVal sender As Object, ByVal e As EventArgs)
        Dim button As CommandBarButton = TryCast(CType(sender, ToolStripItem).Tag, CommandBarButton)
        If button Is Nothing Then Return
        grid.EndEdit()
        button.Execute()
        ' Mono leaves this window disabled when a modal dialog ends by Dispose, as the add-in's do.
        Enabled = True
        ShowMenu()
        ShowSheet()
    End Sub

    ' Rows 300 beyond the last filled one; bold and grey rows as the add-in made them.
    Private Sub ShowSheet()
        showing = True
        Dim last As Integer = 0
        For Each key As Tuple(Of Integer, Integer) In Sheet.CellValues.Keys
            last = Math.Max(last, key.Item1)
        Next
        grid.Rows.Clear()
        grid.Rows.Add(last + 300)
        For r As Integer = 1 To grid.Rows.Count
            Dim row As DataGridViewRow = grid.Rows(r - 1)
            row.HeaderCell.Value = r.ToString()
            If Sheet.BoldRows.Contains(r) Then row.DefaultCellStyle.Font = New Font(grid.Font, FontStyle.Bold)
            If Sheet.RowColors.ContainsKey(r) Then row.DefaultCellStyle.BackColor = ColorTranslator.FromOle(Sheet.RowColors(r))
        Next
        ' The grid gets a cell's text: a cell that holds a number then takes any text, as in Excel.
        For Each cell As KeyValuePair(Of Tuple(Of Integer, Integer), Object) In Sheet.CellValues
            If cell.Key.Item2 <= grid.Columns.Count Then grid.Rows(cell.Key.Item1 - 1).Cells(cell.Key.Item2 - 1).Value = Convert.ToString(cell.Value)
        Next
        showing = False
    End Sub

    ' An edit goes into the sheet.
    Private Sub grid_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grid.CellValueChanged
        If showing OrElse e.RowIndex < 0 Then Return
        Sheet.Range(ChrW(65 + e.ColumnIndex) & (e.RowIndex + 1)).Value = grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
    End Sub
End Class
