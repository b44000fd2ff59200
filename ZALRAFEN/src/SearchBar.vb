' Builds rows of search-criteria controls on a host and stores each row as a Con in the underlying
' collection. mAddSearch lays out a label, a field combo, an operator combo and a text box left to
' right on a new line and adds them to the host's Controls; Remove takes the last row off both.
' The host is late-bound, so it must expose a Controls collection.
Option Strict Off
Option Explicit On 

Imports System.Windows.Forms
Imports System.Drawing

Public Class SearchBar

    Inherits System.Collections.CollectionBase
    Public Structure Con
        Public mlb As Label
        Public mfd As ComboBox
        Public mop As ComboBox
        Public mva As TextBox
        Public mva1 As ComboBox
    End Structure

    ''' <summary>
    ''' Con is a structure, so this returns a copy; changing its fields does not alter the stored
    ''' row.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As Con
        Get
            Item = CType(List(Index), Con)
        End Get
    End Property

    Private ReadOnly HostControl As Object


    Private Sub minitfd(ByVal mop As ComboBox, ByVal marr() As String)
        mop.Items.Clear()
        ' The placeholder is item 0, so array element p sits at SelectedIndex p + 1.
        mop.Items.Add("--不限--")
        For p As Integer = 0 To marr.Length - 1 Step 1
            mop.Items.Add(marr(p))
        Next
        mop.SelectedIndex = 0
    End Sub
    Private Sub minitop(ByVal mop As ComboBox, ByVal marr() As String)
        mop.Items.Clear()
        mop.Items.Add("--不限--")
        For p As Integer = 0 To marr.Length - 1 Step 1
            mop.Items.Add(marr(p))
        Next
        mop.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' The first argument fills the operator combo and the second the field combo.
    ''' </summary>
    Public Sub mAddSearch(ByVal mop() As String, ByVal mfd() As String)
        Dim v As String
        Dim s As Con
        v = Count.ToString
        Dim t, l As Integer
        If Count = 0 Then
            t = 20
        Else
            ' Both branches give Count * 25 + 20; for the third row Count is 2, so t is 70.
            t = Count * 25 + 20
        End If
        l = 10
        Dim x As New Label
        x.Name = "lb" & v
        x.Left = l
        x.Top = t
        x.Text = "查询条件" & (Count + 1).ToString & ":"
        x.BackColor = Color.Transparent
        x.AutoSize = True
        ' Each next control starts 10 pixels right of the previous one's right edge.
        l += x.Width + 10
        HostControl.Controls.Add(x)
        s.mlb = x
        Dim oop As New ComboBox
        oop.Name = "fd" & v
        oop.Left = l
        oop.Top = t
        l += oop.Width + 10
        minitfd(oop, mfd)
        HostControl.Controls.Add(oop)
        s.mfd = oop

        oop = New ComboBox
        oop.Name = "op" & v
        oop.Left = l
        oop.Width = 80
        l += oop.Width + 10
        oop.Top = t
        minitop(oop, mop)
        HostControl.Controls.Add(oop)
        s.mop = oop

        Dim otb As New TextBox
        otb.Name = "va" & v
        otb.Left = l
        otb.Top = t
        HostControl.Controls.Add(otb)
        s.mva = otb
        List.Add(s)

    End Sub

    Public Sub Remove()
        If Count > 0 Then
            Dim s As Con
            s = Item(Count - 1)
            HostControl.Controls.Remove(s.mfd)
            HostControl.Controls.Remove(s.mop)
            HostControl.Controls.Remove(s.mlb)
            HostControl.Controls.Remove(s.mva)
            List.RemoveAt(Count - 1)
        End If
    End Sub
    Public Sub New(ByVal host As Object)
        Me.HostControl = host
    End Sub
End Class
