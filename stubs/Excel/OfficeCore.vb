' Stand-in for Excel: its command bars (menus), which can't be had here. Only what the add-in
' uses, holding real state so that a host can show and press them.
Namespace Microsoft.Office.Core
    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    Public Class CommandBars
        Private ReadOnly mBars As New Collections.Generic.List(Of CommandBar)

        Public Sub New()
            mBars.Add(New CommandBar("Worksheet Menu Bar"))
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                For Each bar As CommandBar In mBars
                    If bar.Name = CStr(Index) Then Return bar
                Next
                Throw New ArgumentException("No command bar " & CStr(Index))
            End Get
        End Property
    End Class

    Public Class CommandBar
        Public ReadOnly Name As String
        Public ReadOnly Controls As New CommandBarControls

        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub
    End Class

    ' Items are counted from 1, as in Excel.
    Public Class CommandBarControls
        Implements IEnumerable
        Private ReadOnly mItems As New ArrayList

        Public ReadOnly Property Count() As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBarControl
            Get
                ' Only a number works here; Office also takes a control's caption, which in this
                ' stub fails in CInt.
                Return mItems(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' Id, Parameter, Before and Temporary are ignored and the control always goes last, unlike
        ''' Office, which puts it ahead of the item Before names; any type but a popup becomes a
        ''' button.
        ''' </summary>
        Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            Dim ctl As CommandBarControl
            If Type IsNot Nothing AndAlso CInt(Type) = MsoControlType.msoControlPopup Then
                ctl = New CommandBarPopup
            Else
                ctl = New CommandBarButton
            End If
            ctl.Parent = Me
            mItems.Add(ctl)
            Return ctl
        End Function

        Friend Sub Remove(ByVal ctl As CommandBarControl)
            mItems.Remove(ctl)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.Clone().GetEnumerator()
        End Function
    End Class

    Public Class CommandBarControl
        Public Caption As String = ""
        Public Visible As Boolean = True
        Public Enabled As Boolean = True
        Friend Parent As CommandBarControls

        Public Sub Delete()
            Parent.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl
        Public ReadOnly Controls As New CommandBarControls
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        ' The host presses the button: its Click event is raised.
        Public Sub Execute()
            Dim cancel As Boolean
            RaiseEvent Click(Me, cancel)
        End Sub
    End Class
End Namespace
