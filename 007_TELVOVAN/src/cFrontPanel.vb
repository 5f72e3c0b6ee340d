' A transparent panel laid over a back panel turns mouse input into planner selections and new
' appointments. Dragging with the left button draws a translucent label in one person column that
' grows with the pointer, while the rounded start and end times go into the NewTask fields. Once
' the pointer moves without the button held, a timer removes the label unless the pointer is on
' it. Clicking the label sends an appointment to open as new. NewFrontPanel must run before
' FrontPanelShow, which docks the panel into the back panel and hands it to the cursor label.
Imports SyteTra

Public Class cFrontPanel
    Friend WithEvents FrontPanel As System.Windows.Forms.Panel
    ''' <summary>
    ''' The minute step passed to TimeRound for both the start and the end of a dragged appointment.
    ''' </summary>
    Public RoundFactor_Minute As Integer = 30
    Private OldFrontPanel As System.Windows.Forms.Panel
    Public Cursor As c_Cursor
    Private Sub FrontPanel_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles FrontPanel.MouseMove
        Try

            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' Columns are sized by dividing the day width by the person count, so no label is
                ' drawn without persons.
                If MainClass.Persons.Count > 0 Then
                    ' The first move of a drag creates the label, and later moves only stretch it.
                    If NewTaskLabel Is Nothing Then
                        NewTaskLabel = New System.Windows.Forms.Label
                        With NewTaskLabel
                            .BorderStyle = BorderStyle.FixedSingle
                            .BackColor = Color.FromArgb(80, Color.Blue)
                            .ForeColor = Color.White
                            .Height = 10
                            .Top = e.Y
                            Dim DT As cDay = MainClass.DayFrom(e.X)
                            Dim PC As Integer = MainClass.PersonColFrom(DT, e.X)
                            ' For example, with a day at Left 120 and Width 240, 4 persons and
                            ' column 2, each column is 60 wide, so Left = 120 + 60*2 + 3 = 243 and
                            ' Width = 55.
                            .Left = DT.Left + (DT.Width / MainClass.Persons.Count) * PC + 3
                            .Width = (DT.Width / MainClass.Persons.Count) - 5
                            ' Tag keeps the unrounded start time, which is rounded again for the
                            ' label text.
                            .Tag = MainClass.TimeFrom(e.Y)

                            ' PersonColFrom counts columns from 0, while Persons is indexed from 1
                            ' here.
                            Dim Pers As cPerson = MainClass.Persons.Item(PC + 1)
                            NewTaskPerson = Pers.DBObject
                            ' The start is built by joining the day's date text with the rounded
                            ' time and parsing the result.
                            NewTaskStart = CDate(DT.DayDate & " " & TimeRound(MainClass.TimeFrom(e.Y), RoundFactor_Minute))
                            NewTaskDay = DT.DayDate
                            MainClass.SendSelectionChanged(NewTaskDay, MainClass.TimeFrom(e.Y).Hour, MainClass.TimeFrom(e.Y).Minute, PC, True)

                            FrontPanel.Controls.Add(NewTaskLabel)
                            NewTaskLabel.BringToFront()
                        End With
                    Else
                        With NewTaskLabel
                            ' The label's top stays at the drag start, so its height follows the
                            ' pointer with 3 pixels below it.
                            .Height = e.Y - NewTaskLabel.Top + 3
                            ' The end always takes the start day's date, even if the pointer has
                            ' moved into another day's column.
                            NewTaskEnd = CDate(NewTaskDay & " " & TimeRound(MainClass.TimeFrom(e.Y), RoundFactor_Minute))
                            ' A drag that rounds to no length becomes half an hour; for example, a
                            ' start of 09:00 and an end of 09:00 give 09:30.
                            If NewTaskEnd = NewTaskStart Then NewTaskEnd = NewTaskStart.AddMinutes(30)
                            .Text = "Termin von: " & TimeRound(.Tag, RoundFactor_Minute).ToShortTimeString & vbNewLine & "bis: " & TimeRound(MainClass.TimeFrom(e.Y), RoundFactor_Minute).ToShortTimeString
                            .Refresh()
                        End With
                    End If
                End If
            Else
                ' The delay lets NewTaskLabel_MouseMove stop the timer, so the label survives
                ' while the pointer is on it and can be clicked.
                If NewTaskLabel IsNot Nothing Then
                    Me.TimerDisposeNewTask.Interval = 200
                    Me.TimerDisposeNewTask.Start()
                End If
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub


#Region "Control Click Events"
    Private Sub coPanel_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FrontPanel.MouseClick
        Dim X As Integer = e.X 'Die X-Position des Klicks
        Dim Y As Integer = e.Y 'die Y-Position des Klicks
        Dim selDate As Object = MainClass.DayFrom(e.X).DayDate
        Dim selHour As Object = MainClass.TimeFrom(e.Y).Hour
        Dim selMinute As Object = MainClass.TimeFrom(e.Y).Minute
        Dim DT As cDay = MainClass.DayFrom(e.X)
        Dim PC As Integer = MainClass.PersonColFrom(DT, e.X)
        ' Focus lets the panel's PreviewKeyDown, handled by the cursor, receive the arrow keys.
        FrontPanel.Select()

        ' Errors are ignored only from here on; the position lookups above are unprotected.
        On Error Resume Next
        Logging.WriteLine("Stunde:" & MainClass.TimeFrom(Y))

        ' The cursor object moves its label on the same click, and only this handler sends the
        ' selection.
        MainClass.SendSelectionChanged(selDate, selHour, selMinute, PC, True)
        Logging.WriteLine("")
    End Sub
#End Region

#Region "FrontPanel Events"
    Private Sub FrontPanel_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles FrontPanel.Paint
        Dim fSB As New System.Drawing.SolidBrush(Color.FromArgb(100, Color.Black))

        Dim sf As New StringFormat(StringFormatFlags.NoWrap)
        sf.Alignment = StringAlignment.Center

        For Each DT As cDay In MainClass.Days
            Dim fSize As Single = DT.Width / DT.WidthFactor / 12
            If fSize > 40 Then fSize = 40


        Next
        fSB.Dispose()
        sf.Dispose()

    End Sub

#End Region

#Region "NewTask"
    Private NewTaskPerson As TELVOVAN.PL.Person
    Private NewTaskStart As Date
    Private NewTaskEnd As Date
    Private NewTaskDay As Date
    Private WithEvents NewTaskLabel As System.Windows.Forms.Label
    Private WithEvents TimerDisposeNewTask As New Timer

    Private Sub TimerDisposeNewTask_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerDisposeNewTask.Tick
        If NewTaskLabel IsNot Nothing Then
            NewTaskLabel.Dispose()
            ' Clearing the reference makes the next drag create a new label.
            NewTaskLabel = Nothing
        End If
        TimerDisposeNewTask.Stop()
    End Sub

    Private Sub NewTaskLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewTaskLabel.Click
        Try
            Dim App As New TELVOVAN.PL.Appointment
            App.Personal_Key = NewTaskPerson.DB_Key
            App.StartDate = NewTaskStart
            App.EndDate = NewTaskEnd
            App.ShowInPlaner = True

            Dim OEA As New AppointmentSelectArgs
            OEA.Appointment = App
            OEA.StartDate = NewTaskStart
            OEA.EndDate = NewTaskEnd
            OEA.SelectedPerson = NewTaskPerson
            OEA.SelectType = AppointmentSelectArgs.SelectTypes.OpenAsNew

            ' The appointment is not saved here; it is only handed on as OpenAsNew with the
            ' dragged person and times.
            MainClass.SendAppointmentSelected(Me, OEA)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    Private Sub NewTaskLabel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NewTaskLabel.MouseMove
        Try
            Me.TimerDisposeNewTask.Stop()
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Disposing the old panel also disposes its child controls, including the cursor label, which
    ''' NewCursor then recreates.
    ''' </summary>
    Public Sub NewFrontPanel()
        Try
            ' FrontPanel is WithEvents, so this assignment moves the Handles FrontPanel handlers
            ' to the new panel.
            If FrontPanel IsNot Nothing Then OldFrontPanel = FrontPanel
            FrontPanel = New System.Windows.Forms.Panel
            FrontPanel.Name = "FrontPanel"
            FrontPanel.BackColor = Color.Transparent

            If OldFrontPanel IsNot Nothing Then OldFrontPanel.Dispose()
            OldFrontPanel = Nothing
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Public Sub FrontPanelShow()
        Try
            ' Layout is suspended so the add, resize and dock take effect in a single pass.
            BackPanel.SuspendLayout()
            If OldFrontPanel IsNot Nothing Then OldFrontPanel.Dispose()

            With FrontPanel
                BackPanel.Controls.Add(FrontPanel)
                .Location = BackPanel.Location
                .Size = BackPanel.Size
                .Dock = DockStyle.Fill
            End With

            BackPanel.ResumeLayout()
            ' The cursor label is put back on the current panel and placed on its stored cell
            ' again.
            If Cursor IsNot Nothing Then Cursor.NewCursor(FrontPanel)

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    Private MainClass As TELVOVAN.gg.c7Days
    Private WithEvents BackPanel As System.Windows.Forms.Panel
    Public Sub New(ByVal MainClass As IPlanerView, ByVal BackPanel As System.Windows.Forms.Panel)
        Me.MainClass = MainClass
        Me.BackPanel = BackPanel
        ' The panel has to exist before the cursor is built, because the cursor adds its label to
        ' it.
        NewFrontPanel()
        Cursor = New c_Cursor(MainClass, FrontPanel)
    End Sub
    Private lastTop As Integer = 0
    Private Sub cPanel_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackPanel.LocationChanged
        ' The panel is repainted only when the back panel's top changes, as it does during
        ' vertical scrolling; horizontal moves are ignored.
        If lastTop <> BackPanel.Top Then
            lastTop = BackPanel.Top
            If FrontPanel IsNot Nothing Then FrontPanel.Refresh()
        End If
    End Sub
End Class
