' Stand-in for the Office command bars (office.dll, namespace Microsoft.Office.Core), called
' members only: bars and their controls kept in memory. The host shows them (ExplorerWindow) and
' runs a button's Click through Execute, as Office does when the user clicks it.
Namespace Microsoft.Office.Core
    Public Enum MsoControlType
        msoControlButton = 1
        msoControlComboBox = 4
    End Enum

    Public Enum MsoBarPosition
        msoBarTop = 1
    End Enum

    Public Enum MsoButtonStyle
        msoButtonIcon = 1
        msoButtonCaption = 2
    End Enum

    Public Class CommandBars
        Implements IEnumerable(Of CommandBar)
        Private ReadOnly bars As New List(Of CommandBar)

        ''' <summary>Throws, as Office does, when no bar has this name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As CommandBar
            Get
                SyncLock bars
                    For Each bar In bars
                        ' Only a name is matched, so a numeric index such as 1 is compared as the
                        ' name "1" and throws, while Office also takes a one-based index.
                        If String.Equals(bar.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return bar
                    Next
                End SyncLock
                Throw New ArgumentException("Invalid procedure call or argument: no command bar '" & CStr(Index) & "'")
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                SyncLock bars
                    Return bars.Count
                End SyncLock
            End Get
        End Property

        Public Function Add(Optional Name As Object = Nothing, Optional Position As Object = Nothing, Optional MenuBar As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBar
            Dim bar As New CommandBar With {.Name = CStr(Name)}
            SyncLock bars
                bars.Add(bar)
            End SyncLock
            Return bar
        End Function

        Public Function GetEnumerator() As IEnumerator(Of CommandBar) Implements IEnumerable(Of CommandBar).GetEnumerator
            SyncLock bars
                Return bars.ToList().GetEnumerator()
            End SyncLock
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class CommandBar
        Public Property Name As String
        Public Property Visible As Boolean
        Public ReadOnly Property Controls As New CommandBarControls

        Public Function FindControl(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing, Optional Recursive As Object = Nothing) As CommandBarControl
            ' Type, Id, Visible and Recursive are ignored: the first control whose Tag matches is
            ' returned, or the first control at all when Tag is Nothing, where Office also matches
            ' the other criteria.
            For Each ctrl In Controls
                If Tag Is Nothing OrElse ctrl.Tag = CStr(Tag) Then Return ctrl
            Next
            Return Nothing
        End Function
    End Class

    Public Class CommandBarControls
        Implements IEnumerable(Of CommandBarControl)
        Private ReadOnly items As New List(Of CommandBarControl)

        Public ReadOnly Property Count As Integer
            Get
                SyncLock items
                    Return items.Count
                End SyncLock
            End Get
        End Property

        Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
            ' Only a combo box type is honoured; every other type, popup included, becomes a
            ' CommandBarButton, and Id, Before and Temporary are ignored, unlike Office.
            Dim ctrl As CommandBarControl = If(Type IsNot Nothing AndAlso CType(Type, MsoControlType) = MsoControlType.msoControlComboBox, New CommandBarComboBox, New CommandBarButton)
            ctrl.Parameter = If(Parameter Is Nothing, "", CStr(Parameter))
            SyncLock items
                items.Add(ctrl)
            End SyncLock
            Return ctrl
        End Function

        Public Function GetEnumerator() As IEnumerator(Of CommandBarControl) Implements IEnumerable(Of CommandBarControl).GetEnumerator
            SyncLock items
                Return items.ToList().GetEnumerator()
            End SyncLock
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class CommandBarControl
        Public Property Caption As String = ""
        Public Property Tag As String = ""
        Public Property TooltipText As String = ""
        Public Property BeginGroup As Boolean
        Public Property OnAction As String = ""
        Public Property Parameter As String = ""
        Public Property Visible As Boolean = True
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Property FaceId As Integer
        Public Property Style As MsoButtonStyle

        Public Event Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        ''' <summary>What Office does when the user clicks the button.</summary>
        Public Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class

    Public Class CommandBarComboBox
        Inherits CommandBarControl
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl
        Public ReadOnly Property Controls As New CommandBarControls
    End Class
End Namespace
