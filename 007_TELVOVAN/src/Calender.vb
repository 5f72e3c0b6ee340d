' A calendar control that wraps Planer_TableView1 with a toolbar of view buttons, navigation
' buttons and an embedded date picker. Each rebuild runs through CreatePlaner: it reads which view
' button is checked to get a start day and a length, asks the host for special days, and then
' builds the grid according to the view-type tag. Appointment requests, selections and appointment
' clicks from the table view are raised again to the host. The flags running, CalenderSelecting
' and DateTimePicker1_ValueChanging stop the picker, the SelectedDay setter, SelectDay and
' CreatePlaner from re-entering each other.
Imports SyteTra
Imports System.Windows.Forms
Imports System.Windows.Forms.Form
Imports TELVOVAN.PL
Imports TELVOVAN.SpecialDays
Imports TELVOVAN.Task
Imports TELVOVAN.Linq.ERP_Planer.PL_Planer
Imports System.Math
Public Class Calender

    ''' <summary>
    ''' Each value selects which of the three view buttons CreateWeekPlaner checks. CreatePlaner
    ''' then reads the Checked state of those buttons, not this enum.
    ''' </summary>
    Public Enum PlanerView
        viewPlaner31 = 0
        viewPlaner7 = 1
        viewPlaner1 = 2
    End Enum

    Public Event AfterRefresh()
    Public Event SelectionChanged(Day As Date, Hour As Integer, Minute As Integer, Person As Person, OnBackground As Boolean)

    ''' <summary>
    ''' Handlers fill the ByRef list. The event is only passed on from the table view's own
    ''' NeedAppontments request.
    ''' </summary>
    Public Event NeedAppontments(StartDate As Date, EndDate As Date, PersonList As List(Of Person), ByRef AppontmentList As List(Of Appointment))

    Public Event SelectedDayChanged(Value As Date)
    ''' <summary>
    ''' LoadSpecialDay passes in a new empty dictionary for handlers to fill. If nothing handles the
    ''' event, the planner gets an empty special-day list.
    ''' </summary>
    Public Event NeedSpecialDays(StartDate As Date, EndDate As Date, ByRef SpecialDay_List As Dictionary(Of Date, SpecialDay))

    Public Event AppointmentSelected(sender As Object, e As AppointmentSelectArgs)

    Dim StartEndDiff As Integer

    Dim _SelectedDay As Date
    ''' <summary>
    ''' The setter clamps to MinDate..MaxDate. For example, a value one day before MinDate becomes
    ''' MinDate. The setter raises SelectedDayChanged only when the clamped value differs from the
    ''' picker. It sets the picker under the ValueChanging flag so that DateTimePicker1_ValueChanged
    ''' does not call SelectDay back.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property SelectedDay As Date
        Get
            Return _SelectedDay
        End Get
        Set(value As Date)
            If value < MinDate Then value = MinDate
            If value > MaxDate Then value = MaxDate
            If value <> DateTimePicker1.Value Then
                _SelectedDay = value
                DateTimePicker1_ValueChanging = True
                DateTimePicker1.Value = value
                DateTimePicker1_ValueChanging = False
                RaiseEvent SelectedDayChanged(_SelectedDay)

            Else
                _SelectedDay = value
            End If
        End Set
    End Property

    Dim _MinDate As Date = "01.01.1900"
    ''' <summary>
    ''' The setter also moves the picker's bound, so the picker and the SelectedDay clamp share one
    ''' range.
    ''' </summary>
    Public Property MinDate As Date
        Get
            Return _MinDate
        End Get
        Set(value As Date)
            _MinDate = value
            DateTimePicker1.MinDate = value
        End Set
    End Property
    Dim _MaxDate As Date = "01.01.2400"
    Public Property MaxDate As Date
        Get
            Return _MaxDate
        End Get
        Set(value As Date)
            _MaxDate = value
            DateTimePicker1.MaxDate = value
        End Set
    End Property

    ''' <summary>
    ''' The step depends on the checked view: 1 day, 7 days, or 28 days for the 31 view. Because
    ''' that view shows 35 days, stepping by 28 keeps one week from the previous range on screen.
    ''' SelectedDay is clamped before the rebuild.
    ''' </summary>
    Private Sub Back_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Back_ToolStripButton.Click
        If View1_ToolStripButton.Checked Then
            SelectedDay = SelectedDay.AddDays(-1)
        ElseIf View7_ToolStripButton.Checked Then
            SelectedDay = SelectedDay.AddDays(-7)
        ElseIf View31_ToolStripButton.Checked Then
            SelectedDay = SelectedDay.AddDays(-(7 * 4))
        End If
        CreatePlaner(SelectedDay)
    End Sub

    Private Sub Next_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Next_ToolStripButton.Click
        If View1_ToolStripButton.Checked Then
            SelectedDay = SelectedDay.AddDays(1)
        ElseIf View7_ToolStripButton.Checked Then
            SelectedDay = SelectedDay.AddDays(7)
        ElseIf View31_ToolStripButton.Checked Then
            SelectedDay = SelectedDay.AddDays((7 * 4))
        End If

        CreatePlaner(SelectedDay)

    End Sub

    ''' <summary>
    ''' Jumps to the current date and rebuilds around it.
    ''' </summary>
    Private Sub ToDay_ToolStripButton_Click(sender As Object, e As EventArgs) Handles ToDay_ToolStripButton.Click
        SelectedDay = Today
        CreatePlaner(SelectedDay)
    End Sub

    ''' <summary>
    ''' The three view buttons behave as a radio group. Each handler unchecks the other two, because
    ''' CreatePlaner chooses its range from the first checked button.
    ''' </summary>
    Private Sub View31_ToolStripButton_Click(sender As Object, e As EventArgs) Handles View31_ToolStripButton.Click
        View31_ToolStripButton.Checked = True
        View7_ToolStripButton.Checked = False
        View1_ToolStripButton.Checked = False
        CreatePlaner(SelectedDay)
    End Sub

    Private Sub View1_ToolStripButton_Click(sender As Object, e As EventArgs) Handles View1_ToolStripButton.Click
        View31_ToolStripButton.Checked = False
        View7_ToolStripButton.Checked = False
        View1_ToolStripButton.Checked = True

        CreatePlaner(SelectedDay)
    End Sub

    Private Sub View7_ToolStripButton_Click(sender As Object, e As EventArgs) Handles View7_ToolStripButton.Click
        View31_ToolStripButton.Checked = False
        View7_ToolStripButton.Checked = True
        View1_ToolStripButton.Checked = False
        CreatePlaner(SelectedDay)
    End Sub


    ''' <summary>
    ''' Guards CreatePlaner against re-entry, for example from handlers of NeedSpecialDays or from
    ''' table-view events raised during a build.
    ''' </summary>
    Dim running As Boolean
    ''' <summary>
    ''' Computes the start day and length from the checked view, fills the special days, builds the
    ''' grid inside BeginUpdate/EndUpdate, and then scrolls to DateOfDay. Any exception is logged
    ''' and not rethrown.
    ''' </summary>
    Public Sub CreatePlaner(DateOfDay As Date)
        If running Then Exit Sub
        Try
            With Planer_TableView1

                Dim DurationDays As Integer
                Dim StartDay As Date
                If View31_ToolStripButton.Checked Then
                    ' Five weeks from the Monday of DateOfDay's week. DayOfWeek counts Sunday as
                    ' 0, so it is mapped to 7. For a Wednesday (3) the start is AddDays(-2); for a
                    ' Sunday (7) it is AddDays(-6), the preceding Monday.
                    DurationDays = 7 * 5
                    Dim testDvalue As Date = DateOfDay
                    Dim DoW As Integer = testDvalue.DayOfWeek
                    If DoW = 0 Then DoW = 7
                    StartDay = DateValue(testDvalue.AddDays(-DoW + 1))
                ElseIf View7_ToolStripButton.Checked Then
                    DurationDays = 7
                    Dim DOW As Integer = DateOfDay.DayOfWeek
                    If DOW = 0 Then DOW = 7
                    StartDay = DateValue(DateOfDay.AddDays(-DOW + 1))
                    ' Only the week view clamps its Monday to MinDate; the five-week view does
                    ' not.
                    If StartDay < MinDate Then StartDay = MinDate
                ElseIf View1_ToolStripButton.Checked Then
                    DurationDays = 1
                    ' DateValue drops the time part, so the day view starts at midnight.
                    StartDay = DateValue(DateOfDay)
                Else
                    ' With no view button checked, the method leaves before setting running, the
                    ' cursor or the update block.
                    Exit Sub
                End If
                ' EndUpdate sits in the inner Finally, so the table view leaves update mode even
                ' when a build throws.
                .BeginUpdate()
                Try
                running = True
                Me.Cursor = Cursors.WaitCursor


                ' Special days are loaded before the build so the builders can see them. The range
                ' ends at StartDay plus DurationDays.
                LoadSpecialDay(StartDay, StartDay.AddDays(DurationDays))

                ' The tag is copied from a menu item by ViewTypes_ToolStripMenuItem_Set. Any tag
                ' other than "1", "2" or "3" builds nothing, and a missing tag throws, which the
                ' outer Catch logs.
                Select Case ViewType_ToolStripButton.Tag.ToString
                    Case "1"
                        .CreateWeekPlaner(DurationDays, StartDay)
                    Case "2"
                        .CreateTeamPlaner(DurationDays, StartDay)
                    Case "3"
                        .CreateAuftragPlaner(DurationDays, StartDay)

                End Select


                Finally
                .EndUpdate()
                End Try

                ' Scrolling happens after EndUpdate, once the new grid exists.
                .GotoDay(DateOfDay)
            End With
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        ' These lines run after the outer Catch, so a failed build still clears the guard and
        ' restores the cursor.
        running = False
        Cursor = Cursors.Default
        Tick("CreatePlaner READY")
    End Sub

    ''' <summary>
    ''' The new dictionary replaces mySpecialDayGroup's list on every call. Any exception from a
    ''' handler is logged, and the list is left as it was.
    ''' </summary>
    Private Sub LoadSpecialDay(StartDate As Date, EndDate As Date)
        Try
            Dim SpecialDayList As New Dictionary(Of Date, SpecialDay)

            RaiseEvent NeedSpecialDays(StartDate, EndDate, SpecialDayList)
            mySpecialDayGroup._SpecialDaysList = SpecialDayList
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Erzeugt eine Wochen ansich
    ''' </summary>
    ''' <param name="View">Definiert die Art der ansicht</param>
    ''' <param name="SelectedDay">Startdatum</param>
    ''' <param name="DayDifference">Anzahl Tage in der Ansicht</param>
    Public Sub CreateWeekPlaner(View As PlanerView, SelectedDay As Date, Optional DayDifference As Integer = 14, Optional AutoTask As Boolean = True)
        Tick("CreateWeekPlaner START ")
        ViewTypes_ToolStripMenuItem_Set(TagesansichtToolStripMenuItem)
        View1_ToolStripButton.Checked = False
        View7_ToolStripButton.Checked = False
        View31_ToolStripButton.Checked = False
        Select Case View
            Case PlanerView.viewPlaner31
                View31_ToolStripButton.Checked = True
            Case PlanerView.viewPlaner7
                View7_ToolStripButton.Checked = True
            Case PlanerView.viewPlaner1
                View1_ToolStripButton.Checked = True
        End Select
        Me.SelectedDay = SelectedDay
        CreatePlaner(_SelectedDay)

        StartEndDiff = DayDifference
        Planer_TableView1.GotoDay(_SelectedDay)
        Tick("CreateWeekPlaner READY")


    End Sub

