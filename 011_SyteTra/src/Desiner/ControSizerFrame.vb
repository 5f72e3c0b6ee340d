' Draws a selection frame around one or more controls on a design surface and lets them be resized
' or dragged together. The constructor computes the frame, creates one ControlSizer per selected
' control, subscribes to its begin, change and end events, and then places a small drag handle. A
' begin event from any sizer starts every sizer. Each change event applies the same offset to
' every control, measured from that control's starting location and size. The end event redraws
' each sizer and shows the handle again. Dragging the handle moves all controls by the pointer's
' travel, and SetMainFrame recomputes the enclosing rectangle and its four red guide lines after
' each step.
Imports SyteTra.Desiner

Namespace Desiner
Public Class ControSizerFrame
    Implements IDisposable
    ''' <summary>
    ''' Bounding rectangle of the whole selection in the parent's client coordinates, kept one pixel
    ''' short in width and height so that Left+Width and Top+Height fall on the last covered pixel.
    ''' </summary>
    Dim MainRect As Rectangle
    Dim ParentControl As Control
    Dim SelectedControls() As Object
    ''' <summary>
    ''' First selected control; it seeds the bounding rectangle, and SetMainFrame does nothing while
    ''' it is Nothing.
    ''' </summary>
    Dim SelectedControl As Object
    Dim TopLine As Control
    Dim BottomLine As Control
    Dim LeftLine As Control
    Dim RightLine As Control

    ''' <summary>
    ''' The 15 by 15 handle whose mouse events drive a drag of the whole selection.
    ''' </summary>
    WithEvents Mover As Control
    WithEvents ControlSizer As ControlSizer

    ''' <summary>
    ''' One sizer per selected control, in selection order; every event handler below loops over all
    ''' of them.
    ''' </summary>
    Dim ListOfControlSizer As List(Of ControlSizer)

    Public Sub New(ByVal ParentControl As Control, ByVal SelectedControls() As Control)
        If SelectedControls.Length = 0 Then Exit Sub
        If ParentControl Is Nothing Then Exit Sub
        SelectedControl = SelectedControls(0)
        Me.SelectedControls = SelectedControls

        If SelectedControls Is Nothing Or SelectedControls.Length = 0 Then SelectedControls = New Control() {CType(SelectedControl, Control)}
        Me.ParentControl = ParentControl
        SetMainFrame()
        ListOfControlSizer = New List(Of ControlSizer)
        ' Every sizer reports to the same three handlers, so a gesture on any one control is
        ' applied to the whole selection.
        For Each LoC As Control In SelectedControls
            Dim CS As New ControlSizer(ParentControl, LoC)
            AddHandler CS.SizerBegin, AddressOf ControlSizer_SizerBegin
            AddHandler CS.SizerChanged, AddressOf Me.ControlSizer_SizerChanged
            AddHandler CS.SizerEnd, AddressOf Me.ControlSizer_SizerEnd
            ListOfControlSizer.Add(CS)
        Next
        Mover = SetMover(Mover, MainRect)
    End Sub

    ''' <summary>
    ''' Rebuilds the frame, lines and handle from the controls' current positions, for use after
    ''' they changed outside this class.
    ''' </summary>
    Public Sub Refresh()
        SetMainFrame()
        Mover = SetMover(Mover, MainRect)
    End Sub



    Public Sub SetMainFrame()
        Try
            If SelectedControl Is Nothing Then Exit Sub
            MainRect = New Rectangle(SelectedControl.Location, SelectedControl.Size)
            Dim Screenoffset As Point = ParentControl.PointToScreen(New Point(0, 0))
            Dim bounds As Rectangle = SelectedControl.bounds
            ' For a Control, Location equals Bounds.Location, so Mft is (0,0). Mapping it to the
            ' screen and subtracting the parent's screen origin gives the control's position
            ' relative to the parent, even when it sits inside a nested container.
            Dim Mft As Point = New Point(MainRect.X - bounds.X, MainRect.Y - bounds.Y)
            Dim ScPoint As Point = SelectedControl.PointToScreen(Mft)
            MainRect.Location = New Point(CType(ScPoint.X - Screenoffset.X, Integer), CType(ScPoint.Y - Screenoffset.Y, Integer))
            Dim bottomRight As Point = New Point(CType(MainRect.X + SelectedControl.Size.Width, Integer), CType(MainRect.Y + SelectedControl.Size.Height, Integer))
            ' Grows the rectangle to cover every control. Example: controls at (10,20) sized 30x40
            ' and at (50,10) sized 20x20 give top-left (10,10) and bottom-right (70,60).
            For Each oC As Object In SelectedControls
                Dim Location As New Point(CType(oC.location.x - oC.bounds.X, Integer), CType(oC.location.y - oC.bounds.y, Integer))
                Dim C As Point = CType(oC.PointToScreen(Location), Point)
                If MainRect.Y > C.Y - Screenoffset.Y Then MainRect.Y = C.Y - Screenoffset.Y
                If MainRect.X > C.X - Screenoffset.X Then MainRect.X = C.X - Screenoffset.X
                If bottomRight.Y < C.Y - Screenoffset.Y + oC.Size.Height Then bottomRight.Y = C.Y - Screenoffset.Y + oC.Size.Height
                If bottomRight.X < C.X - Screenoffset.X + oC.Size.Width Then bottomRight.X = C.X - Screenoffset.X + oC.Size.Width
            Next
            ' Continuing the example, height is 60-10-1=49 and width is 70-10-1=59, so the right
            ' line lands at x=69 and the bottom line at y=59.
            MainRect.Height = bottomRight.Y - MainRect.Top - 1
            MainRect.Width = bottomRight.X - MainRect.Left - 1
            ' Each guide is one pixel thick and spans the parent's whole display rectangle,
            ' crossing at the frame's corners.
            LeftLine = SetLine(CType(LeftLine, HelpControl), ParentControl.DisplayRectangle.Top, MainRect.Left, 1, ParentControl.DisplayRectangle.Height)
            RightLine = SetLine(CType(RightLine, HelpControl), ParentControl.DisplayRectangle.Top, MainRect.Left + MainRect.Width, 1, ParentControl.DisplayRectangle.Height)
            TopLine = SetLine(CType(TopLine, HelpControl), MainRect.Top, ParentControl.DisplayRectangle.Left, ParentControl.DisplayRectangle.Width, 1)
            BottomLine = SetLine(CType(BottomLine, HelpControl), MainRect.Top + MainRect.Height, ParentControl.DisplayRectangle.Left, ParentControl.DisplayRectangle.Width, 1)
            ParentControl.Refresh()
        Catch ex As Exception
            SyteTra.Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reuses the given helper control or creates one and adds it to the parent, then sizes, places
    ''' and shows it on top. It returns Nothing if any step throws.
    ''' </summary>
    Public Function SetLine(ByVal DesignControl As HelpControl, ByVal Top As Integer, ByVal Left As Integer, ByVal w As Integer, ByVal h As Integer) As Control
        Try
            If DesignControl Is Nothing Then
                DesignControl = New HelpControl
                ParentControl.Controls.Add(DesignControl)
            End If
            With DesignControl
                .BackColor = Color.Red
                .Width = w
                .Height = h
                .Top = Top
                .Left = Left
                .BringToFront()
                .Visible = True
            End With
            Return DesignControl
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Places the handle 8 pixels above and 3 to the right of the frame's top-left, clamped so it
    ''' stays inside the parent. For a frame at (0,0), Top -8 becomes 1 and Left stays 3. When the
    ''' parent is under 51 pixels high, the second Top clamp wins.
    ''' </summary>
    Public Function SetMover(ByVal DesignControl As HelpControl, ByVal Rect As Rectangle) As Control
        Try
            If DesignControl Is Nothing Then
                DesignControl = New HelpControl
                ParentControl.Controls.Add(DesignControl)
            End If
            With DesignControl
                .BorderStyle = HelpControl.BorderStyles.Pointed
                .BackColor = Color.White
                .Top = Rect.Top - 8
                If .Top < 1 Then .Top = 1
                If .Top > ParentControl.Height - 50 Then .Top = ParentControl.Height - 50
                .Left = Rect.Left + 3
                If .Left < 3 Then .Left = 3
                If .Left > ParentControl.Width - 25 Then .Left = ParentControl.Width - 25
                .Width = 15
                .Height = 15
                .Cursor = Cursors.SizeAll
                .BringToFront()
                .Visible = True
            End With
            Return DesignControl
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


