' Turns a container control into a design surface whose mouse events, and those of its named
' descendants, drive selection, placement of new controls and context-menu requests. A mouse-down
' either starts a drag preview panel when CreatingControl is set, or updates SelectedList and
' rebuilds a ControSizerFrame around it. A mouse-move resizes the preview. A mouse-up drops
' CreatingControl into a container or, on a right click, asks for a context menu. The Ctrl state
' comes from the parent form's key events and decides whether clicks add to the selection or
' replace it; Dispose detaches the handlers and drops the references.
Namespace Desiner
Public Class ControlSelector
    Implements IDisposable

    Public Event SelectionChanged(ByVal SelectedList As List(Of Control))
    Public Event ContextMenuNeeded(ByVal ClickedControl As Object)
    Public Event ControlListChanged(ByVal SelectedControl As Object)

    ''' <summary>
    ''' Last mouse-down point in the clicked control's coordinates; the move and up handlers measure
    ''' the drag from it.
    ''' </summary>
    Friend MouseDownLocation As Point
    Dim ControlKeyPressed As Boolean
    WithEvents ParentControl As Control
    WithEvents ParentForm As Form
    Dim ControSizerFrame As ControSizerFrame
    Dim SelectedList As New List(Of Control)

    Dim SizeLabel As Panel

    ''' <summary>
    ''' While set, clicks place this control instead of selecting; a successful drop in _MouseUp
    ''' clears it.
    ''' </summary>
    Friend CreatingControl As Object
    ''' <summary>
    ''' When True, a drop positions the control at the mouse-up point and keeps its own size rather
    ''' than taking the dragged rectangle.
    ''' </summary>
    Friend _DragFromDSTree As Boolean

    Public Sub New(ByVal ParentControl As Control)
        Me.ParentControl = ParentControl
        Me.ParentForm = ParentControl.FindForm
        AddHandlers()
    End Sub

    Sub Refresh()
        If ControSizerFrame IsNot Nothing Then ControSizerFrame.Refresh()
    End Sub

    ''' <summary>
    ''' Depth-first collection of named descendants, keyed as "Name  (Type)"; the ByRef list is the
    ''' accumulator shared by the recursive calls and is created when Nothing.
    ''' </summary>
    Function GetControlList(ByVal ParentControl As Control, ByVal IncludeUserControl As Boolean, ByRef List As List(Of KeyValuePair(Of String, Control))) As List(Of KeyValuePair(Of String, Control))
        If List Is Nothing Then List = New List(Of KeyValuePair(Of String, Control))
        If ParentControl IsNot Nothing Then
            For Each C As Control In ParentControl.Controls
                If C.Name IsNot Nothing AndAlso C.Name <> "" Then
                    List.Add(New KeyValuePair(Of String, Control)(C.Name & "  (" & C.GetType.ToString & ")", C))
                    ' Children of a UserControl are listed only when IncludeUserControl is True,
                    ' so with False a user control counts as one unit.
                    If IncludeUserControl Or Not TypeOf (C) Is UserControl Then
                        If C.HasChildren Then
                            If C.Name <> "" Then GetControlList(C, IncludeUserControl, List)
                        End If
                    End If
                End If
            Next
        End If
        Return List
    End Function

    Sub RemoveHandlers()
        ' Walks the tree from the ParentControl field, so it must run before that field is
        ' cleared.
        For Each Ctr In GetControlList(_ParentControl, True, Nothing)
            RemoveHandler Ctr.Value.MouseDown, AddressOf _MouseDown
            RemoveHandler Ctr.Value.MouseUp, AddressOf _MouseUp
            RemoveHandler Ctr.Value.MouseMove, AddressOf _MouseMove
        Next
    End Sub

    ''' <summary>
    ''' Attaches only to controls present at the time of the call; controls added later get no
    ''' handlers from it.
    ''' </summary>
    Sub AddHandlers()
        For Each Ctr In GetControlList(_ParentControl, True, Nothing)
            AddHandler Ctr.Value.MouseDown, AddressOf _MouseDown
            AddHandler Ctr.Value.MouseUp, AddressOf _MouseUp
            AddHandler Ctr.Value.MouseMove, AddressOf _MouseMove
        Next
    End Sub

    Private Sub _MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ParentControl.MouseDown
        MouseDownLocation = e.Location

        ' The previous frame is always disposed; a new one is built below only when the click came
        ' from a child.
        If ControSizerFrame IsNot Nothing Then
            ControSizerFrame.Dispose()
        End If

        If CreatingControl IsNot Nothing Then
            ' Only one preview panel exists at a time; it is added to the clicked control and
            ' grows in _MouseMove.
            If SizeLabel Is Nothing Then

                SizeLabel = New Panel

                SizeLabel.BorderStyle = BorderStyle.FixedSingle
                SizeLabel.BackColor = Color.Transparent

                SizeLabel.Location = e.Location
                SizeLabel.Name = "Sizer"
                SizeLabel.Size = New Point(10, 10)
                sender.Controls.Add(SizeLabel)

                SizeLabel.BringToFront()

            End If
        Else
            Dim C As Control = GetClickedControl(sender, True)

            ' With Ctrl held, a click toggles membership, except that a left click on an already
            ' selected control keeps it. Without Ctrl, the click replaces the selection, and a
            ' click on the surface itself yields Nothing and just clears it.
            If ControlKeyPressed Then
                If SelectedList.Contains(C) Then
                    If (Not (e.Button And MouseButtons.Left) = MouseButtons.Left) Then
                        SelectedList.Remove(C)
                    End If
                Else
                    If C IsNot Nothing Then SelectedList.Add(C)
                End If
            Else
                SelectedList.Clear()
                If C IsNot Nothing Then SelectedList.Add(C)
            End If

            ' Exceptions from focusing or building the frame are swallowed, so SelectionChanged is
            ' still raised.
            If sender IsNot ParentControl AndAlso ParentControl IsNot Nothing Then
                Try
                    ParentControl.Focus()
                    ControSizerFrame = New ControSizerFrame(ParentControl, SelectedList.ToArray)
                Catch ex As Exception

                End Try

            End If
            RaiseEvent SelectionChanged(SelectedList)
        End If
    End Sub

    Private Sub _MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ParentControl.MouseMove
        If CreatingControl Is Nothing Then Exit Sub

        If e.Button = MouseButtons.Left Then
            If SizeLabel IsNot Nothing Then
                ' Preview size is the offset from the mouse-down point, passed through
                ' DesignerFunctions.GetRastertLoaction.
                SizeLabel.Size = DesignerFunctions.GetRastertLoaction(New Point(e.X - MouseDownLocation.X, e.Y - MouseDownLocation.Y))
            End If
        End If
    End Sub

    Private Sub _MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ParentControl.MouseUp
        If CreatingControl IsNot Nothing Then
            Dim C As Control = sender
            ' Only these container types accept a drop; on any other target CreatingControl and
            ' the preview stay until a later mouse-up succeeds.
            If TypeOf C Is TabPage Or TypeOf C Is Panel Or TypeOf C Is Form Or TypeOf C Is GroupBox Then
                If _DragFromDSTree Then
                    CreatingControl.Location = DesignerFunctions.GetRastertLoaction(e.Location)
                Else
                    CreatingControl.Location = DesignerFunctions.GetRastertLoaction(MouseDownLocation)

                    ' Example: pressed at (20,20) and released at (120,50) gives an offset of 100
                    ' by 30; the result is applied only if both sides exceed 10, else the control
                    ' keeps its size.
                    Dim R As Size = DesignerFunctions.GetRastertSize(e.Location.X - MouseDownLocation.X, e.Location.Y - MouseDownLocation.Y)
                    If R.Width > 10 And R.Height > 10 Then
                        CreatingControl.Size = R
                    End If
                End If
                C.Controls.Add(CreatingControl)
                If CreatingControl IsNot Nothing Then
                    CreatingControl.BringToFront()
                End If

                If SizeLabel IsNot Nothing Then
                    SizeLabel.Dispose()
                    SizeLabel = Nothing
                End If

                If CreatingControl IsNot Nothing Then
                    RaiseEvent ControlListChanged(CreatingControl)
                End If
                ' Clearing it returns the selector to selection mode.
                CreatingControl = Nothing
            End If
        Else
            If e.Button = MouseButtons.Right Then
                ' Outside creation mode, the resolved control may be Nothing when the surface
                ' itself was right-clicked.
                RaiseEvent ContextMenuNeeded(GetClickedControl(sender, True))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects C from code and replaces the selection; passing ParentControl selects it without a
    ''' sizing frame.
    ''' </summary>
    Friend Sub SelectControl(ByVal C As Control)
        If ControSizerFrame IsNot Nothing Then
            ControSizerFrame.Dispose()
        End If
        SelectedList.Clear()
        If C IsNot Nothing Then SelectedList.Add(C)
        If C IsNot ParentControl Then
            ControSizerFrame = New ControSizerFrame(ParentControl, SelectedList.ToArray)
        End If
        RaiseEvent SelectionChanged(SelectedList)
    End Sub

    Private Function GetClickedControl(ByVal Sender As Object, ByVal SetAsSelectetItem As Boolean) As Control
        Try
            Dim C As Control = Sender

            ' A sender found in this list, named and not inside a user control, is returned as is.
            For Each pC In GetControlList(ParentControl, False, Nothing)
                If pC.Value Is C Then Return pC.Value
            Next

            If C Is ParentControl Then Return Nothing

            If C.Parent IsNot Nothing Then
                ' Ancestors are tested from the fourth level down, so the outermost UserControl
                ' within four levels wins; failing that, the direct parent is returned.
                If C.Parent.Parent IsNot Nothing AndAlso _
                    C.Parent.Parent.Parent IsNot Nothing AndAlso _
                    TypeOf C.Parent.Parent.Parent.Parent Is UserControl Then
                    Return C.Parent.Parent.Parent.Parent
                ElseIf C.Parent.Parent IsNot Nothing AndAlso TypeOf C.Parent.Parent.Parent Is UserControl Then
                    Return C.Parent.Parent.Parent

                ElseIf TypeOf C.Parent.Parent Is UserControl Then
                    Return C.Parent.Parent
                Else

                    Return C.Parent
                End If
            End If

            Return C.Parent

        Catch ex As Exception
            ' Errors are logged and end in a Nothing result.
            Logging.TraceError(ex)
        End Try
        Return Nothing
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue turns repeated calls into no-ops.
        If Not Me.disposedValue Then
            If disposing Then
                ' Handlers go first because RemoveHandlers walks the tree from ParentControl,
                ' which is cleared below.
                RemoveHandlers()
                If ControSizerFrame IsNot Nothing Then
                    ControSizerFrame.Dispose()
                    ControSizerFrame = Nothing
                End If
                If CreatingControl IsNot Nothing Then
                    CreatingControl = Nothing
                End If

                ' Setting the WithEvents fields to Nothing also detaches the handlers bound by
                ' Handles clauses.
                ParentControl = Nothing
                ParentForm = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub


    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub ParentForm_KeyDown(sender As Object, e As KeyEventArgs) Handles ParentForm.KeyDown
        ' e.Control reports whether Ctrl is down at this key event, so releasing Ctrl resets the
        ' flag to False.
        ControlKeyPressed = e.Control
    End Sub

    Private Sub ParentForm_KeyUp(sender As Object, e As KeyEventArgs) Handles ParentForm.KeyUp
        ControlKeyPressed = e.Control
    End Sub
#End Region

End Class
End Namespace