#Region "Planer"
    Public Enum PlanerTypes
        Calender = 1
        Planer = 2
        PlanerAufträge = 3
    End Enum

    ''' <summary>
    ''' Assigns Aufträge even when it is Nothing, which replaces any earlier collection. It then
    ''' sets the view-type tag that CreatePlaner switches on, and rebuilds.
    ''' </summary>
    Public Sub SetPlanerType(PlanerType As PlanerTypes, Optional Aufträge As Collection = Nothing)
        Planer_TableView1.Aufträge = Aufträge
        Select Case PlanerType
            Case PlanerTypes.Calender
                ViewTypes_ToolStripMenuItem_Set(TagesansichtToolStripMenuItem)
            Case PlanerTypes.Planer
                ViewTypes_ToolStripMenuItem_Set(PlaneransichtToolStripMenuItem)
            Case PlanerTypes.PlanerAufträge
                ViewTypes_ToolStripMenuItem_Set(AuftragsansichtToolStripMenuItem)
        End Select
        CreatePlaner(SelectedDay)
    End Sub
#End Region

    ''' <summary>
    ''' Copies the menu item's look and its Tag onto the toolbar button; that Tag is what
    ''' CreatePlaner later reads. The Auftrag list button is shown only for tag "3".
    ''' </summary>
    Public Sub ViewTypes_ToolStripMenuItem_Set(MenuItem As ToolStripMenuItem)
        If MenuItem Is Nothing Then Exit Sub
        ViewType_ToolStripButton.Image = MenuItem.Image
        ViewType_ToolStripButton.Tag = MenuItem.Tag
        ViewType_ToolStripButton.Text = MenuItem.Text
        ViewType_ToolStripButton.ToolTipText = MenuItem.ToolTipText
        ShowAuftragList_ToolStripButton.Visible = ViewType_ToolStripButton.Tag.ToString = "3"
        Select Case ViewType_ToolStripButton.Tag.ToString
            Case "3"
        End Select
    End Sub

    Public Sub AddPerson(Person As TELVOVAN.PL.Person)
        Planer_TableView1.AddPerson(Person)
    End Sub
    Public Sub AddPerson(Persons As List(Of TELVOVAN.PL.Person))
        Planer_TableView1.AddPerson(Persons)
    End Sub

    Public Sub BeginUpdate()
        Planer_TableView1.BeginUpdate()
    End Sub
    Public Sub EndUpdate()
        Planer_TableView1.EndUpdate()
    End Sub

    Public Sub RefeshAll()
        Planer_TableView1.RefreshAll()
    End Sub

    Dim CalenderSelecting As Boolean
    ''' <summary>
    ''' Writes the field directly instead of going through the SelectedDay setter. This skips
    ''' clamping, the picker update and SelectedDayChanged. A date inside the range already built
    ''' only scrolls; any other date rebuilds.
    ''' </summary>
    Public Sub SelectDay(DateOfDay As Date)
        If CalenderSelecting Then Exit Sub
        CalenderSelecting = True
        _SelectedDay = DateOfDay
        With Planer_TableView1
            If DateOfDay >= .StartDate And DateOfDay <= .EndDate Then
                .GotoDay(DateOfDay)
            Else
                CreatePlaner(DateOfDay)
            End If
        End With
        CalenderSelecting = False
    End Sub

    Private Sub Planer_TableView1_AppointmentSelected(sender As Object, e As AppointmentSelectArgs) Handles Planer_TableView1.AppointmentSelected
        Try


            RaiseEvent AppointmentSelected(sender, e)

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub Planer_TableView1_NeedAppontments(StartDate As Date, EndDate As Date, PersonList As List(Of Person), ByRef AppontmentList As List(Of Appointment)) Handles Planer_TableView1.NeedAppontments
        Try
            RaiseEvent NeedAppontments(StartDate, EndDate, PersonList, AppontmentList)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Assigning SelectedDay syncs the picker and may raise SelectedDayChanged before
    ''' SelectionChanged is raised.
    ''' </summary>
    Private Sub Planer_TableView1_SelectionChanged(Day As Date, Hour As Integer, Minute As Integer, Person As Person, OnBackground As Boolean) Handles Planer_TableView1.SelectionChanged
        Try
            SelectedDay = Day

            RaiseEvent SelectionChanged(Day, Hour, Minute, Person, OnBackground)


        Catch ex As Exception
            Logging.TraceError(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Passes through to the table view and returns Nothing when there is no table view.
    ''' </summary>
    Public Property TaskContextMenuStrip As ContextMenuStrip
        Get
            If Planer_TableView1 IsNot Nothing Then
                Return Planer_TableView1.TaskContextMenuStrip
            Else
                Return Nothing
            End If
        End Get
        Set(value As ContextMenuStrip)
            If Planer_TableView1 IsNot Nothing Then Planer_TableView1.TaskContextMenuStrip = value
        End Set
    End Property



    Private Sub Planer_TableView1_Load(sender As Object, e As EventArgs) Handles Planer_TableView1.Load


    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub ToolStripSeparator3_Click(sender As Object, e As EventArgs) Handles ToolStripSeparator3.Click

    End Sub

    ''' <summary>
    ''' Runs on every toolbar resize because the placeholder's bounds change with the toolbar
    ''' layout.
    ''' </summary>
    Private Sub ToolStrip1_Resize(sender As Object, e As EventArgs) Handles ToolStrip1.Resize
        ' The picker is placed over the fixed 200x25 placeholder (a label, as Mono lays a separator
        ' out 6 px wide whatever its size), shrunk by 5 px on each side and 3 px top and bottom.
        Dim Rec = ToolStripSeparator3.Bounds
        Rec.Inflate(-5, -3)
        DateTimePicker1.Bounds = Rec

    End Sub

    ''' <summary>
    ''' True only while the SelectedDay setter writes the picker, so that write is not handled as a
    ''' user pick.
    ''' </summary>
    Dim DateTimePicker1_ValueChanging As Boolean
    ''' <summary>
    ''' A user pick that differs from SelectedDay goes to SelectDay, which scrolls or rebuilds
    ''' without raising SelectedDayChanged.
    ''' </summary>
    Private Sub DateTimePicker1_ValueChanged(sender As Object, e As EventArgs) Handles DateTimePicker1.ValueChanged
        If DateTimePicker1_ValueChanging Then Exit Sub
        If SelectedDay = DateTimePicker1.Value Then Exit Sub
        SelectDay(DateTimePicker1.Value)
    End Sub
End Class
