' Adds an Excel menu whose buttons log in to a remote data service, query records into the active
' worksheet, and send edited rows back. The add-in host passes the Excel application to
' OnConnection. OnStartupComplete, and each later window activation, then rebuild the menu. Query
' and Update stay disabled until a login succeeds. Query fills the sheet from the "result" table
' of ds with mFillData: a header row of labels, then one row per record, with the id in column A.
' Update assumes that same layout when it compares each sheet row against ds and builds the new
' and changed objects before the input dialog runs.
Option Strict Off
Option Explicit On 
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports Extensibility
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Windows.Forms
Imports Crm_Ixlavel.DataAccess
''' <summary>
''' The Guid and ProgId attributes give the class a fixed COM identity, so Office can create it as
''' an add-in through IDTExtensibility2.
''' </summary>
<GuidAttribute("C403631E-EE48-4D7D-9023-A994DE80DCB1"), ProgIdAttribute("ZALRAFEN.Connect")> Public Class Connect
	Implements Extensibility.IDTExtensibility2
	
	''' <summary>
	''' Reassigned to the active workbook each time the menu is built, so sheet reads and writes
	''' follow whichever workbook was last activated.
	''' </summary>
	Friend WithEvents ThisWorkbook As Excel.Workbook
	''' <summary>
	''' Declared WithEvents so that WindowActivate reaches this class once OnConnection assigns it.
	''' </summary>
	Friend WithEvents ThisApplication As Excel.Application

	Private WithEvents QueryMenuItem As CommandBarButton
	Private WithEvents UpdateMenuItem As CommandBarButton
	Private WithEvents LoginMenuItem As CommandBarButton
	Private applicationObject As Object
	Private addInInstance As Object

	Private MainMenuBar As Microsoft.Office.Core.CommandBar
	Private MenuBarItem As Microsoft.Office.Core.CommandBarControl

	''' <summary>
	''' Scratch range reused by mFillData for header and shading cells.
	''' </summary>
	Private rng As Excel.Range

    ''' <summary>
    ''' Login state that outlives menu rebuilds; mCreateMenu reads it to decide whether Query and
    ''' Update start disabled.
    ''' </summary>
    Private misPass As Boolean


	''' <summary>
	''' Deletes every top-level control on the worksheet menu bar with this caption. After each
	''' deletion the scan restarts from index 1, because deleting shifts the later indexes. The loop
	''' ends only after a full pass deletes nothing, so duplicates left by earlier rebuilds are all
	''' removed. Any exception is swallowed.
	''' </summary>
	Private Sub RemoveMenus(ByVal Caption As String)
		Try
			Dim NumMenus As Integer
			Dim BarFound As Boolean
			Dim Bar As CommandBar

			Bar = ThisApplication.CommandBars("Worksheet Menu Bar")

			Do
				BarFound = False

				For NumMenus = 1 To Bar.Controls.Count
					If Bar.Controls(NumMenus).Caption = Caption Then
						Bar.Controls(NumMenus).Delete()
						BarFound = True

						Exit For
					End If
				Next

			Loop While BarFound

		Catch ex As System.Exception
		End Try
	End Sub

	''' <summary>
	''' Removes old copies first, so that repeated calls leave a single popup with this caption.
	''' </summary>
	Private Sub InitMenuBarItems(ByVal Caption As String)
		Try
			Call RemoveMenus(Caption)

			MainMenuBar = ThisApplication.CommandBars("Worksheet Menu Bar")
			' The final True marks the control as temporary, so Excel does not keep it between
			' sessions.
			MenuBarItem = MainMenuBar.Controls.Add(MsoControlType.msoControlPopup, , , , True)

			'Add original menu bar
			With MenuBarItem
				.Caption = Caption
				.Visible = True
			End With
		Catch ex As System.Exception
			MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	''' <summary>
	''' Returns Nothing when Add throws, after showing the error.
	''' </summary>
	Private Function CreateButton(ByVal Parent As CommandBarPopup, ByVal Caption As String) As CommandBarButton
		Dim MBC As CommandBarControl
		Try

			MBC = Parent.Controls.Add(MsoControlType.msoControlButton, , , , True)

			With MBC
				.Caption = Caption
				.Visible = True
			End With
		Catch ex As System.Exception
			MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try

		Return MBC

	End Function

	Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

	End Sub

	Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

	End Sub
    ''' <summary>
    ''' Runs at startup and again on every window activation, rebuilding the whole popup each time.
    ''' Without misPass, a rebuild would disable Query and Update again after a login. It also
    ''' retargets ThisWorkbook and runs the online check, so an offline state shows the error on
    ''' each activation.
    ''' </summary>
    Private Sub mCreateMenu()
        Call InitMenuBarItems("800CRM远程数据管理")
        Me.LoginMenuItem = Me.CreateButton(MenuBarItem, "远程登陆")
        Me.QueryMenuItem = Me.CreateButton(MenuBarItem, "远程数据查询")
        Me.UpdateMenuItem = Me.CreateButton(MenuBarItem, "远程数据更新")

        If misPass = False Then
            Me.UpdateMenuItem.Enabled = False
            Me.QueryMenuItem.Enabled = False
        End If


        Me.ThisWorkbook = Me.ThisApplication.ActiveWorkbook

        If mCheckOnline() = False Then

            MessageBox.Show("不能连接上800CRM服务器,请检查您的网络是否连接上Internet", "错误信息", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        Call mCreateMenu()

    End Sub

    ''' <summary>
    ''' Removes the popup so the menu does not outlive the add-in.
    ''' </summary>
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

        Call RemoveMenus("800CRM远程数据管理")
    End Sub

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        applicationObject = application
        addInInstance = addInInst

        ThisApplication = application

    End Sub

    ''' <summary>
    ''' Login only opens the dialog when the online check passes. After the modal FrmLogin closes,
    ''' mRet equal to "-1" counts as failure and leaves both buttons as they were. Any other value
    ''' sets misPass and enables Query and Update.
    ''' </summary>
    Private Sub LoginMenuItem_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles LoginMenuItem.Click
        If mCheckOnline() = False Then

            MessageBox.Show("不能连接上800CRM服务器,请检查您的网络是否连接上Internet", "错误信息", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            Dim FrmLogin As New FrmLogin

            FrmLogin.ShowDialog()


            If mRet <> "-1" Then
                misPass = True
            Else
                Exit Sub
            End If


            Me.UpdateMenuItem.Enabled = True
            Me.QueryMenuItem.Enabled = True

        End If


    End Sub
    ''' <summary>
    ''' Scans sheet rows from 2 to the row count plus 250, so rows typed below the existing data are
    ''' also seen. Column A decides each row. "new" (any case) builds an object with ID "-1" and
    ''' every column. A known id builds an update holding only the columns that differ. A blank or
    ''' unknown id is skipped. Both arrays are reset to Nothing first, so each click starts empty.
    ''' </summary>
    Private Sub UpdateMenuItem_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles UpdateMenuItem.Click
        If mCheckOnline() = False Then

            MessageBox.Show("不能连接上800CRM服务器,请检查您的网络是否连接上Internet", "错误信息", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else


            Try
                Dim dr As DataRow
                Dim dt As DataTable
                Dim mcol As Integer, mrow As Integer
                Dim mHasChange As Boolean
                Dim mFrminput As New FrmInput
                Dim mwsheet As Excel.Worksheet
                Dim mid As String
                Dim mupdateindex As Integer
                Dim mloc As String
                mwsheet = CType(ThisWorkbook.ActiveSheet, Excel.Worksheet)
                mnewobject = Nothing
                mupdateobject = Nothing
                dt = ds.Tables("result")
                'check 
                '1.更新的记录是否存在
                For mrow = 2 To dt.Rows.Count + 250
                    mloc = Me.mGetLoc(mrow, 0)

                    ' Ids are compared in lower case, both here and against dr("id").
                    mid = mTrim(mwsheet.Range(mloc).Value).ToLower
                    If mid <> "" Then
                        If mid = "new" Then
                            ' Begin of new object
                            If mnewobject Is Nothing Then
                                ReDim mnewobject(0)
                            Else
                                ReDim Preserve mnewobject(UBound(mnewobject) + 1)
                            End If
                            mnewobject(UBound(mnewobject)) = New webref1.sObject
                            mnewobject(UBound(mnewobject)).ID = "-1"
                            mnewobject(UBound(mnewobject)).ObjectName = mCurTab
                            ' Sized to one slot for each column after column 0, so column mcol
                            ' goes in slot mcol-1. With columns id, name, phone there are two
                            ' slots: name in 0 and phone in 1.
                            ReDim mnewobject(UBound(mnewobject)).fields(dt.Columns.Count - 2)
                            For mcol = 1 To dt.Columns.Count - 1
                                mloc = Me.mGetLoc(mrow, mcol)

                                If mnewobject(UBound(mnewobject)).fields Is Nothing Then
                                    mupdateindex = 1
                                    ReDim mnewobject(UBound(mnewobject)).fields(0)
                                Else
                                    ' The fields are sized above to one slot a column.
                                    mupdateindex = mcol
                                End If
                                mnewobject(UBound(mnewobject)).fields(mupdateindex - 1) = New webref1.sobjectField
                                mnewobject(UBound(mnewobject)).fields(mupdateindex - 1).fieldname = dt.Columns(mcol).ColumnName
                                mnewobject(UBound(mnewobject)).fields(mupdateindex - 1).fieldvalue = mTrim(mwsheet.Range(mloc).Value)

                            Next
                        Else
                            For Each dr In dt.Rows
                                ' Only the first data row with a matching id is used, because the
                                ' Exit For below ends this search.
                                If mTrim(dr("id")).ToLower = mid Then
                                    mHasChange = False
                                    For mcol = 1 To dt.Columns.Count - 1
                                        mloc = Me.mGetLoc(mrow, mcol)
                                        ' A first pass finds whether any column differs. The
                                        ' comparison ignores case and trimmed spaces, so a change
                                        ' only in letter case is not sent.
                                        If mTrim(dr(mcol)).ToLower <> mTrim(mwsheet.Range(mloc).Value).ToLower Then
                                            mHasChange = True

                                            Exit For
                                        End If
                                    Next

                                    If mHasChange = True Then
                                        If mupdateobject Is Nothing Then
                                            ReDim mupdateobject(0)


                                        Else
                                            ReDim Preserve mupdateobject(UBound(mupdateobject) + 1)

                                        End If


                                        mupdateobject(UBound(mupdateobject)) = New webref1.sObject
                                        mupdateobject(UBound(mupdateobject)).ID = mid
                                        mupdateobject(UBound(mupdateobject)).ObjectName = mCurTab
                                        For mcol = 1 To dt.Columns.Count - 1
                                            mloc = Me.mGetLoc(mrow, mcol)
                                            ' A second pass grows the fields array by one for each
                                            ' changed column. If only phone changed, fields holds
                                            ' a single entry named phone with the sheet's value.
                                            If mTrim(dr(mcol)).ToLower <> mTrim(mwsheet.Range(mloc).Value).ToLower Then
                                                If mupdateobject(UBound(mupdateobject)).fields Is Nothing Then
                                                    mupdateindex = 1
                                                    ReDim mupdateobject(UBound(mupdateobject)).fields(0)
                                                Else
                                                    ' One past the current upper bound, as a 1-based
                                                    ' index. With two fields (UBound 1) it is 3, so the
                                                    ' array grows to slot 2.
                                                    mupdateindex = UBound(mupdateobject(UBound(mupdateobject)).fields) + 2
                                                    ReDim Preserve mupdateobject(UBound(mupdateobject)).fields(mupdateindex - 1)

                                                End If


                                                mupdateobject(UBound(mupdateobject)).fields(mupdateindex - 1) = New webref1.sobjectField
                                                mupdateobject(UBound(mupdateobject)).fields(mupdateindex - 1).fieldname = dt.Columns(mcol).ColumnName
                                                mupdateobject(UBound(mupdateobject)).fields(mupdateindex - 1).fieldvalue = mTrim(mwsheet.Range(mloc).Value)
                                            End If

                                        Next
                                    End If
                                    Exit For
                                End If
                            Next
                        End If

                    End If


                Next

                ' After the input dialog the sheet is redrawn from ds. An exception in the scan
                ' or the dialog is shown and nothing is redrawn.
                mFrminput.ShowDialog()
                Call mFillData()
            Catch ex As System.Exception
                MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Turns a 0-based column and a row into an A1 address. Columns 0–25 map to A–Z, 26–51 to
    ''' AA–AZ, and 52 onward to BA and up. For example, row 5 with column 27 gives "AB5".
    ''' </summary>
    Private Function mGetLoc(ByVal mrow As Integer, ByVal mcol As Integer) As String
        If mcol < 26 Then
            mGetLoc = Chr(65 + mcol)
        ElseIf mcol < 52 Then
            mGetLoc = "A" + Chr(65 + (mcol - 26)).ToString

        Else
            mGetLoc = "B" + Chr(65 + (mcol - 52)).ToString
        End If
        mGetLoc = mGetLoc + mrow.ToString

    End Function
    ''' <summary>
    ''' Returns the label of the first entry in tab.fields whose nameField equals the column name,
    ''' or the column name itself when none matches.
    ''' </summary>
    Private Function mGetLabel(ByVal colname As String) As String

        mGetLabel = colname

        Dim fd As webref1.Field
        For Each fd In tab.fields
            If fd.nameField = colname Then

                mGetLabel = fd.label

                Exit For

            End If
        Next

    End Function

    ''' <summary>
    ''' Clears all cell contents, then writes and shades the header row 1 with field labels. Each
    ''' DataRow goes from row 2 down, with column mcol in the column given by mGetLoc. The same
    ''' layout is read back by the Update scan.
    ''' </summary>
    Private Sub mFillData()
        Dim mwsheet As Excel.Worksheet
        Dim dr As DataRow
        Dim dt As DataTable
        Dim mcol As Integer, mrow As Integer
        Dim mloc As String
        mwsheet = CType(ThisWorkbook.ActiveSheet, Excel.Worksheet)
        dt = ds.Tables("result")
        mrow = 1
        mwsheet.Cells.ClearContents()
        rng = mwsheet.Range("A1", Missing.Value)
        rng.EntireRow.Font.Bold = True

        rng.EntireRow.Interior.Color = RGB(200, 200, 200)

        For mcol = 0 To dt.Columns.Count - 1
            mloc = Me.mGetLoc(mrow, mcol)
            rng = mwsheet.Range(mloc, Missing.Value)
            rng.Value = Me.mGetLabel(dt.Columns(mcol).ColumnName)

        Next
        For Each dr In dt.Rows
            mrow = mrow + 1
            For mcol = 0 To dr.ItemArray.Length - 1
                mloc = Me.mGetLoc(mrow, mcol)
                mwsheet.Range(mloc, Missing.Value).Value = dr(mcol)
            Next
        Next
        ' mcol still holds its value after the loops end. The row just below the last record is
        ' shaded like the header, marking the end of the data. With no records that is row 2.
        mloc = Me.mGetLoc(mrow + 1, mcol)
        rng = mwsheet.Range(mloc, Missing.Value)
        rng.EntireRow.Font.Bold = True
        rng.EntireRow.Interior.Color = RGB(200, 200, 200)

        ' Leaves the first data row selected.
        rng = mwsheet.Range("A2", Missing.Value)
        rng.EntireRow.Select()

    End Sub
    ''' <summary>
    ''' Empties ds before the export dialog so old rows do not mix with new ones. The sheet is
    ''' redrawn only when ds exists after the dialog closes.
    ''' </summary>
    Private Sub QueryMenuItem_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles QueryMenuItem.Click
        If mCheckOnline() = False Then

            MessageBox.Show("不能连接上800CRM服务器,请检查您的网络是否连接上Internet", "错误信息", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else

            If Not IsNothing(ds) Then ds.Clear()
            Dim mexpt As New mainExport

            mexpt.ShowDialog()
            mexpt = Nothing

            If Not IsNothing(ds) Then

                Call mFillData()

            End If
        End If
    End Sub
    ''' <summary>
    ''' Always lets the workbook close.
    ''' </summary>
    Private Sub ThisWorkbook_BeforeClose(ByRef Cancel As Boolean) Handles ThisWorkbook.BeforeClose

        Cancel = False

    End Sub

    ''' <summary>
    ''' Every window switch rebuilds the menu and retargets ThisWorkbook to the newly active
    ''' workbook.
    ''' </summary>
    Private Sub ThisApplication_WindowActivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal Wn As Microsoft.Office.Interop.Excel.Window) Handles ThisApplication.WindowActivate
        Call mCreateMenu()

    End Sub
End Class