#Region "IDisposable Support"
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Releases the sizers, the four guides and the handle, then drops the references to the
        ' parent and the selection.
        If Not Me.disposedValue Then
            If disposing Then
                If ListOfControlSizer IsNot Nothing Then
                    For Each CT As ControlSizer In ListOfControlSizer
                        CT.Dispose()
                    Next
                    ListOfControlSizer.Clear()
                    ListOfControlSizer = Nothing
                End If
                If TopLine IsNot Nothing Then
                    TopLine.Dispose()
                    TopLine = Nothing
                End If
                If BottomLine IsNot Nothing Then
                    BottomLine.Dispose()
                    BottomLine = Nothing
                End If
                If LeftLine IsNot Nothing Then
                    LeftLine.Dispose()
                    LeftLine = Nothing
                End If
                If RightLine IsNot Nothing Then
                    RightLine.Dispose()
                    RightLine = Nothing
                End If
                If Mover IsNot Nothing Then
                    Mover.Dispose()
                    Mover = Nothing
                End If
                ParentControl = Nothing
                SelectedControls = Nothing
                SelectedControl = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Objekt richtig zu implementieren. Ändern Sie diesen Code nicht.
    ' Fügen Sie Bereinigungscode oben in Dispose(disposing As Boolean) ein.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Starting any one sizer starts them all, so each records its own origin before offsets
    ''' arrive. The handle is hidden for the rest of the gesture.
    ''' </summary>
    Private Sub ControlSizer_SizerBegin(ByVal CS As ControlSizer) Handles ControlSizer.SizerBegin
        For Each Cs1 As ControlSizer In ListOfControlSizer
            Cs1.BeginSizing()
        Next
        Mover.Visible = False
    End Sub

    ''' <summary>
    ''' The offsets are measured from the gesture's start, so each control gets its recorded
    ''' location and size plus the offset, snapped to the grid, rather than an accumulating delta.
    ''' </summary>
    Private Sub ControlSizer_SizerChanged(ByVal CS As ControlSizer, ByVal LocationOffset As Point, ByVal SizeOffset As Point) Handles ControlSizer.SizerChanged
        For Each CS1 As ControlSizer In ListOfControlSizer
            With CS1
                .Control.Location = DesignerFunctions.GetRastertLoaction(New Point(.Org_Loacation.X + LocationOffset.X, .Org_Loacation.Y + LocationOffset.Y))
                .Control.Size = DesignerFunctions.GetRastertSize(.Org_Size.Width + SizeOffset.X, .Org_Size.Height + SizeOffset.Y)
            End With
        Next
        SetMainFrame()
    End Sub

    ''' <summary>
    ''' Lets each sizer redraw around its control's final bounds, then places the handle at the new
    ''' frame corner and shows it.
    ''' </summary>
    Private Sub ControlSizer_SizerEnd(ByVal CS As ControlSizer) Handles ControlSizer.SizerEnd
        For Each CS1 As ControlSizer In ListOfControlSizer
            CS1.SetFrame()
        Next
        Mover = SetMover(CType(Mover, HelpControl), MainRect)
    End Sub
    ''' <summary>
    ''' Hides the handle, warps the pointer to the frame's top-left, and stores that corner in the
    ''' handle's client coordinates. The handle is not moved during the drag, so this reference
    ''' stays valid.
    ''' </summary>
    Private Sub Mover_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Mover.MouseDown
        Moving = True
        Mover.Visible = False
        ParentControl.Cursor = Cursors.Cross
        Dim p1 As Point = sender.PointToScreen(New Point(0, 0))
        Dim oldPosi As Point = Cursor.Position
        Dim AP As Point = ParentControl.PointToScreen(MainRect.Location)
        Cursor.Position = AP
        ' Pos equals AP minus the handle's screen origin. Example: handle at (203,92) on screen
        ' and corner at (200,100) give Pos (-3,8).
        Pos = New Point(-(p1.X - AP.X), -(p1.Y - AP.Y))
        For Each ac As ControlSizer In ListOfControlSizer
            ac.BeginSizing()
        Next
    End Sub
    ''' <summary>
    ''' True only between a press and a release on the handle, so moves without a press are ignored.
    ''' </summary>
    Dim Moving As Boolean
    Dim Pos As Point
    ''' <summary>
    ''' Last pointer position handled, used to skip repeated reports of the same position.
    ''' </summary>
    Dim LastCursor As Point
    Private Sub Mover_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Mover.MouseMove
        If Moving = False Then Exit Sub
        Logging.TraceInformation(e.Location.ToString)

        ' The offset is the distance of the pointer from the frame's starting corner. It is added
        ' to Org_Loacation and snapped to the grid. The pointer is read from the cursor, because
        ' Mono reports the moves of the hidden handle relative to its parent, and keeps sending
        ' moves while the guide lines are laid out under a pointer that stays put.
        If Cursor.Position = LastCursor Then Exit Sub
        LastCursor = Cursor.Position
        Dim P As Point = Mover.PointToClient(LastCursor)
        ' Pointer travel from the frame corner: with the corner at (200,100) and the pointer at
        ' (215,95), the offset is (15,-5), so a control that started at (40,30) goes to (55,25)
        ' before snapping.
        Dim offset As Point = New Point(P.X - Pos.X, P.Y - Pos.Y)
        For Each CS1 As ControlSizer In ListOfControlSizer
            With CS1
                Try
                    Logging.TraceInformation(.Org_Loacation.ToString)
                    Logging.TraceInformation(offset.ToString)
                    ' An exception on one control is caught inside the loop, so the remaining
                    ' controls are still moved.
                    .Control.Location = DesignerFunctions.GetRastertLoaction(New Point(.Org_Loacation.X + offset.X, .Org_Loacation.Y + offset.Y))
                Catch ex As Exception

                End Try
            End With
        Next
        SetMainFrame()
    End Sub
    Private SP As Point

    ''' <summary>
    ''' Ends the drag, redraws each sizer, shows the handle at the new frame corner, and resets the
    ''' parent's cursor.
    ''' </summary>
    Private Sub Mover_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Mover.MouseUp
        Moving = False
        For Each CS1 As ControlSizer In ListOfControlSizer
            CS1.SetFrame()
        Next
        Mover = SetMover(CType(Mover, HelpControl), MainRect)
        ParentControl.Cursor = Cursors.Default
    End Sub


End Class
End Namespace
