Imports System.Globalization
Imports System.Reflection
Imports PlanerExample
Imports TELVOVAN
Imports TELVOVAN.gg
Imports TELVOVAN.PL

''' <summary>
''' Each test shows the example host's form, so the Calender is joined as a host joins it, and
''' drives it by its buttons and by the mouse events its panels receive.
''' </summary>
Public Class CalenderTests
    Implements IDisposable

    ''' <summary>
    ''' The host's form, built anew for each test: xUnit creates a new instance of the class per
    ''' test, so every test starts from a freshly laid-out calendar, and Dispose closes the form
    ''' afterwards.
    ''' </summary>
    Private ReadOnly Form As PlanerForm
    ''' <summary>
    ''' Monday of the current week. DayOfWeek counts Sunday as 0, so (DayOfWeek + 6) Mod 7 gives the
    ''' days since Monday. For example, Wednesday 3 gives 2 days back and Sunday 0 gives 6 days
    ''' back.
    ''' </summary>
    Private ReadOnly Monday As Date = Today.AddDays(-((Today.DayOfWeek + 6) Mod 7))

    Public Sub New()
        ' The planner reads dates from German text, as its host runs it.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        ' The culture is set before the form is built, so that dates are parsed and shown in
        ' German from the first layout on. The day names and formats the tests compare through
        ' Format depend on it as well.
        Form = New PlanerForm
        Form.Show()
        ' Long enough for the 200 ms resize refresh that follows the first layout.
        Pump(50)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' Lets the form's messages and timers run. Each round handles the waiting messages and then
    ''' sleeps 10 ms, so the default 15 rounds take at least 150 ms and Pump(50) at least 500 ms.
    ''' </summary>
    Private Shared Sub Pump(Optional Rounds As Integer = 15)
        For i As Integer = 1 To Rounds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>
    ''' The calendar's table view. Single fails the test when there is no such control or more than
    ''' one. It is read anew on each use, since switching views puts a different planner into it.
    ''' </summary>
    Private ReadOnly Property Table As planer_TableView
        Get
            Return Form.Calender.Controls.OfType(Of planer_TableView)().Single()
        End Get
    End Property

    Private Sub ClickButton(Name As String)
        ' Toolstrip items are looked up by their control name. PerformClick runs the button's
        ' click handler as a user's click would, and Pump lets the refresh that follows finish.
        Form.Calender.Controls.OfType(Of ToolStrip)().Single().Items(Name).PerformClick()
        Pump()
    End Sub

    Private Shared Function FrontPanel(BackPanel As Panel) As Panel
        ' The panel inside a view's back panel that carries the appointment labels, marks and
        ' cursor; the tests send their mouse events to it.
        Return BackPanel.Controls.OfType(Of Panel)().Single(Function(P) P.Name = "FrontPanel")
    End Function

    ''' <summary>Calls a control's protected On... method, as the window system would.</summary>
    Private Shared Sub Raise(Control As Control, Method As String, e As EventArgs)
        ' GetMethod with NonPublic finds the protected handler on the control's class or a base
        ' class. The event args are passed as its only argument, and Pump lets whatever the
        ' handler starts complete.
        Control.GetType().GetMethod(Method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Control, New Object() {e})
        Pump()
    End Sub

    Private Shared Function Mouse(Button As MouseButtons, X As Integer, Y As Integer, Optional Clicks As Integer = 1) As MouseEventArgs
        ' Button, click count and position as the window system reports them, with a wheel delta
        ' of 0. A count of 2 makes a double click.
        Return New MouseEventArgs(Button, Clicks, X, Y, 0)
    End Function

    Private Shared Function TipOf(Owner As Object) As ToolTip
        ' Reads the private _ToolTip field of the object's runtime type, so the tests can check
        ' the texts the object put there on mouse enter.
        Return Owner.GetType().GetField("_ToolTip", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Owner)
    End Function

    Private Function Task7(View As c7Days, Id As String) As cTask
        ' Single requires exactly one host appointment with that key.
        Dim A As Appointment = Form.Appointments.Single(Function(x) x.DB_Key = Id)
        ' The view is indexed by day and person key to reach that person's column, whose Tasks are
        ' keyed by appointment key. The task's Control is the label drawn for it.
        Return View(A.StartDate, A.Personal_Key).Tasks(Id)
    End Function
