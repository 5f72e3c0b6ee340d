' Draws eight small square handles around a control on its parent, one at each corner and edge
' midpoint, and turns drags on them into resize offsets. SetFrame lays the handles out from the
' control's current bounds. It creates them through SetSizer on the first call and only
' repositions them after that. A press on a handle records the press point and raises SizerBegin.
' Each pointer move while pressed raises SizerChanged with offsets worked out for that handle, and
' release raises SizerEnd. BeginSizing hides the handles and keeps the control's starting bounds,
' and Dispose removes the handles.
Namespace Desiner
Class ControlSizer
    Implements IDisposable
    ''' <summary>
    ''' Raised on the press of any handle, before the SizerChanged events of that drag.
    ''' </summary>
    Public Event SizerBegin(ByVal CS As ControlSizer)
    Public Event SizerEnd(ByVal CS As ControlSizer)
    ''' <summary>
    ''' LocationOffset moves the control's origin and SizeOffset, a Point used as width and height
    ''' change, resizes it; both are totals measured from the press point, not steps from the
    ''' previous move.
    ''' </summary>
    Public Event SizerChanged(ByVal CS As ControlSizer, ByVal LocationOffset As Point, ByVal SizeOffset As Point)

    Private ParentControl As Control
    ''' <summary>
    ''' Typed as Object, so its members are reached late bound; SetFrame and BeginSizing read
    ''' PointToScreen, Width, Height, Location and Size from it.
    ''' </summary>
    Friend WithEvents Control As Object
    ''' <summary>
    ''' Only this handle is declared WithEvents; the other seven get their mouse handlers through
    ''' AddHandler in SetSizer.
    ''' </summary>
    Private WithEvents TopLeftSizer As Control
    Private TopRightSizer As Control
    Private DownLeftSizer As Control
    Private DownRightSizer As Control
    Private TopMiddleSizer As Control
    Private DownMiddleSizer As Control
    Private LeftMiddleSizer As Control
    Private RightMiddleSizer As Control
    Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

    ''' <summary>
    ''' Lays out the handles at once, so the parent must already hold the control for the screen
    ''' mapping in SetFrame to give its real position.
    ''' </summary>
    Sub New(ByVal ParentControl As Control, ByVal Control As Control)
        Me.ParentControl = ParentControl
        Me.Control = Control
        SetFrame()

    End Sub

    Sub SetFrame()
        Try
            If Control Is Nothing Then Exit Sub
            If ParentControl Is Nothing Then Exit Sub

            ' Both origins go to screen coordinates and are subtracted, which gives the control's
            ' position in the parent's client area even when it sits inside nested containers.
            Dim uPos As Point = ParentControl.PointToScreen(New Point(0, 0))
            Dim cPos As Point = Control.PointToScreen(New Point(0, 0))
            Dim cPosUns As New Drawing.Rectangle(cPos.X - uPos.X, cPos.Y - uPos.Y, Control.Width, Control.Height)

            ' Handles are 5 by 5, so those at Left - 4 cover the control's first pixel column
            ' while those at Left + Width sit just outside it; for a control at (100, 50) of size
            ' 40 by 20 the top middle handle lands at top 46, left 100 + 20 - 2 = 118.
            TopLeftSizer = SetSizer(TopLeftSizer, cPosUns.Top - 4, cPosUns.Left - 4, Cursors.SizeNWSE)
            TopRightSizer = SetSizer(TopRightSizer, cPosUns.Top - 4, cPosUns.Left + cPosUns.Width, Cursors.SizeNESW)
            DownLeftSizer = SetSizer(DownLeftSizer, cPosUns.Top + cPosUns.Height, cPosUns.Left - 4, Cursors.SizeNESW)
            DownRightSizer = SetSizer(DownRightSizer, cPosUns.Top + cPosUns.Height, cPosUns.Left + cPosUns.Width, Cursors.SizeNWSE)
            ' Width / 2 is a Double, and its conversion to the Integer parameter rounds to the
            ' nearest value, with halves going to the even one.
            TopMiddleSizer = SetSizer(TopMiddleSizer, cPosUns.Top - 4, cPosUns.Left + cPosUns.Width / 2 - 2, Cursors.SizeNS)
            DownMiddleSizer = SetSizer(DownMiddleSizer, cPosUns.Top + cPosUns.Height, cPosUns.Left + cPosUns.Width / 2 - 2, Cursors.SizeNS)
            LeftMiddleSizer = SetSizer(LeftMiddleSizer, cPosUns.Top + cPosUns.Height / 2 - 2, cPosUns.Left - 4, Cursors.SizeWE)
            RightMiddleSizer = SetSizer(RightMiddleSizer, cPosUns.Top + cPosUns.Height / 2 - 2, cPosUns.Left + cPosUns.Width, Cursors.SizeWE)
        Catch ex As Exception
            ' A failure is traced, and the handles placed before it stay where they are.
            TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the given handle only moved and restyled, or a new one that is added to the parent
    ''' and wired to the three mouse handlers; on an exception it returns Nothing, which the caller
    ''' stores into the field.
    ''' </summary>
    Friend Function SetSizer(ByVal DesignControl As HelpControl, ByVal Top As Integer, ByVal Left As Integer, ByVal Cursor As Cursor)
        Try

            If DesignControl Is Nothing Then
                DesignControl = New HelpControl()
                ParentControl.Controls.Add(DesignControl)
                AddHandler DesignControl.MouseMove, AddressOf Sizer_MouseMove
                AddHandler DesignControl.MouseUp, AddressOf Sizer_MouseUp
                AddHandler DesignControl.MouseDown, AddressOf Sizer_MouseDown
            End If
            With DesignControl
                .BorderStyle = HelpControl.BorderStyles.Single2D
                .BackColor = Color.White
                .Width = 5
                .Height = 5
                .Top = Top
                .Left = Left
                .Cursor = Cursor
                ' Keeps the handle above the edited control, which shares the same parent.
                .BringToFront()
                .Visible = True
            End With

            Return DesignControl
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

                If TopLeftSizer IsNot Nothing Then
                    ' Disposing a handle also takes it out of the parent's Controls collection, so
                    ' no handle is left on the parent.
                    TopLeftSizer.Dispose()
                    TopLeftSizer = Nothing
                End If
                If TopMiddleSizer IsNot Nothing Then
                    TopMiddleSizer.Dispose()
                    TopMiddleSizer = Nothing
                End If
                If TopRightSizer IsNot Nothing Then
                    TopRightSizer.Dispose()
                    TopRightSizer = Nothing
                End If
                If DownLeftSizer IsNot Nothing Then
                    DownLeftSizer.Dispose()
                    DownLeftSizer = Nothing
                End If
                If DownMiddleSizer IsNot Nothing Then
                    DownMiddleSizer.Dispose()
                    DownMiddleSizer = Nothing
                End If
                If DownRightSizer IsNot Nothing Then
                    DownRightSizer.Dispose()
                    DownRightSizer = Nothing
                End If
                If LeftMiddleSizer IsNot Nothing Then
                    LeftMiddleSizer.Dispose()
                    LeftMiddleSizer = Nothing
                End If
                If RightMiddleSizer IsNot Nothing Then
                    RightMiddleSizer.Dispose()
                    RightMiddleSizer = Nothing
                End If
                ' With the references gone, a later SetFrame call exits at once.
                Control = Nothing
                ParentControl = Nothing

            End If

        End If
        ' Set even when disposing is False, so any second call does nothing.
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(disposing As Boolean) ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' True between a press and a release on a handle; only then do pointer moves raise
    ''' SizerChanged.
    ''' </summary>
    Dim Sizeing As Boolean
    ''' <summary>
    ''' Press point in the pressed handle's client coordinates; it does not change during the drag,
    ''' so each offset is measured from it.
    ''' </summary>
    Dim Pos As Point
    ''' <summary>
    ''' Last screen position handled, so a move event with an unchanged pointer raises nothing.
    ''' </summary>
    Dim LastCursor As Point
    Private Sub Sizer_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Moving is True only while this handler runs; the LocationChanged and SizeChanged
        ' handlers test it.
        Moving = True
        If Sizeing AndAlso Cursor.Position <> LastCursor Then
            LastCursor = Cursor.Position
            Dim SizeOffset As New Point()
            Dim LocationOffset As New Point()
            ' The pointer is read from the cursor, because Mono reports the moves of the hidden
            ' handle relative to its parent, and keeps sending moves while the guide lines are
            ' laid out under a pointer that stays put.
            Dim P As Point = sender.PointToClient(LastCursor)
            e = New MouseEventArgs(e.Button, e.Clicks, P.X, P.Y, e.Delta)

            ' Each handle changes only the edges it sits on: a moved top or left edge shifts the
            ' location by the pointer delta and changes the size by its negative, so the opposite
            ' edge stays put; press at (2, 2) on TopLeftSizer, pointer now at (7, 4):
            ' LocationOffset (5, 2), SizeOffset (-5, -2).
            If sender Is TopLeftSizer Then
                LocationOffset.X = -(Pos.X - e.X)
                LocationOffset.Y = -(Pos.Y - e.Y)
                SizeOffset.X = Pos.X - e.X
                SizeOffset.Y = Pos.Y - e.Y
            End If
            If sender Is TopMiddleSizer Then
                LocationOffset.Y = -(Pos.Y - e.Y)
                SizeOffset.Y = Pos.Y - e.Y
            End If
            If sender Is TopRightSizer Then
                LocationOffset.Y = -(Pos.Y - e.Y)
                SizeOffset.X = -(Pos.X - e.X)
                SizeOffset.Y = Pos.Y - e.Y
            End If
            ' Bottom and right edges only change the size by the delta, and the location stays.
            If sender Is DownRightSizer Then
                SizeOffset.X = -(Pos.X - e.X)
                SizeOffset.Y = -(Pos.Y - e.Y)
            End If
            If sender Is DownMiddleSizer Then
                SizeOffset.Y = -(Pos.Y - e.Y)
            End If
            If sender Is DownLeftSizer Then
                SizeOffset.X = Pos.X - e.X
                SizeOffset.Y = -(Pos.Y - e.Y)
                LocationOffset.X = -(Pos.X - e.X)
            End If
            If sender Is RightMiddleSizer Then
                SizeOffset.X = -(Pos.X - e.X)
            End If
            If sender Is LeftMiddleSizer Then
                LocationOffset.X = -(Pos.X - e.X)
                SizeOffset.X = Pos.X - e.X
            End If

            RaiseEvent SizerChanged(Me, LocationOffset, SizeOffset)
        End If
        Moving = False
    End Sub
    Private Sub Sizer_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TopLeftSizer.MouseDown
        ' e.Location is relative to the pressed handle, the same frame the move handler maps the
        ' cursor into.
        Pos = e.Location
        Sizeing = True
        RaiseEvent SizerBegin(Me)
    End Sub

    Private Sub Sizer_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TopLeftSizer.MouseUp
        Sizeing = False
        RaiseEvent SizerEnd(Me)
    End Sub
    Friend Org_Loacation As Point
    Friend Org_Size As Size
    ''' <summary>
    ''' Hides the handles for the drag and stores the control's bounds. A failure is swallowed, such
    ''' as when Control is Nothing after Dispose.
    ''' </summary>
    Friend Sub BeginSizing()
        Try
            If TopLeftSizer IsNot Nothing Then TopLeftSizer.Visible = False
            If TopMiddleSizer IsNot Nothing Then TopMiddleSizer.Visible = False
            If TopRightSizer IsNot Nothing Then TopRightSizer.Visible = False
            If DownLeftSizer IsNot Nothing Then DownLeftSizer.Visible = False
            If DownMiddleSizer IsNot Nothing Then DownMiddleSizer.Visible = False
            If DownRightSizer IsNot Nothing Then DownRightSizer.Visible = False
            If LeftMiddleSizer IsNot Nothing Then LeftMiddleSizer.Visible = False
            If RightMiddleSizer IsNot Nothing Then RightMiddleSizer.Visible = False
            Org_Loacation = Control.Location
            Org_Size = Control.Size

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Control_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Moving And Not Sizeing Then
        End If
    End Sub
    Dim Moving As Boolean
    Private Sub Control_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Moving And Not Sizeing Then
        End If
    End Sub

End Class
End Namespace
