' Stand-in for Excel: its application, workbook and worksheet objects, which can't be had here.
' Only what the add-in uses; a worksheet keeps its cells' values, and the bold and colour of
' whole rows, so that a host can show them and read back what the add-in wrote.

Namespace Microsoft.Office.Interop.Excel
    Public Class Application
        Public ReadOnly CommandBars As New CommandBars
        Public ActiveWorkbook As Workbook
        Public Event WindowActivate(ByVal Wb As Workbook, ByVal Wn As Window)

        ' The host activates a workbook's window.
        Public Sub ActivateWindow(ByVal Wb As Workbook, ByVal Wn As Window)
            ActiveWorkbook = Wb
            RaiseEvent WindowActivate(Wb, Wn)
        End Sub
    End Class

    Public Class Window
    End Class

    Public Class Workbook
        Public ActiveSheet As Object = New Worksheet
        Public Event BeforeClose(ByRef Cancel As Boolean)

        ' The host closes the workbook; True when a handler cancelled it.
        Public Function Close() As Boolean
            Dim cancel As Boolean
            RaiseEvent BeforeClose(cancel)
            Return cancel
        End Function
    End Class

    Public Class Worksheet
        ' Cells by (row, column), both from 1.
        Public ReadOnly CellValues As New Collections.Generic.Dictionary(Of CellKey, Object)
        Public ReadOnly BoldRows As New Collections.Generic.HashSet(Of Integer)
        Public ReadOnly RowColors As New Collections.Generic.Dictionary(Of Integer, Integer)

        ' "B3", or the cells from Cell1 to Cell2; Missing.Value counts as no Cell2.
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                Dim a As CellKey = ParseCell(CStr(Cell1))
                Dim b As CellKey = a
                If Cell2 IsNot Nothing AndAlso Not TypeOf Cell2 Is System.Reflection.Missing Then b = ParseCell(CStr(Cell2))
                Return New Range(Me, a.Item1, a.Item2, b.Item1, b.Item2)
            End Get
        End Property

        Public ReadOnly Property Cells() As Range
            Get
                Return New Range(Me, 1, 1, Integer.MaxValue, Integer.MaxValue)
            End Get
        End Property

        Private Shared Function ParseCell(ByVal cell As String) As CellKey
            Dim col As Integer, i As Integer
            Do While i < cell.Length AndAlso Char.IsLetter(cell(i))
                col = col * 26 + (AscW(Char.ToUpper(cell(i))) - 64)
                i += 1
            Loop
            Return New CellKey(Integer.Parse(cell.Substring(i)), col)
        End Function
    End Class

    Public Class Range
        Private ReadOnly mSheet As Worksheet
        Private ReadOnly mRow1, mCol1, mRow2, mCol2 As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            mSheet = sheet
            mRow1 = row1 : mCol1 = col1 : mRow2 = row2 : mCol2 = col2
        End Sub

        ' The first cell's value.
        Public Property Value() As Object
            Get
                Dim v As Object = Nothing
                mSheet.CellValues.TryGetValue(New CellKey(mRow1, mCol1), v)
                Return v
            End Get
            Set(ByVal v As Object)
                mSheet.CellValues(New CellKey(mRow1, mCol1)) = v
            End Set
        End Property

        Public ReadOnly Property EntireRow() As Range
            Get
                Return New Range(mSheet, mRow1, 1, mRow2, Integer.MaxValue)
            End Get
        End Property

        Public ReadOnly Property Font() As Font
            Get
                Return New Font(mSheet, mRow1, mRow2)
            End Get
        End Property

        Public ReadOnly Property Interior() As Interior
            Get
                Return New Interior(mSheet, mRow1, mRow2)
            End Get
        End Property

        ' The host shows no selection.
        Public Sub [Select]()
        End Sub

        Public Sub ClearContents()
            For Each key As CellKey In New Collections.Generic.List(Of CellKey)(mSheet.CellValues.Keys)
                If key.Item1 >= mRow1 AndAlso key.Item1 <= mRow2 AndAlso key.Item2 >= mCol1 AndAlso key.Item2 <= mCol2 Then mSheet.CellValues.Remove(key)
            Next
        End Sub
    End Class

    ' Bold is kept for whole rows.
    Public Class Font
        Private ReadOnly mSheet As Worksheet
        Private ReadOnly mRow1, mRow2 As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal row1 As Integer, ByVal row2 As Integer)
            mSheet = sheet : mRow1 = row1 : mRow2 = row2
        End Sub

        Public WriteOnly Property Bold() As Boolean
            Set(ByVal v As Boolean)
                For r As Integer = mRow1 To mRow2
                    If v Then mSheet.BoldRows.Add(r) Else mSheet.BoldRows.Remove(r)
                Next
            End Set
        End Property
    End Class

    ' The colour is kept for whole rows.
    Public Class Interior
        Private ReadOnly mSheet As Worksheet
        Private ReadOnly mRow1, mRow2 As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal row1 As Integer, ByVal row2 As Integer)
            mSheet = sheet : mRow1 = row1 : mRow2 = row2
        End Sub

        Public WriteOnly Property Color() As Object
            Set(ByVal v As Object)
                For r As Integer = mRow1 To mRow2
                    mSheet.RowColors(r) = CInt(v)
                Next
            End Set
        End Property
    End Class
End Namespace