#End Region

    <Fact>
    Public Sub Views_AreSwitchedSteppedAndGoToAPickedDate()
        ' The calendar starts in the week view, Monday to Sunday of the current week.
        Assert.IsType(Of c7Days)(Table.Planer)
        Assert.Equal(Monday, Table.StartDate)
        Assert.Equal(Monday.AddDays(6), Table.EndDate)

        ' Next and Back step the week view by 7 days.
        ClickButton("Next_ToolStripButton")
        Assert.Equal(Monday.AddDays(7), Table.StartDate)
        ClickButton("Back_ToolStripButton")
        Assert.Equal(Monday, Table.StartDate)

        ' The 31 view keeps the start Monday and shows 35 days, Monday to Monday+34. Next moves it
        ' by only 28 days (start +28, end +62), so consecutive pages share one week.
        ClickButton("View31_ToolStripButton")
        Assert.Equal(Monday, Table.StartDate)
        Assert.Equal(Monday.AddDays(34), Table.EndDate)
        ClickButton("Next_ToolStripButton")
        Assert.Equal(Monday.AddDays(28), Table.StartDate)

        ' The day view shows the single day today plus 28: the selected day moved along with the
        ' 28-day step and kept today's weekday.
        ClickButton("View1_ToolStripButton")
        Assert.Equal(Today.AddDays(28), Table.StartDate)
        Assert.Equal(Table.StartDate, Table.EndDate)
        ClickButton("ToDay_ToolStripButton")
        Assert.Equal(Today, Table.StartDate)

        ' A day outside the shown range builds the view around it; the picker has the room the design gives it.
        ClickButton("View7_ToolStripButton")
        Assert.Equal(190, Form.Calender.Controls.OfType(Of DateTimePicker)().Single().Width)
        ' Monday+23 is the Wednesday of the fourth week (3 × 7 + 2), outside the shown week. The
        ' week view is rebuilt from that week's Monday, Monday+21, and the picked day becomes the
        ' selected day.
        Form.Calender.Controls.OfType(Of DateTimePicker)().Single().Value = Monday.AddDays(23)
        Pump()
        Assert.Equal(Monday.AddDays(23), Form.Calender.SelectedDay)
        Assert.Equal(Monday.AddDays(21), Table.StartDate)

        ' The host's team button switches to the team view, with one row per person (here 3) over
        ' the 7 days of the week.
        Form.TeamButton.PerformClick()
        Pump()
        Dim Team As cTeamView = Assert.IsType(Of cTeamView)(Table.Planer)
        Assert.Equal(3, Team.Persons.Count)
        Assert.Equal(7, Team.Days.Count)
    End Sub

    <Fact>
    Public Sub Appointments_AreDrawnInTheirPersonColumnAndHours_InEachView()
        ' The assignment needs the planner to be the week view type; it fails while another view
        ' is active.
        Dim Week As c7Days = Table.Planer
        Dim Front As Panel = FrontPanel(Week.BackPanel)
        For Each A In Form.Appointments
            Dim Label As Label = Task7(Week, A.DB_Key).Control
            Assert.Same(Front, Label.Parent)
            ' Each label must lie in its own person's column. Its left edge falls between the
            ' column's left and a third of the day width further on, and its top sits at the y of
            ' its start time.
            Dim ColumnLeft As Integer = Week.PersonX(A.StartDate, A.Personal_Key)
            Assert.InRange(Label.Left, ColumnLeft, ColumnLeft + Week.Day(A.StartDate).Width / 3)
            Assert.Equal(Week.HourY(A.StartDate), Label.Top)
        Next
        ' The two overlapping appointments of Anna share her column side by side.
        Dim A1 As Label = Task7(Week, "A1").Control, A2 As Label = Task7(Week, "A2").Control
        Assert.True(A2.Left >= A1.Right)

        Dim Tip As ToolTip
        ' Mouse enter fills the task's tooltip. The title carries the name, the day as "ddd dd.MM"
        ' in German, and both times.
        Raise(A1, "OnMouseEnter", EventArgs.Empty)
        Tip = TipOf(Task7(Week, "A1"))
        Assert.StartsWith("Kundentermin Meier  am: " & Format(Monday, "ddd dd.MM") & " von: 09:00 bis: 11:00", Tip.ToolTipTitle)
        Assert.Contains("Angebot besprechen", Tip.GetToolTip(A1))
        ' A5 is private, so its title shows only PRIVAT and none of its own texts.
        Dim Private1 As Label = Task7(Week, "A5").Control
        Raise(Private1, "OnMouseEnter", EventArgs.Empty)
        Tip = TipOf(Task7(Week, "A5"))
        Assert.Equal("PRIVAT ", Tip.ToolTipTitle)

        ClickButton("View31_ToolStripButton")
        Dim Month As c7Days = Table.Planer
        ' Counts the appointments whose label has a parent; the month view must place every one of
        ' them.
        Assert.Equal(Form.Appointments.Count, Form.Appointments.Where(Function(A) Task7(Month, A.DB_Key).Control.Parent IsNot Nothing).Count)

        ClickButton("View1_ToolStripButton")
        ' In the day view, selecting a day moves the view to it. A3 starts at 8:00 that Tuesday,
        ' so its label's top is the y of 8 o'clock.
        Form.Calender.SelectDay(Monday.AddDays(1))
        Pump()
        Dim DayView As c7Days = Table.Planer
        Assert.Equal(Monday.AddDays(1), Table.StartDate)
        Assert.Equal(DayView.HourY(Monday.AddDays(1).AddHours(8)), Task7(DayView, "A3").Control.Top)

        ClickButton("View7_ToolStripButton")
        ' Wide hours, so that minutes show as clearly different widths.
        Form.Width = 1900
        Form.TeamButton.PerformClick()
        ' The longer pump lets the resize and the view switch finish before any geometry is read.
        Pump(50)
        Dim Team As cTeamView = Table.Planer
        ' Eva's meeting runs from 14:00 to the middle of the 15 o'clock cell of her row.
        Dim A4 As Appointment = Form.Appointments.Single(Function(x) x.DB_Key = "A4")
        ' In the team view, tasks are reached through the person's column for the day; the third
        ' argument is an empty string.
        Dim Label4 As Label = Team.PersonsColumn(A4.StartDate, "P3", "").Tasks("A4").Control
        Dim Day4 As cDay = Team.Day(A4.StartDate)
        ' Row 2 is the third person's row, P3.
        Assert.InRange(Label4.Top, Team.Rows(2).Top, Team.Rows(2).Top + Team.Rows(2).Heigth)
        ' The team view lays the hours across the row. An x is the day's Left plus the hour cell's
        ' Left scaled by the day's WidthFactor, and the 14:00 start must fall within 1 pixel of
        ' it.
        Assert.InRange(Label4.Left, Day4.Left + Team.Hour(14).Left * Day4.WidthFactor - 1, Day4.Left + Team.Hour(14).Left * Day4.WidthFactor + 1)
        ' The 15:30 end must fall within 2 pixels of the middle of the 15 o'clock cell on the same
        ' scale. For example, a cell at 300 with width 40 and a factor of 0.5 gives Left + (300 +
        ' 20) × 0.5 = Left + 160.
        Assert.InRange(Label4.Right, Day4.Left + (Team.Hour(15).Left + Team.Hour(15).Width / 2) * Day4.WidthFactor - 2, Day4.Left + (Team.Hour(15).Left + Team.Hour(15).Width / 2) * Day4.WidthFactor + 2)
    End Sub

    <Fact>
    Public Sub Click_Selects_Drag_MarksANewAppointment_DoubleClick_OpensOne()
        Dim Week As c7Days = Table.Planer
        Dim Wednesday As Date = Monday.AddDays(2)
        ' Five pixels into the second person's column on Wednesday.
        Dim X As Integer = Week.PersonX(Wednesday, "P2") + 5

        Dim Selected As Object() = Nothing
        ' SelectionChanged passes day, hour, minute, person and a background flag; the handler
        ' keeps day, hour and person.
        AddHandler Form.Calender.SelectionChanged, Sub(Day, Hour, Minute, Person, OnBackground) Selected = {Day, Hour, Person}
        ' One pixel below the 10 o'clock line, so the click falls into the 10 o'clock hour of that
        ' column.
        Raise(FrontPanel(Week.BackPanel), "OnMouseClick", Mouse(MouseButtons.Left, X, Week.HourY(Wednesday.AddHours(10)) + 1))
        Assert.Equal(Wednesday, Selected(0))
        Assert.Equal(10, Selected(1))
        Assert.Equal("P2", CType(Selected(2), Person).DB_Key)
        Assert.Equal(Wednesday, Form.Calender.SelectedDay)
        ' The status line shows the selection, with the minute left open and the person's name at
        ' the end.
        Assert.StartsWith("Auswahl: " & Format(Wednesday, "ddd dd.MM.yyyy") & " 10:", Form.Status.Text)
        Assert.EndsWith(" Carl Dietz", Form.Status.Text)

        Dim Opened As New List(Of AppointmentSelectArgs)
        AddHandler Form.Calender.AppointmentSelected, Sub(sender, e) Opened.Add(e)
        Dim Front As Panel = FrontPanel(Week.BackPanel)
        ' Two moves with the left button held, from 14:00 to 16:00, draw a mark for a new
        ' appointment whose text gives both times. The mark is then found by that text.
        Raise(Front, "OnMouseMove", Mouse(MouseButtons.Left, X, Week.HourY(Wednesday.AddHours(14)) + 1))
        Raise(Front, "OnMouseMove", Mouse(MouseButtons.Left, X, Week.HourY(Wednesday.AddHours(16)) + 1))
        Dim Mark As Label = Front.Controls.OfType(Of Label)().Single(Function(L) L.Text.StartsWith("Termin von:"))
        Assert.Equal("Termin von: 14:00" & vbNewLine & "bis: 16:00", Mark.Text)
        ' Clicking the mark asks the host to open a new appointment over the marked times and
        ' person.
        Raise(Mark, "OnClick", EventArgs.Empty)
        Dim NewOne As AppointmentSelectArgs = Opened.Single()
        Assert.Equal(AppointmentSelectArgs.SelectTypes.OpenAsNew, NewOne.SelectType)
        Assert.Equal(Wednesday.AddHours(14), NewOne.StartDate)
        Assert.Equal(Wednesday.AddHours(16), NewOne.EndDate)
        Assert.Equal("P2", NewOne.Appointment.Personal_Key)
        ' The host kept it, and the refreshed view draws it.
        Week = Table.Planer
        Assert.NotNull(Week(Wednesday, "P2").Tasks(NewOne.Appointment.DB_Key).Control.Parent)

        ' A double click (click count 2) on an existing label asks the host to open that
        ' appointment.
        Raise(Task7(Week, "A1").Control, "OnMouseDoubleClick", Mouse(MouseButtons.Left, 5, 5, 2))
        Assert.Equal(AppointmentSelectArgs.SelectTypes.Open, Opened.Last.SelectType)
        Assert.Equal("A1", Opened.Last.Appointment.DB_Key)
        Assert.StartsWith("Termin geöffnet: Kundentermin Meier", Form.Status.Text)

        ' In the team view the time runs across Eva's row.
        Form.TeamButton.PerformClick()
        Pump()
        Dim Team As cTeamView = Table.Planer
        Dim Thursday As cDay = Team.Day(Monday.AddDays(3))
        ' Five pixels into row 2, the third person's row.
        Dim Y As Integer = Team.Rows(2).Top + 5
        Front = FrontPanel(Team.BackPanel)
        ' Both x values follow the team view's scale: Thursday's Left plus the hour cell's Left
        ' times WidthFactor, one pixel inside 9:00 and 11:00.
        Raise(Front, "OnMouseMove", Mouse(MouseButtons.Left, Thursday.Left + Team.Hour(9).Left * Thursday.WidthFactor + 1, Y))
        Raise(Front, "OnMouseMove", Mouse(MouseButtons.Left, Thursday.Left + Team.Hour(11).Left * Thursday.WidthFactor + 1, Y))
        Raise(Front.Controls.OfType(Of Label)().Single(Function(L) L.Text.StartsWith("Termin von:")), "OnClick", EventArgs.Empty)
        Assert.Equal(AppointmentSelectArgs.SelectTypes.OpenAsNew, Opened.Last.SelectType)
        Assert.Equal("P3", Opened.Last.SelectedPerson.DB_Key)
        Assert.Equal(Thursday.DayDate.AddHours(9), Opened.Last.StartDate)
        Assert.Equal(Thursday.DayDate.AddHours(11), Opened.Last.EndDate)
    End Sub

    <Fact>
    Public Sub Drag_InTheTeamView_MarksTheTimesOfTheNewAppointment()
        Form.TeamButton.PerformClick()
        Pump()
        Dim Team As cTeamView = Table.Planer
        Dim Thursday As cDay = Team.Day(Monday.AddDays(3))
        Dim Y As Integer = Team.Rows(2).Top + 5
        Dim Front As Panel = FrontPanel(Team.BackPanel)
        Raise(Front, "OnMouseMove", Mouse(MouseButtons.Left, Thursday.Left + Team.Hour(9).Left * Thursday.WidthFactor + 1, Y))
        Raise(Front, "OnMouseMove", Mouse(MouseButtons.Left, Thursday.Left + Team.Hour(11).Left * Thursday.WidthFactor + 1, Y))
        ' The drag from 9:00 to 11:00 along the row leaves a mark with both times, as in the week
        ' view.
        Dim Mark As Label = Front.Controls.OfType(Of Label)().Single(Function(L) L.Text.StartsWith("Termin von:"))
        Assert.Equal("Termin von: 09:00" & vbNewLine & "bis: 11:00", Mark.Text)
    End Sub

    <Fact>
    Public Sub TeamView_ReportsThePersonOfTheSelectedRow()
        Form.TeamButton.PerformClick()
        Pump()
        Dim Team As cTeamView = Table.Planer
        Dim Selected As Person = Nothing
        AddHandler Form.Calender.SelectionChanged, Sub(Day, Hour, Minute, P, OnBackground) Selected = P
        Dim Front As Panel = FrontPanel(Team.BackPanel)
        ' A click five pixels into Tuesday of row 0 places the cursor label there; clicking the
        ' cursor then reports its row's person.
        Raise(Front, "OnMouseClick", Mouse(MouseButtons.Left, Team.Day(Monday.AddDays(1)).Left + 5, Team.Rows(0).Top + 5))
        Dim Cursor As Label = Front.Controls.OfType(Of Label)().Single(Function(L) L.Name = "Cursor")
        Raise(Cursor, "OnClick", EventArgs.Empty)
        Assert.Equal("P1", Selected.DB_Key)
        ' Each Down key moves the cursor one row, so two of them go from row 0 to row 2, the third
        ' person.
        Raise(Cursor, "OnPreviewKeyDown", New PreviewKeyDownEventArgs(Keys.Down))
        Raise(Cursor, "OnPreviewKeyDown", New PreviewKeyDownEventArgs(Keys.Down))
        Assert.Equal("P3", Selected.DB_Key)
        ' A tile click keeps the cursor's row, the last one.
        Dim A4 As Appointment = Form.Appointments.Single(Function(x) x.DB_Key = "A4")
        ' Cleared, so the next assertion shows that the tile click reported a person anew.
        Selected = Nothing
        Raise(Team.PersonsColumn(A4.StartDate, "P3", "").Tasks("A4").Control, "OnClick", EventArgs.Empty)
        Assert.Equal("P3", Selected.DB_Key)
    End Sub

    <Fact>
    Public Sub TeamView_WithAnOrder_FindsItsRowsBelowTheSeparatorAsDrawn()
        ' The view is built on bare panels without the host form, so its height follows only the
        ' rows added here.
        Using Main As New Panel With {.Size = New Size(900, 600)}, Header As New Panel, RowHeader As New Panel
            Dim Team As New cTeamView(Main, Header, RowHeader, False)
            Team.Persons.Add(New cPerson("P1", "Anna Berger", Nothing, Color.Khaki), "P1")
            Dim Order As New cAuftrag("O1", "Auftrag 1", Nothing, Color.Plum)
            Order.Persons.Add(New cPerson("P2", "Carl Dietz", Nothing, Color.Khaki), "P2")
            Team.Aufträge.Add(Order, "O1")
            ' SetDays sets seven days from Monday, and Refresh lays out the rows.
            Team.SetDays(Monday, 7)
            Team.Refresh()
            ' Anna's row, the 10-pixel separator, the order's header and Carl's row.
            Dim Bottom As Integer = Team.oneHeigth + 10 + 25 + 25
            Assert.Equal(Bottom, Team.Height)
            ' Two pixels above the bottom lies in the last row, which belongs to the order.
            Assert.Same(Order, Team.RowFrom(Bottom - 2).Auftrag)
            ' Five pixels below the first row lies in the separator, which has no row, so Nothing
            ' comes back.
            Assert.Null(Team.RowFrom(Team.oneHeigth + 5))
            Team.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub Holidays_AreShown_AndTheHostMenuActsOnTheAppointment()
        Dim Week As c7Days = Table.Planer
        Dim Friday As Date = Monday.AddDays(4)
        ' The special-day group marks the week's Friday as a Feiertag.
        Assert.Equal("Feiertag", [Global].mySpecialDayGroup(Friday).Name)
        Dim Mark As SpecialDays.SpecialDayControl = FrontPanel(Week.BackPanel).Controls.OfType(Of SpecialDays.SpecialDayControl)().Single()
        ' The mark sits 2 pixels right of Friday's left edge, rounded to whole pixels.
        Assert.Equal(CInt(Week.Day(Friday).Left + 2), Mark.Left)
        Raise(Mark, "OnMouseEnter", EventArgs.Empty)
        Dim Tip As ToolTip = TipOf(Mark)
        ' The title gives the date as "dd.MMMM", and the text lists the region code and its name
        ' separated by a tab.
        Assert.StartsWith("Am " & Format(Friday, "dd.MMMM") & " ist Feiertag", Tip.ToolTipTitle)
        Assert.Contains("BY" & vbTab & "Bayern", Tip.GetToolTip(Mark))

        Dim Label As Label = Task7(Week, "A3").Control
        ' Task labels carry the host's context menu.
        Assert.Same(Form.TaskMenu, Label.ContextMenuStrip)
        ' A right mouse down on a label stores its appointment in the menu's Tag, which tells the
        ' host's menu items which appointment to act on.
        Raise(Label, "OnMouseDown", Mouse(MouseButtons.Right, 3, 3))
        Assert.Equal("A3", CType(Form.TaskMenu.Tag, Appointment).DB_Key)
        Form.FinishedMenuItem.PerformClick()
        Pump()
        ' Looked up anew through the planner that is in place after the menu item ran.
        Dim Task As cTask = Task7(Table.Planer, "A3")
        Assert.True(Task.DBObject.Finished)
        ' A finished task's text includes ERLEDIGT!.
        Assert.Contains("ERLEDIGT!", Task.GetTaskText())
    End Sub

    <Fact>
    Public Sub TheTwoMinuteRefresh_AsksTheHostAgain_AndListsNewTasks()
        Dim Asked As Integer = 0
        ' Counts requests for appointments. The handler's last parameter is ByRef to match the
        ' event's signature.
        AddHandler Form.Calender.NeedAppontments, Sub(S As Date, E As Date, P As List(Of Person), ByRef L As List(Of Appointment)) Asked += 1
        ' This appointment goes only into the host's list; the calendar draws it only after it
        ' asks the host again.
        Dim Late As New Appointment With {.Personal_Key = "P3", .Name = "Nachzügler", .ShowInPlaner = True, .StartDate = Monday.AddHours(15), .EndDate = Monday.AddHours(16)}
        Late.DB_Key = "L1"
        Form.Appointments.Add(Late)

        ' The session's refresh timer, read through its non-public property. Its interval of
        ' 120000 ms is two minutes.
        Dim Timer As Timer = GetType(Session).GetProperty("RefreshTimer", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue([Global].mySession)
        Assert.Equal(120000, Timer.Interval)
        ' Calls the tick handler directly, with the timer as sender, instead of waiting two
        ' minutes.
        GetType(Session).GetMethod("RefreshTimer_Tick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke([Global].mySession, New Object() {Timer, EventArgs.Empty})
        Pump()

        ' One tick asks the host exactly once.
        Assert.Equal(1, Asked)
        Dim Week As c7Days = Table.Planer
        ' Every label on the front panel except the cursor. There must be one per appointment, the
        ' new one included, and none left over from before the refresh.
        Dim Tasks = FrontPanel(Week.BackPanel).Controls.OfType(Of Label)().Where(Function(L) L.Name <> "Cursor").ToList
        Assert.Equal(Form.Appointments.Count, Tasks.Count)
        Assert.Same(FrontPanel(Week.BackPanel), Task7(Week, "L1").Control.Parent)
    End Sub
End Class
