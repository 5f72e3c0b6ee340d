Public Class c_Cursor
    Private WithEvents Cursor As Label
    Private MainClass As IPlanerView
    Friend WithEvents FrontPanel As Panel

    Public SelectedHour As Double
    Public SelectedDay As Date
    Public SelectedPerson As Integer
    Public SelectCursor As Boolean = False

    ''' <summary>
    ''' The label covers the cell, so a click on it reports that cell as the panel below would.
    ''' </summary>
    Private Sub Cursor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cursor.Click
        MainClass.SendSelectionChanged(SelectedDay, Int(SelectedHour), (SelectedHour - Int(SelectedHour)) * 60, PersonNb, True)
    End Sub

    ''' <summary>
    ''' The calendar takes the column counted from 0. The team view counts rows from 0 but
    ''' persons from 1, and only its first rows are persons; an order row sends 0, which the team
    ''' view reports without a person.
    ''' </summary>
    Friend Function PersonNb() As Integer
        If SelectedPerson < MainClass.Persons.Count Then Return SelectedPerson + If(TypeOf MainClass Is gg.cTeamView, 1, 0)
        Return 0
    End Function

    Public Sub New(ByVal MainClass As IPlanerView, ByVal FrontPanel As Panel)
        Me.MainClass = MainClass
        TimerBlink = New Timer
        TimerBlink.Interval = 500
        NewCursor(FrontPanel)
    End Sub
    ''' <summary>
    ''' Moves the cursor to the clicked cell: a half hour of a person column in the calendar, an
    ''' hour of a row in the team view. The selection event itself is sent by the front panel.
    ''' </summary>
    Private Sub FrontPanel_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles FrontPanel.MouseClick
        Dim Day As cDay = MainClass.DayFrom(e.X)
        If Day Is Nothing Then Exit Sub
        If TypeOf MainClass Is gg.cTeamView Then
            Dim TeamView As gg.cTeamView = MainClass
            Dim Row As cRow = TeamView.RowFrom(e.Y)
            If Row Is Nothing Then Exit Sub
            SetCursor(Day.DayDate, MainClass.TimeFrom(e.X).Hour, TeamView.Rows.IndexOf(Row))
        Else
            Dim Time As Date = MainClass.TimeFrom(e.Y)
            SetCursor(Day.DayDate, Time.Hour + If(Time.Minute >= 30, 0.5, 0), CType(MainClass, gg.c7Days).PersonColFrom(Day, e.X))
        End If
    End Sub
    ''' <summary>
    ''' The label is disposed with the old front panel, so each new panel gets a new one.
    ''' </summary>
    Public Sub NewCursor(ByVal FrontPanel As Panel)
        Me.FrontPanel = FrontPanel
        If Cursor Is Nothing OrElse Cursor.IsDisposed Then
            Cursor = New Label
            Cursor.Name = "Cursor"
            Cursor.BorderStyle = BorderStyle.FixedSingle
            Cursor.BackColor = Color.FromArgb(0, Color.Blue)
            Cursor.Visible = False
        End If
        FrontPanel.Controls.Add(Cursor)
        If SelectCursor Then SetCursor()
    End Sub
    Private Sub Cursor_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Cursor.Disposed
        TimerBlink.Stop()
    End Sub
    Private WithEvents TimerBlink As Timer
    Private BlinkIntervall As Integer = 0
    ''' <summary>
    ''' Each tick flips the alpha of BackColor between 2 and 0, so the label is at most faintly
    ''' tinted blue.
    ''' </summary>
    Private Sub TimerBlink_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerBlink.Tick
        If BlinkIntervall = 0 Then
            BlinkIntervall = 1
            Cursor.BackColor = Color.FromArgb(2, Color.Blue)
        Else
            BlinkIntervall = 0
            Cursor.BackColor = Color.FromArgb(0, Color.Blue)
        End If
        Cursor.Refresh()
    End Sub
    ''' <summary>
    ''' Places the label on the selected cell of the current layout; it is hidden while that cell
    ''' is not shown.
    ''' </summary>
    Public Sub SetCursor()
        If Cursor Is Nothing OrElse Cursor.IsDisposed Then Exit Sub
        Dim Bounds As Rectangle = CursorBounds()
        Cursor.Visible = Not Bounds.IsEmpty
        If Bounds.IsEmpty Then Exit Sub
        Cursor.Bounds = Bounds
        ' Appointment tiles stay above the cursor and can still be clicked.
        Cursor.SendToBack()
        TimerBlink.Start()
    End Sub
    Public Sub SetCursor(ByVal SelectedDay, ByVal SelectedHour, ByVal SelectedPerson)
        Me.SelectedDay = SelectedDay
        Me.SelectedHour = SelectedHour
        Me.SelectedPerson = SelectedPerson
        SelectCursor = True
        SetCursor()
        ' Both views keep their scrolling panel in MainPanel.
        If Cursor IsNot Nothing AndAlso Cursor.Visible Then CType(MainClass, Object).MainPanel.ScrollControlIntoView(Cursor)
    End Sub
    ''' <summary>
    ''' Keeps hour and person, e.g. when an appointment tile of another day is clicked.
    ''' </summary>
    Public Sub SetCursor(ByVal SelectedDay As Date)
        SetCursor(SelectedDay, SelectedHour, SelectedPerson)
    End Sub

    Private Function CursorBounds() As Rectangle
        If TypeOf MainClass Is gg.cTeamView Then
            Dim TeamView As gg.cTeamView = MainClass
            Dim Day As cDay = TeamView.Day(SelectedDay)
            If Day Is Nothing OrElse TeamView.Rows Is Nothing OrElse SelectedPerson < 0 OrElse SelectedPerson >= TeamView.Rows.Count Then Return Rectangle.Empty
            Dim Hour As cHour = TeamView.Hour(Int(SelectedHour))
            Dim Row As cRow = TeamView.Rows(SelectedPerson)
            Return New Rectangle(Day.Left + Hour.Left * Day.WidthFactor, Row.Top, Math.Max(Hour.Width * Day.WidthFactor, 4), Row.Heigth)
        Else
            Dim View As gg.c7Days = MainClass
            Dim Day As cDay = View.Day(SelectedDay)
            If Day Is Nothing OrElse SelectedPerson < 0 OrElse SelectedPerson >= View.Persons.Count Then Return Rectangle.Empty
            Dim Time As Date = TimeSerial(0, SelectedHour * 60, 0)
            Dim ColWidth As Integer = Day.Width / View.Persons.Count
            Return New Rectangle(Day.Left + ColWidth * SelectedPerson, View.HourY(Time), ColWidth, Math.Max(View.Hour(Time.Hour).Height / 2, 4))
        End If
    End Function
    ''' <summary>
    ''' One handler serves key previews from both the cursor label and the panel.
    ''' </summary>
    Private Sub FrontPanel_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles Cursor.PreviewKeyDown, FrontPanel.PreviewKeyDown
        ' The arrows step through days and half hours in the calendar, through hours and rows in
        ' the team view. A step off the shown cells is taken back.
        Dim Team As Boolean = TypeOf MainClass Is gg.cTeamView
        Dim OldDay As Date = SelectedDay, OldHour As Double = SelectedHour, OldPerson As Integer = SelectedPerson
        Select Case e.KeyCode
            Case Keys.Left : If Team Then SelectedHour -= 1 Else SelectedDay = SelectedDay.AddDays(-1)
            Case Keys.Right : If Team Then SelectedHour += 1 Else SelectedDay = SelectedDay.AddDays(1)
            Case Keys.Up : If Team Then SelectedPerson -= 1 Else SelectedHour -= 0.5
            Case Keys.Down : If Team Then SelectedPerson += 1 Else SelectedHour += 0.5
            Case Else : Exit Sub
        End Select
        If SelectedHour < 0 OrElse SelectedHour >= 24 OrElse CursorBounds().IsEmpty Then
            SetCursor(OldDay, OldHour, OldPerson)
        Else
            SetCursor(SelectedDay, SelectedHour, SelectedPerson)
            MainClass.SendSelectionChanged(SelectedDay, Int(SelectedHour), (SelectedHour - Int(SelectedHour)) * 60, PersonNb, True)
        End If
    End Sub
End Class
