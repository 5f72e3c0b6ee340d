' Represents one appointment as a Label in the planner and draws that label itself, using the
' appointment's data and a privacy gate. Create it with the appointment first, then assign
' Control, because the Control setter reads DBObject. The BackColor field is shared state: the
' mouse enter and leave handlers change it, and the Paint handler draws with it after each
' Refresh. The tooltip is built when the mouse enters and is thrown away when it leaves. Clicks
' are passed on to MainClass, which gets the cursor and selection calls.
Imports SyteTra

Public Class cTask
    Public MainClass As IPlanerView
    Public DBObject As PL.Appointment
    Public TaskBegin As DateTime
    Public TaskEnde As DateTime
    Public Duration As TimeSpan
    Public DayOfThisTask As Date
    Public ID As String
    Public MaxCount As Integer
    Public PosNb As Integer
    Private WithEvents TaskControl As System.Windows.Forms.Label
    Private WithEvents ToolTip As System.Windows.Forms.ToolTip
    Private IsPrivate As Boolean
    Private DisplayPrivate As Boolean
    Private BackColor As System.Drawing.Color = Drawing.Color.LightGray

    ''' <summary>
    ''' Assigning a label attaches all the WithEvents handlers below to it. Icon-only appointments
    ''' get no border, and all others get a single-line frame.
    ''' </summary>
    Public Property Control() As System.Windows.Forms.Label
        Get
            Control = TaskControl
        End Get
        Set(ByVal Value As System.Windows.Forms.Label)
            TaskControl = Value
            With TaskControl
                SetTaskColor()

                If DBObject.ShowOnlyAsIcon Then
                    .BorderStyle = Windows.Forms.BorderStyle.None
                Else
                    .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                End If
                .Margin = New System.Windows.Forms.Padding(100, 10, 10, 0)
            End With
        End Set
    End Property

    Sub New(ByVal ID As String, ByVal DBObject As PL.Appointment)
        Me.ID = ID
        Me.DBObject = DBObject
    End Sub

    ''' <summary>
    ''' Builds a tooltip title of at most 99 characters. When the name and the date suffix together
    ''' run past 99, the name is cut so that the "..." and the suffix still fit. For example, a
    ''' 40-character suffix and a 70-character name give 110, so the name is cut to 56 characters
    ''' and 56+3+40 makes 99.
    ''' </summary>
    Public Function GetTipTitel() As String
        ' On Error Resume Next means that a failing member read skips that line, and the title
        ' built so far is still returned.
        On Error Resume Next
        GetTipTitel = ""
        If DBObject.Private Then
            GetTipTitel &= "PRIVAT "
        End If
        If Not DBObject.Private Or DisplayPrivate Then
            Dim zusatz As String = "  am: " & Format(DayOfThisTask, "ddd dd.MM") & " von: " & DBObject.StartDate.ToShortTimeString & " bis: " & DBObject.EndDate.ToShortTimeString
            Dim PL1 As String = DBObject.Name

            If zusatz.Length + PL1.Length > 99 Then
                GetTipTitel &= Left(PL1, 96 - zusatz.Length) & "..." & zusatz
            Else
                GetTipTitel &= PL1 & zusatz
            End If
        End If

        ' The "PRIVAT " prefix can push the title past 99 characters, so it is trimmed once more
        ' here.
        Return Left(GetTipTitel, 99)
    End Function

    ''' <summary>
    ''' The function name is used as the accumulator and starts as Nothing, which concatenates as an
    ''' empty string. A hidden private appointment gets a single space instead of its status and
    ''' information.
    ''' </summary>
    Public Function GetTipText() As String
        On Error Resume Next

        If Not DBObject.Private Or DisplayPrivate Then
            If DBObject.Finished Then
                GetTipText &= "Erledigt" & vbNewLine
            Else
                GetTipText &= "noch nicht erledigt" & vbNewLine
            End If
            GetTipText &= vbNewLine & DBObject.Information & vbNewLine
        Else
            GetTipText &= " "
        End If

        Return GetTipText
    End Function

    ''' <summary>
    ''' Builds the multi-line text drawn inside the label: name, times, a finished marker, a blank
    ''' line and then the information. On an exception the error is logged, and the function returns
    ''' Nothing.
    ''' </summary>
    Public Function GetTaskText() As String
        Try

            Dim vText As String = ""

            If Not DBObject.Private Or DisplayPrivate Then 'Text
                If DBObject.Private Then vText = "PRIVAT-"
                vText = vText & DBObject.Name & vbNewLine
                vText = vText & "von:" & DBObject.StartDate.ToShortTimeString & " bis:" & DBObject.EndDate.ToShortTimeString & vbNewLine
                If DBObject.Finished Then
                    vText = vText & "ERLEDIGT!" & vbNewLine
                End If
                vText = vText & vbNewLine
                vText = vText & DBObject.Information
                GetTaskText = vText
            Else
                vText = "PRIVAT"
                GetTaskText = vText
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Function

    Sub SetTaskColor()
        With TaskControl
        End With
    End Sub

    Private Sub PaintAppointment()
        Dim vString As String = ""
        If DBObject.Private Then vString = "PRIVAT-"

        vString = vString & DBObject.Name & vbNewLine
        If DBObject.Finished Then
            vString = vString & "ERLEDIGT!" & vbNewLine
        End If
        vString = vString & vbNewLine
    End Sub

    ''' <summary>
    ''' Creates the tooltip only when none exists, so its title and text are read once for each
    ''' hover. MouseLeave disposes it, so the next hover rebuilds it from the current appointment
    ''' data.
    ''' </summary>
    Private Sub SetToolTip()
        If ToolTip Is Nothing Then
            ToolTip = New System.Windows.Forms.ToolTip()
            ToolTip.AutomaticDelay = 200
            ' 32000 ms keeps the balloon visible for about half a minute.
            ToolTip.AutoPopDelay = 32000
            ToolTip.StripAmpersands = True
            ToolTip.ShowAlways = True
            ToolTip.UseFading = False
            ToolTip.UseAnimation = True
            ToolTip.IsBalloon = True
            ToolTip.ToolTipTitle = GetTipTitel()
            ToolTip.SetToolTip(TaskControl, GetTipText())
        End If
    End Sub

    ''' <summary>
    ''' Moves the planner cursor to this task's day first, so that the selection it sends uses the
    ''' cursor's current hour and person number.
    ''' </summary>
    Private Sub TaskControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TaskControl.Click
        With MainClass.Cursor
            .SetCursor(DayOfThisTask)
            MainClass.SendSelectionChanged(DayOfThisTask, CInt(.SelectedHour), 0, .PersonNb, False)
        End With
    End Sub

    Private Sub TaskControl_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TaskControl.MouseClick
        TaskControl.Focus()
    End Sub

    ''' <summary>
    ''' Opening is allowed only when the appointment's details are visible. The selection event is
    ''' raised first, and the session opens the appointment only when one exists.
    ''' </summary>
    Private Sub TaskControl_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TaskControl.MouseDoubleClick
        Try

            If Not DBObject.Private Or DisplayPrivate Then
                Dim vArgs As New AppointmentSelectArgs

                vArgs.Appointment = DBObject
                vArgs.SelectType = AppointmentSelectArgs.SelectTypes.Open
                MainClass.SendAppointmentSelected(Me, vArgs)
                If mySession IsNot Nothing Then mySession.OpenAppointment(DBObject)
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Tags the context menu with this appointment on mouse down, before the menu opens, so its
    ''' item handlers can tell which appointment was clicked.
    ''' </summary>
    Private Sub TaskControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TaskControl.MouseDown
        If TaskControl.ContextMenuStrip IsNot Nothing Then TaskControl.ContextMenuStrip.Tag = DBObject
    End Sub

    ''' <summary>
    ''' Sets the hover colour and then forces a repaint, which picks up the new BackColor.
    ''' </summary>
    Private Sub TaskControl_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TaskControl.MouseEnter
        On Error Resume Next
        BackColor = Drawing.Color.White
        TaskControl.Refresh()
        SetToolTip()
    End Sub

    Private Sub TaskControl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TaskControl.MouseLeave
        Try
            BackColor = Drawing.Color.LightGray
            TaskControl.Refresh()
            If ToolTip IsNot Nothing Then
                ToolTip.Dispose()
                ToolTip = Nothing
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Paints in layers, each drawn over the last. The hover colour goes down first. For an
    ''' unfinished appointment its own colour follows at alpha 180, so the hover colour shows
    ''' through. A hidden private appointment is covered in opaque dim gray, and a visible private
    ''' one gets a gray gradient. Then come the icon, the text and the priority bar, and a finished
    ''' appointment is veiled last.
    ''' </summary>
    Private Sub TaskControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TaskControl.Paint
        On Error Resume Next

        With TaskControl
            If Not DBObject.ShowOnlyAsIcon Then
                Dim aBrush As New System.Drawing.SolidBrush(BackColor)
                e.Graphics.FillRectangle(aBrush, e.ClipRectangle)

                If Not DBObject.Finished Then
                    aBrush.Dispose()
                    aBrush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(180, DBObject.BackColor))
                End If
                ' Changing the brush colour to a named colour also makes it fully opaque, which
                ' covers the appointment colour.
                If DBObject.Private And Not DisplayPrivate Then
                    aBrush.Color = Drawing.Color.DimGray
                End If
                e.Graphics.FillRectangle(aBrush, e.ClipRectangle)
                If DBObject.Private And DisplayPrivate Then
                    Dim vGradient As New Drawing2D.LinearGradientBrush(e.ClipRectangle, Drawing.Color.Transparent, Drawing.Color.DimGray, Drawing2D.LinearGradientMode.Horizontal)
                    e.Graphics.FillRectangle(vGradient, e.ClipRectangle)
                    vGradient.Dispose()
                End If

                If Not DBObject.Private Or DisplayPrivate Then
                    ' The icon sits 16 px from the right edge, at the top.
                    e.Graphics.DrawImage(DBObject.Image1, New Point(.Width - 16, 0))
                    Val(DBObject.DB_Key)
                End If

                Dim vFont As New System.Drawing.Font("Arial", 7)
                Dim vBounds As Object = New Rectangle(3, 0, .Width, .Height)
                e.Graphics.DrawString(GetTaskText(), vFont, Brushes.Black, vBounds)
                vFont.Dispose()

                ' A PrioColor whose ARGB value is 0 means no priority bar. Otherwise a 5 px line
                ' is drawn along the left edge.
                If DBObject.PrioColor.ToArgb <> 0 Then
                    Dim vPen As New Pen(DBObject.PrioColor, 5)
                    e.Graphics.DrawLine(vPen, 0, 0, 0, .Height)
                    vPen.Dispose()
                End If

                If DBObject.Finished Then
                    aBrush.Dispose()
                    ' A light gray veil at alpha 170 over the whole clip area dims finished
                    ' appointments, including their text.
                    aBrush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(170, Drawing.Color.LightGray))
                    e.Graphics.FillRectangle(aBrush, e.ClipRectangle)
                End If
                aBrush.Dispose()
            Else

                ' In icon-only mode the image sits at x=3, and the text starts at x=22, clear of
                ' the icon.
                e.Graphics.DrawImage(DBObject.Image1, New Point(3, 0))

                If DBObject.PrioColor.ToArgb <> 0 Then
                    Dim vPen As New Pen(DBObject.PrioColor, 5)
                    e.Graphics.DrawLine(vPen, 0, 0, 0, .Height)
                    vPen.Dispose()
                End If

                Dim vFont As New System.Drawing.Font("Arial", 7)
                Dim vBounds As Object = New Rectangle(22, 0, .Width - 22, .Height)
                e.Graphics.DrawString(GetTaskText(), vFont, Brushes.Black, vBounds)
                vFont.Dispose()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Draws the standard background, border and text, then draws a 10×10 azure square in the
    ''' top-left corner.
    ''' </summary>
    Private Sub ToolTip_Draw(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawToolTipEventArgs) Handles ToolTip.Draw
        e.DrawBackground()
        e.DrawBorder()
        e.DrawText()
        e.Graphics.FillRectangle(System.Drawing.Brushes.Azure, 0, 0, 10, 10)
    End Sub

    Private Sub ToolTip_Popup(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles ToolTip.Popup

    End Sub
End Class
