' Puts a transparent panel over a host panel, where a left-button drag marks a time range in a
' row. The range shows as a translucent label with a tooltip, and a click on the label sends a new
' appointment to the host view. Pointer positions become rows, days and times through
' MainClass.RowFrom, DayFrom and TimeFrom, and times are rounded by RoundFactor_Minute. The
' mouse-move handler, the label's click handler and a timer share the drag state: Row,
' NewTaskStart, NewTaskEnd and NewTaskLabel. The constructor builds the first panel, and
' FrontPanelShow must then place it in the back panel.
Imports SyteTra
Imports TELVOVAN.PL

Public Class cFrontPanel_TeamView
    ''' <summary>
    ''' Because this is a WithEvents field, assigning a new panel in NewFrontPanel moves every
    ''' Handles FrontPanel handler from the old panel to the new one.
    ''' </summary>
    Friend WithEvents FrontPanel As Panel
    Private OldFrontPanel As Panel
    Public Cursor As c_Cursor

    ''' <summary>
    ''' Step passed to TimeRound for every time that is shown or stored.
    ''' </summary>
    Public RoundFactor_Minute As Integer = 30
    Private WithEvents NewTaskLabel As Label
    ''' <summary>
    ''' Started when the mouse button is released with a label on screen; its Tick removes the label
    ''' and stops the timer, so it fires once per Start.
    ''' </summary>
    Private WithEvents TimerDisposeNewTask As New System.Windows.Forms.Timer
    Private MainClass As gg.cTeamView
    Private WithEvents BackPanel As Panel
    ''' <summary>
    ''' Last row looked up under the pointer. The click, double-click and move handlers overwrite
    ''' it, and NewTaskLabel_Click reads its person.
    ''' </summary>
    Private Row As cRow


    ''' <summary>
    ''' Set when a drag begins; NewTaskEnd is updated on every later move of the drag.
    ''' </summary>
    Private NewTaskStart As Date
    Private NewTaskEnd As Date
    Private NewTaskDay As Date
    Private ToolTip As New System.Windows.Forms.ToolTip

    ''' <summary>
    ''' Releases the tooltip together with the panel that shows it.
    ''' </summary>
    Private Sub FrontPanel_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles FrontPanel.Disposed
        If NOT ToolTip Is Nothing Then
            ToolTip.Dispose()
        End If
        ToolTip = Nothing
    End Sub


    ''' <summary>
    ''' Only stores the row under the pointer and beeps when there is one; no appointment is created
    ''' here.
    ''' </summary>
    Private Sub FrontPanel_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FrontPanel.MouseDoubleClick
        Row = MainClass.RowFrom(e.Y)
        If NOT Row Is Nothing Then
            If NOT Row Is Nothing Then
                Beep()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Last seen BackPanel.Top, so LocationChanged repaints only on vertical movement.
    ''' </summary>
    Private lastTop As Integer = 0
    Private Sub FrontPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FrontPanel.MouseMove
        Try
            ' With the left button held, the first move creates the label (drag start) and later
            ' moves stretch it; any move without that button ends the drag.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MainClass.Rows.Count > 0 Then
                    If NewTaskLabel Is Nothing Then
                        Row = MainClass.RowFrom(e.Y)
                        If Row Is Nothing Then Exit Sub
                        ' In task-list mode, rows without an Auftrag cannot start a drag.
                        If MainClass.ShowTaskList AndAlso Row.Auftrag Is Nothing Then Exit Sub
                        If Not Row Is Nothing Then
                            NewTaskLabel = New Label
                            ' SetToolTip configures only a new tooltip, so the old one is dropped
                            ' first to get a fresh one with the drag title.
                            If Not ToolTip Is Nothing Then ToolTip.Dispose()
                            ToolTip = Nothing
                            SetToolTip("Neuer Termin von:", "")
                            With NewTaskLabel
                                .BorderStyle = BorderStyle.FixedSingle
                                ' Alpha 80 of 255 makes the blue fill translucent over the
                                ' calendar.
                                .BackColor = Color.FromArgb(80, Color.Blue)
                                .ForeColor = Color.White
                                .Width = 10
                                .Left = e.X
                                Dim Day As cDay = MainClass.DayFrom(e.X)
                                .Top = Row.Top
                                .Height = Row.Heigth
                                ' Tag keeps the unrounded start time; the label text rounds it
                                ' again on each move.
                                .Tag = MainClass.TimeFrom(e.X)
                                Dim Person As cPerson = Row.Person
                                ' The day's date and the rounded time are joined as text and
                                ' parsed by CDate, so the culture's date format applies. If
                                ' DayFrom returns Nothing, this line throws and the outer Catch
                                ' logs it.
                                NewTaskStart = CDate(Day.DayDate & " " & TimeRound(MainClass.TimeFrom(e.X), RoundFactor_Minute))

                                NewTaskDay = Day.DayDate
                                FrontPanel.Controls.Add(NewTaskLabel)
                                NewTaskLabel.BringToFront()
                            End With
                        End If
                    Else
                        With NewTaskLabel
                            Try
                                .Width = (e.X - NewTaskLabel.Left) + 4
                                ' The end takes the day under the pointer, so a drag can cross
                                ' into another day's column.
                                NewTaskEnd = CDate(MainClass.DayFrom(e.X).DayDate & " " & TimeRound(MainClass.TimeFrom(e.X), RoundFactor_Minute))
                                ' A zero-length range is widened by a fixed 30 minutes, whatever
                                ' RoundFactor_Minute is. For example, if start and end both round
                                ' to 10:00, the end becomes 10:30.
                                If NewTaskEnd = NewTaskStart Then NewTaskEnd = NewTaskStart.AddMinutes(30)
                                .Text = "Termin von: " & TimeRound(.Tag, RoundFactor_Minute).ToShortTimeString & vbNewLine & "bis: " & TimeRound(MainClass.TimeFrom(e.X), RoundFactor_Minute).ToShortTimeString
                                .Refresh()
                                ' The tooltip names the row's Auftrag when there is one, otherwise
                                ' it shows only the times.
                                If Not Row.Auftrag Is Nothing Then
                                    ToolTip.Show("Neuer Termin für: " & vbNewLine & Row.Auftrag.AuftragName & vbNewLine & "von: " & vbNewLine & DateValue(NewTaskStart) & " " & TimeRound(.Tag, RoundFactor_Minute).ToShortTimeString() & vbNewLine & "bis: " & vbNewLine & DateValue(NewTaskEnd) & " " & TimeRound(MainClass.TimeFrom(e.X), RoundFactor_Minute).ToShortTimeString(), FrontPanel, e.X + 20, e.Y + 20, 3000)
                                Else
                                    ToolTip.Show("Termin von: " & vbNewLine & DateValue(NewTaskStart) & " " & TimeRound(.Tag, RoundFactor_Minute).ToShortTimeString() & vbNewLine & "bis: " & vbNewLine & DateValue(NewTaskEnd) & " " & TimeRound(MainClass.TimeFrom(e.X), RoundFactor_Minute).ToShortTimeString(), FrontPanel, e.X + 20, e.Y + 20, 3000)
                                End If
                            Catch ex As Exception

                            End Try
                        End With
                    End If
                End If
            Else
                ' On release the label is kept for 500 ms. If the pointer reaches the label in
                ' that time, its MouseMove stops the timer, so the user can still click it.
                If Not NewTaskLabel Is Nothing Then
                    TimerDisposeNewTask.Interval = 500
                    TimerDisposeNewTask.Start()
                End If
                Row = MainClass.RowFrom(e.Y)
                If Not Row Is Nothing Then
                    If Not Row.Person Is Nothing Then
                        Dim Min As Date = MainClass.TimeFrom(e.X)
                        ' A default Date from TimeFrom means there is no time under the pointer,
                        ' so no hover tooltip is shown.
                        If Not Min = Nothing Then
                            ' The tooltip may have been disposed by a new panel, so a plain one is
                            ' created on demand.
                            If ToolTip Is Nothing Then ToolTip = New System.Windows.Forms.ToolTip
                            ' Shows the rounded hover time for 3 seconds, offset 20 pixels from
                            ' the pointer.
                            ToolTip.Show(TimeRound(Min, RoundFactor_Minute), FrontPanel, e.X + 20, e.Y + 20, 3000)

                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub coPanel_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FrontPanel.MouseClick
        ' Reports the clicked day to the host with zero for the other selection values; Row is
        ' refreshed for later handlers.
        Dim Day As cDay = MainClass.DayFrom(e.X)
        If Not Day Is Nothing Then
            MainClass.SendSelectionChanged(Day.DayDate, 0, 0, 0, True)
        End If
        Row = MainClass.RowFrom(e.Y)
        If Not Row Is Nothing Then
            Dim Person As cPerson = Row.Person
        End If


    End Sub
    Private Sub FrontPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles FrontPanel.Paint

    End Sub

    Private Sub TimerDisposeNewTask_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerDisposeNewTask.Tick
        Try
            ' Disposing removes the label from the panel. Setting the field to Nothing makes the
            ' next left-button move start a new drag.
            If Not NewTaskLabel Is Nothing Then
                NewTaskLabel.Dispose()
                NewTaskLabel = Nothing

                Notifier.Hide()
            End If
            TimerDisposeNewTask.Stop()
        Catch ex As Exception
            Logging.TraceInformation(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Hands the marked time to the host as a new appointment of the row's person, as the
    ''' calendar's front panel does.
    ''' </summary>
    Private Sub NewTaskLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewTaskLabel.Click
        Try
            ' Without a row, or when the row has no person, there is no owner for the appointment,
            ' so nothing is sent.
            If Row Is Nothing OrElse Row.Person Is Nothing Then Exit Sub
            ' The new appointment is keyed to the row person's ID and spans the dragged, rounded
            ' range.
            Dim App As New Appointment
            App.Personal_Key = Row.Person.ID
            App.StartDate = NewTaskStart
            App.EndDate = NewTaskEnd
            App.ShowInPlaner = True

            Dim OEA As New AppointmentSelectArgs
            OEA.Appointment = App
            OEA.StartDate = NewTaskStart
            OEA.EndDate = NewTaskEnd
            OEA.SelectedPerson = Row.Person.DBObject
            ' OpenAsNew asks the host to open the appointment as a new entry; the person's data
            ' object travels along.
            OEA.SelectType = AppointmentSelectArgs.SelectTypes.OpenAsNew

            MainClass.SendAppointmentSelected(Me, OEA)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub NewTaskLabel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NewTaskLabel.MouseMove
        ' Keeps the released label alive while the pointer is over it.
        TimerDisposeNewTask.Stop()
    End Sub

    ''' <summary>
    ''' Replaces the overlay panel. The new one is not shown until FrontPanelShow adds it to
    ''' BackPanel and rebinds the cursor.
    ''' </summary>
    Public Sub NewFrontPanel()
        Try
            If Not FrontPanel Is Nothing Then
                OldFrontPanel = FrontPanel
            End If
            If Not ToolTip Is Nothing Then
                ToolTip.Dispose()
            End If
            ToolTip = Nothing
            ' Assigning the WithEvents field first detaches the handlers, so disposing the old
            ' panel below does not run FrontPanel_Disposed.
            FrontPanel = New System.Windows.Forms.Panel
            With FrontPanel
                .Name = "FrontPanel"
                .BackColor = Color.Transparent
            End With
            If Not OldFrontPanel Is Nothing Then
                OldFrontPanel.Dispose()
            End If
            OldFrontPanel = Nothing
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Needs a panel from NewFrontPanel; the constructor guarantees one. SuspendLayout and
    ''' ResumeLayout apply the docking change in a single layout pass.
    ''' </summary>
    Public Sub FrontPanelShow()
        BackPanel.SuspendLayout()
        If Not OldFrontPanel Is Nothing Then
            OldFrontPanel.Dispose()
        End If

        With FrontPanel

            BackPanel.Controls.Add(FrontPanel)

            .Location = BackPanel.Location
            .Size = BackPanel.Size
            .Dock = DockStyle.Fill
        End With
        BackPanel.ResumeLayout()
        If Not Cursor Is Nothing Then
            ' The cursor is moved onto the current panel, because NewFrontPanel replaces it.
            Cursor.NewCursor(FrontPanel)
        End If
    End Sub

    ''' <summary>
    ''' NewFrontPanel must run before c_Cursor is created, since the cursor is given the panel.
    ''' </summary>
    Public Sub New(ByVal MainClass As IPlanerView, ByVal BackPanel As Panel)
        Me.MainClass = MainClass
        Me.BackPanel = BackPanel

        NewFrontPanel()

        Cursor = New c_Cursor(MainClass, FrontPanel)
    End Sub
    Private Sub cPanel_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackPanel.LocationChanged
        If Not lastTop = BackPanel.Top Then
            lastTop = BackPanel.Top
            If FrontPanel Is Nothing = False Then
                FrontPanel.Refresh()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Only a missing tooltip is created and configured (5-second delays, title from Titel). An
    ''' existing one keeps its settings and title.
    ''' </summary>
    Private Sub SetToolTip(ByVal Titel As String, ByVal Text As String)

        If ToolTip Is Nothing Then

            ToolTip = New ToolTip()
            ToolTip.AutomaticDelay = 5000
            ToolTip.AutoPopDelay = 5000
            ToolTip.InitialDelay = 5000
            ToolTip.StripAmpersands = False
            ToolTip.ShowAlways = True
            ToolTip.UseFading = False
            ToolTip.UseAnimation = False
            ToolTip.IsBalloon = False


            ToolTip.ToolTipTitle = Titel

        End If
    End Sub
End Class
