' Draws a seven-day style planner: a grid of day columns split into one sub-column per person,
' with hours stacked vertically, plus a header strip, an hour-label strip and task labels laid
' over the grid. SetDays and SetHours build the Days and Hours collections. Refresh then calls
' CalcWidth and CalcHeight to give every cDay and cHour its pixel position. Next it paints the
' background, header and row into BufferedGraphics that the three panels' Paint handlers copy to
' screen, and finally RefreshTasks places one Label per task on the front panel. AddTaskRange must
' fill the per-day, per-person columns before RefreshTasks can show appointments, and DoUpdade
' suspends all drawing while data is being replaced.
Imports System.Drawing.Drawing2D
Imports TELVOVAN.PL
Imports SyteTra
Imports Microsoft.VisualBasic

Namespace gg
Partial Public Class c7Days
    Implements IDisposable, IPlanerView

#Region "Init-Terminate"
    'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
    '   Init . Done. Events
    'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
    Private MaxHeight As Integer = 0
    ''' <summary>
    ''' Pixel size of the currently allocated buffers. Refresh grows these to 1.5 times the needed
    ''' size so that small growth of the planner reuses the same buffers.
    ''' </summary>
    Private MaxWidth As Integer = 0
    ''' <summary>
    ''' Person is the database object behind the clicked column, taken from cPerson.DBObject in
    ''' SendSelectionChanged.
    ''' </summary>
    Public Event SelectionChanged(ByVal Day As Date, ByVal Hour As Integer, ByVal Minute As Integer, ByVal Person As TELVOVAN.PL.Person, ByVal OnBackground As Boolean) Implements IPlanerView.SelectionChanged
    Public Event AppointmentSelected(ByVal sender As Object, ByVal e As AppointmentSelectArgs) Implements IPlanerView.AppointmentSelected

    ''' <summary>
    ''' Header and row panels are created here and placed inside the caller's PanelHeader and
    ''' PanelRow, sized to them. The back panel goes inside MainPanel. The caller keeps ownership of
    ''' those three host panels.
    ''' </summary>
    Sub New(ByVal MainPanel As Panel, ByVal PanelHeader As Panel, ByVal PanelRow As Panel)
        ' UseSimpleGraphics decides, in every draw method, whether solid opaque brushes are used
        ' instead of alpha and gradient fills.
        If Registry.GetKey("CC", "UseXPStyle", 1, "") = 1 Then
            UseSimpleGraphics = True
        Else
            UseSimpleGraphics = True
        End If

        Me.MainPanel = MainPanel
        Me.HeaderPanel = New Panel
        Me.HeaderPanel.Name = "HeaderPanel"

        Me.HeaderPanel.Size = PanelHeader.Size
        PanelHeader.Controls.Add(Me.HeaderPanel)

        Me.RowPanel = New Panel
        Me.RowPanel.Name = "RowPanel"

        Me.RowPanel.Size = PanelRow.Size
        PanelRow.Controls.Add(Me.RowPanel)

        ' Hours must exist before any Refresh, because CalcHeight, HourY and all drawing look up
        ' hours by number.
        SetHours()

        Me.BackPanel = New Panel
        Me.BackPanel.Name = "BackPanel"
        Me.MainPanel.Controls.Add(Me.BackPanel)

        ' cFrontPanel is bound to BackPanel, so BackPanel has to be created first. Cursor and
        ' every task label go through this object.
        Me.FrontPanelClass = New cFrontPanel(Me, Me.BackPanel)
        ' Starts with an empty strip. RefreshTasks attaches whatever strip is assigned here to
        ' every task label.
        TaskContextMenuStrip = New ContextMenuStrip()
    End Sub

    'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
    '   Panels mit Eigenschaften für Events
    'Panels mit Eigenschaften 
    Public WithEvents MainPanel As Panel
    Public WithEvents BackPanel As Panel
    Public WithEvents HeaderPanel As Panel
    Public WithEvents RowPanel As Panel

    '   Panel mit Eigenschaften für Events
    'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
#End Region

    ''' <summary>
    ''' Visible area inside MainPanel, set by Refresh to the panel size minus 21 pixels. CalcWidth
    ''' and CalcHeight spread days and hours across it.
    ''' </summary>
    Public DisplayedWidth, DisplayedHeigth As Integer   'L/B of visible part of panels
    Public MinWidth As Integer = 60                     'minmal width per day 
    Public MinHeigth As Integer = 30                    'minimal height per hour
    ''' <summary>
    ''' Total pixel size of the drawn grid, returned by CalcWidth and CalcHeight. Buffers and panels
    ''' are sized from these values.
    ''' </summary>
    Public Height, Width As Integer                    'Height, Width of this planer
    ''' <summary>
    ''' Keyed by Date.ToLongDateString, so lookups through the Day property must use the same
    ''' culture formatting.
    ''' </summary>
    Public Days As Collection                           'All Days as DateTime
    ''' <summary>
    ''' 24 cHour items keyed "0" to "23". An integer index such as Hours(HourNb + 1) reads by
    ''' 1-based position, and a string key reads by hour number.
    ''' </summary>
    Public Hours As Collection                          'Displayed Hours and Hight

    ''' <summary>
    ''' Order matters: the position of a person in this collection is its sub-column number in every
    ''' day, for drawing, hit testing and PersonX.
    ''' </summary>
    Public _Persons As New Collection                   'Displayed Persons
    Public Property Persons() As Collection Implements IPlanerView.Persons
        Get
            Return _Persons
        End Get
        Set(ByVal value As Collection)
            _Persons = value
        End Set
    End Property
    'Returns (Creates) a index based osition in a list of persons..Default property

    Default Public ReadOnly Property PersonsColumn(ByVal DayDate As Date, ByVal PersonID As String) As cPersonColumn
        Get
            ' The key joins the short date with the person ID. The time part of DayDate is
            ' dropped, so every moment of one day maps to the same column.
            Dim sKey As String = DayDate.ToShortDateString & " " & PersonID
            Dim BookCol As cPersonColumn
            If PersonsColumns.Contains(sKey) Then
                BookCol = PersonsColumns.Item(sKey)
            Else
                ' A column that does not exist yet is created and cached on first access. Even
                ' dates outside Days or unknown person IDs therefore get a column instead of an
                ' error.
                BookCol = New cPersonColumn(DayDate, PersonID)
                PersonsColumns.Add(BookCol, sKey)
            End If
            Return BookCol
        End Get
    End Property


    ''' <summary>
    ''' Cache behind the PersonsColumn default property. Each entry keeps its appointments until
    ''' AddTaskRange calls ResetColumn on it.
    ''' </summary>
    Public PersonsColumns As New Collection             'List of already Created cBookingColumn
    Public FrontPanelClass As cFrontPanel               'class for the Container with all Surfaces and Tasks
    Private UseSimpleGraphics As Boolean                'Drawing without Transparency and Gradients, Registry-User Selection
    ''' <summary>
    ''' While True, Refresh returns at once and the three Paint handlers skip rendering, so stale
    ''' buffers are not shown while data is rebuilt.
    ''' </summary>
    Public Property DoUpdade() As Boolean Implements IPlanerView.DoUpdade   'Set before refresh and block drawing while refresh
        Get
            Return _DoUpdade
        End Get
        Set(ByVal value As Boolean)
            _DoUpdade = value
        End Set
    End Property

#Region "draw the planer"
    'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
    '   Handling and Drawing the Planer
    '       Buffers, Rendering
    'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
    Private grafx, grafxHeader, grafxRow As BufferedGraphics
    ''' <summary>
    ''' Delegates to the front panel class, so it needs FrontPanelClass, which the constructor
    ''' creates.
    ''' </summary>
    Public ReadOnly Property Cursor() As c_Cursor Implements IPlanerView.Cursor
        Get
            Return Me.FrontPanelClass.Cursor
        End Get
    End Property
    Private WithEvents ToolTip As ToolTip
    Public _DoUpdade As Boolean
    ''' <summary>
    ''' False until a full Refresh has finished. MainPanel_SizeChanged schedules redraws only after
    ''' the first complete paint.
    ''' </summary>
    Private IsPainted As Boolean


    ''' <summary>
    ''' The ToolTip is created lazily on first use, with a short show delay and a long display time.
    ''' Each call then sets or replaces the text for one control.
    ''' </summary>
    Private Sub SetToolTip(ByVal Control As System.Windows.Forms.Control, ByVal Text As String)
        If ToolTip Is Nothing Then
            ToolTip = New ToolTip
            ToolTip.AutomaticDelay = 200
            ToolTip.AutoPopDelay = 32000
            ToolTip.StripAmpersands = True
            ToolTip.ShowAlways = True
            ToolTip.UseFading = False
            ToolTip.UseAnimation = True
            ToolTip.IsBalloon = True
        End If

        ToolTip.SetToolTip(Control, Text)
    End Sub

    'Redraw the complete Planer. When the dimensions change, then the buffers are relocated
    'Positioning the Plane panels
    'Redraw the Background.
    'Redraw theRow.
    'Redraw the Header.
    'Draw The Surfaces
    'Redraw the Tasks
    Public Sub Refresh() Implements IPlanerView.Refresh
        ' Nothing can be laid out before SetDays has run.
        If Me.Days Is Nothing Then
            Exit Sub
        End If
        If Me.DoUpdade Then
            Exit Sub
        End If
        ' Stops any pending resize redraw, since this call already redraws everything.
        Me.TimerResize.Stop()
        Me.IsPainted = False

        'Backpanel gleich gross wie übergeordnetes Panel Pnl  
        Me.DisplayedHeigth = Me.MainPanel.Height - 21
        Me.DisplayedWidth = Me.MainPanel.Width - 21

        ' CalcWidth and CalcHeight also write Left/Width into each day and Top/Height into each
        ' hour, so they must run before any drawing.
        Me.Width = CalcWidth()
        Me.Height = CalcHeight()

        ' CalcWidth returns 0 when there are no persons. Refresh then stops before allocating
        ' buffers or drawing.
        If Me.Width = 0 Then
            Return
        End If
        ' Buffers are rebuilt only when the grid outgrows them or none exist yet. Example: Height
        ' 800 with MaxHeight 0 gives MaxHeight 1200, so a later height of 1000 reuses the same
        ' buffers.
        If Me.MaxHeight < Me.Height Or Me.MaxWidth < Me.Width Or Me.grafx Is Nothing Then
            If Me.Height > Me.MaxHeight Then
                Me.MaxHeight = Me.Height * 1.5
            End If
            If Me.Width > Me.MaxWidth Then
                Me.MaxWidth = Me.Width * 1.5
            End If
            ' Raising MaximumBuffer of the shared BufferedGraphicsContext keeps the enlarged
            ' allocations within the context's reusable buffer.
            If context.MaximumBuffer.Height < Me.MaxHeight Or context.MaximumBuffer.Width < Me.MaxWidth Then
                context.MaximumBuffer = New Size(Me.MaxWidth, Me.MaxHeight)
            End If
            Try
                ' The old buffers are released before new ones are allocated against fresh
                ' Graphics of each panel.
                If grafx IsNot Nothing Then grafx.Dispose()
                If grafxHeader IsNot Nothing Then grafxHeader.Dispose()
                If grafxRow IsNot Nothing Then grafxRow.Dispose()
                Using gMain As Graphics = Me.MainPanel.CreateGraphics, gHeader As Graphics = Me.HeaderPanel.CreateGraphics, gRow As Graphics = Me.RowPanel.CreateGraphics
                    Me.grafx = context.Allocate(gMain, New Rectangle(0, 0, Me.MaxWidth, Me.MaxHeight))
                    Me.grafxHeader = context.Allocate(gHeader, New Rectangle(0, 0, Me.MaxWidth, Me.HeaderPanel.Height))
                    Me.grafxRow = context.Allocate(gRow, New Rectangle(0, 0, Me.RowPanel.Width, Me.MaxHeight))
                End Using
            Catch ex As Exception
                Logging.TraceError(ex)
                ' Resetting the maxima means the next Refresh tries the allocation again.
                Me.MaxWidth = 0
                Me.MaxHeight = 0
            End Try
        End If

        'Back und Frontpanel gleich gross wie Aussen gross..MainPnl

        If Me.grafx Is Nothing Then Exit Sub
        ' Clears the front panel before redrawing. RefreshTasks clears it again before adding
        ' labels.
        Me.FrontPanelClass.NewFrontPanel()

        Me.DrawBackground(Me.grafx.Graphics)
        Me.DrawHeader(Me.grafxHeader.Graphics)
        Me.DrawRow(Me.grafxRow.Graphics)

        ' Panels get one extra pixel so the right and bottom outline of the grid stays visible.
        Me.BackPanel.Width = Me.Width + 1
        Me.BackPanel.Height = Me.Height + 1
        Me.HeaderPanel.Width = Me.Width + 1
        Me.RowPanel.Height = Me.Height + 1

        If Not Me.Cursor Is Nothing Then
            ' SelectCursor is set by MainPanel_SizeChanged, so the cursor is placed again after a
            ' size change.
            If Me.Cursor.SelectCursor Then
                Me.Cursor.SetCursor()
            End If
        End If

        ' Invalidating the panels makes their Paint handlers copy the freshly drawn buffers to the
        ' screen.
        Me.BackPanel.Refresh()
        Me.HeaderPanel.Refresh()
        Me.RowPanel.Refresh()

        Me.RefreshTasks()

        Me.IsPainted = True
        Me.TimerResize.Stop()
    End Sub

    ''' <summary>
    ''' Used to delay the redraw after resizing. Refresh and the Tick handler both stop it.
    ''' </summary>
    Private WithEvents TimerResize As New Timer
    Private Sub MainPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainPanel.SizeChanged
        ' Size changes during construction or before the first complete Refresh are ignored.
        If Me.IsPainted Then
            If Not Me.Cursor Is Nothing Then
                Me.Cursor.SelectCursor = True
            End If
            ' The redraw runs 200 ms later in TimerResize_Tick instead of once for every
            ' intermediate size.
            TimerResize.Interval = 200
            TimerResize.Start()
        End If
    End Sub
    'Move the header and row panel. Keeping the sequence of the elements moves the planer panels all togehter
    Private Sub BackPanel_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackPanel.LocationChanged
        ' When BackPanel moves, for example by scrolling, the header follows horizontally and the
        ' hour row vertically, so labels stay lined up with the grid.
        Me.HeaderPanel.Left = Me.BackPanel.Left
        Me.RowPanel.Top = Me.BackPanel.Top
    End Sub

    Private Sub BackPanel_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BackPanel.MouseWheel
        Logging.WriteLine("pan1 MW")
    End Sub
    'Drawing the planer parts, null logs otherwice


    Private Sub RowPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles RowPanel.Paint

        ' Paint only copies the prepared buffer. All real drawing happens in Refresh, so a repaint
        ' is cheap.
        If Me._DoUpdade Then Exit Sub
        Try
            If Not Me.grafxRow Is Nothing AndAlso Not Me.grafxRow.Graphics Is Nothing Then
                Me.grafxRow.Render(e.Graphics)
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    'Send coordinates of click to event

    Private Sub HeaderPanel_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HeaderPanel.MouseClick
        Dim posX As Integer = e.X
        Dim posY As Integer = e.Y
        ' The click is mapped to a day by X. Hour and minute are fixed at 0, and OnBackground is
        ' True because the header has no time axis.
        Dim Day As Object = Me.DayFrom(e.X).DayDate
        Dim Hour As Object = 0
        Dim Min2 As Object = 0
        Dim Day1 As cDay = Me.DayFrom(e.X)
        ' Zero-based person sub-column within that day. SendSelectionChanged turns it into the
        ' 1-based collection index.
        Dim PersonNR As Integer = Me.PersonColFrom(Day1, e.X)
        Me.SendSelectionChanged(Day, Hour, Min2, PersonNR, True)
    End Sub
    'Drawing the planer parts, null logs otherwice
    Private Sub HeaderPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles HeaderPanel.Paint

        If Me._DoUpdade Then Exit Sub
        Try
            If Not Me.grafxHeader Is Nothing AndAlso Not Me.grafxHeader.Graphics Is Nothing Then
                Me.grafxHeader.Render(e.Graphics)
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    'Drawing the planer parts, null logs otherwice
    Private Sub BackPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles BackPanel.Paint
        ' Rendering is skipped while DoUpdade is set or before Refresh has allocated the buffer.
        If Me._DoUpdade Then Exit Sub
        Try
            If Not Me.grafx Is Nothing AndAlso Not Me.grafx.Graphics Is Nothing Then
                Me.grafx.Render(e.Graphics)
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    'Draw everything with a little delay
    Private Sub TimerResize_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerResize.Tick
        ' Refresh stops the timer itself. Stopping here first prevents a second tick while Refresh
        ' is still running.
        Me.TimerResize.Stop()
        Me.Refresh()
        Me.TimerResize.Stop()
    End Sub
#End Region 'draw the planer

#Region "Datastructurs for the Days, Persons 'N the planer-daystartPos"

    '   Searching for time when having Y-position
    Public ReadOnly Property TimeFrom(ByVal Y As Integer) As Date Implements IPlanerView.TimeFrom
        Get
            ' Defaults to 23:59 when Y lies below every hour.
            Dim FirstHour As Integer = 23
            Dim MinutesPerHour As Integer = 59
            ' hp is one fifth of the previous hour's height. Each hour's hit zone reaches that far
            ' upward and ends one fifth early at the bottom, plus 2 pixels.
            Dim hp As Integer = 0
            For Each Hour As cHour In Me.Hours
                ' Example: Top 100, Height 50, previous hour height 50 gives hp 10 and a zone from
                ' 90 to 142. Y 125 gives (125-100+10)/50*60 = 42 minutes.
                If Y >= Hour.Top - hp And Y <= CInt(Hour.Top + Hour.Height - Hour.Height / 5) + 2 Then
                    FirstHour = Hour.Hour
                    MinutesPerHour = (Y - Hour.Top + hp) / Hour.Height * 60
                    ' Points low in the zone can go past 59. Y 142 in the example gives 62.4,
                    ' which becomes 62 and is clamped to 59.
                    If MinutesPerHour <= 59 Then
                        Exit For
                    End If
                    MinutesPerHour = 59
                    Exit For
                End If
                hp = Hour.Height / 5
            Next
            ' The text "h:m" is converted implicitly to Date, giving that time of day on the
            ' default date.
            Return FirstHour.ToString & ":" & MinutesPerHour.ToString
        End Get
    End Property

    '   Searching for Days when having X-position
    Public ReadOnly Property DayFrom(ByVal X As Integer) As cDay Implements IPlanerView.DayFrom
        Get
            ' Scans the days in order. Each day covers Left to Left+Width inclusive, and CalcWidth
            ' leaves the next day starting one pixel later, so ranges do not overlap. Nothing is
            ' returned past the last day.
            For Each day As cDay In Me.Days
                If X >= day.Left And X <= day.Left + day.Width Then
                    Return day
                End If
            Next
            Return Nothing
        End Get
    End Property

    '   Searching for the person column when having X-position
    Public ReadOnly Property PersonColFrom(ByVal Day As cDay, ByVal X As Integer) As Integer
        Get
            ' Fraction across the day times the person count, truncated by Int. Example: Left 100,
            ' Width 300, 3 persons, X 250 gives 150/300*3 = 1.5, so column 1, the second person.
            Return Int((X - Day.Left) / Day.Width * Me.Persons.Count)
        End Get
    End Property

    Public ReadOnly Property Day(ByVal DayDate As Date) As cDay
        Get
            If Not Me.Days Is Nothing Then
                ' Uses the same ToLongDateString key as SetDays. Dates not in the displayed range
                ' return Nothing.
                If Me.Days.Contains(DayDate.ToLongDateString) Then 'not bookingday
                    Return Me.Days.Item(DayDate.ToLongDateString)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property Hour(ByVal HourNr As Integer) As cHour Implements IPlanerView.Hour
        Get
            ' The integer is turned into the string key, so this looks up by hour number and not
            ' by collection position.
            Dim tmpHour As String = HourNr
            If Not Me.Hours Is Nothing Then
                If Me.Hours.Contains(tmpHour) Then                              'not showong hour
                    Return Me.Hours.Item(tmpHour)
                Else
                    Return Nothing
                End If
            End If
            Return Nothing
        End Get
    End Property


    '   Set the list with the days 
    Public Sub SetDays(ByVal StartDay As Date, ByVal Count As Integer) Implements IPlanerView.SetDays
        ' The old task labels belong to the previous range, so the front panel is cleared before
        ' the days are replaced.
        Me.FrontPanelClass.NewFrontPanel()
        Me.Days = New Collection
        For Idx As Integer = 0 To Count - 1
            Dim DayTime As Date = StartDay.AddDays(Idx)
            Dim _Day As New cDay(DayTime)
            ' Weekend days get narrower width factors. CalcWidth multiplies every day's factor by
            ' the same per-unit width.
            If DayTime.DayOfWeek = System.DayOfWeek.Saturday Then
                _Day.WidthFactor = 0.4
            ElseIf DayTime.DayOfWeek = System.DayOfWeek.Sunday Then
                _Day.WidthFactor = 0.3
            End If
            ' AddDays keeps the time of StartDay. The key is the long date text that the Day
            ' property looks up.
            Me.Days.Add(_Day, DayTime.ToLongDateString)   'make StartDate30.4.2008 become 31.4.2008...
        Next Idx
    End Sub

    '   Displayed Hours
    Public Sub SetHours()
        ' Builds 24 hours with height factors: 0.2 before 7 and after 17, 0.5 for hours 7 and 17.
        ' Other hours keep the cHour default factor.
        Me.Hours = New Collection
        For Idx As Integer = 0 To 23
            Dim _Hour As New cHour(Idx)
            If Idx < 7 Then
                _Hour.HeigthFactor = 0.2
            ElseIf Idx < 8 Then
                _Hour.HeigthFactor = 0.5
            ElseIf Idx = 17 Then
                _Hour.HeigthFactor = 0.5
            ElseIf Idx > 17 Then
                _Hour.HeigthFactor = 0.2
            End If
            ' Idx becomes the string key "0" to "23" used by the Hour property.
            Me.Hours.Add(_Hour, Idx)
        Next Idx
    End Sub

#End Region
    Public Sub SelectFront()
        ' Gives keyboard focus to the panel that carries the task labels.
        Me.FrontPanelClass.FrontPanel.Select()
    End Sub
#Region "Calculating the Hight and Width of a unformated planer"
    '  X----------------------------------------------------------------------------X
    '   GROESSE bei Darstellung Zeitliste
    '  X----------------------------------------------------------------------------X

    Public Function CalcHeight() As Integer
        'Getting Total Heigth in Hours
        Dim iTotalHeigthFactors As Single
        ' Sums all factors so that one unit of factor can be turned into pixels.
        For Each Hour As cHour In Me.Hours
            iTotalHeigthFactors += Hour.HeigthFactor
        Next

        Dim iHeigthPerHour As Single
        ' The minimum check uses the full DisplayedHeigth, and the normal case subtracts 30 first.
        ' Example: factors summing 12.6 and DisplayedHeigth 600 give 600/12.6 ≈ 47.6, above 30, so
        ' a unit is (600-30)/12.6 ≈ 45.2 pixels.
        If DisplayedHeigth / iTotalHeigthFactors < Me.MinHeigth Then
            iHeigthPerHour = Me.MinHeigth 'MinHeigth
        Else
            iHeigthPerHour = (DisplayedHeigth - 30) / iTotalHeigthFactors
        End If

        'Setting Me.Top and Me.Height for Each Hour
        Dim iNewTop As Integer = 0
        ' Hours are stacked from Top 0 with a 1-pixel gap between them. Each sum is rounded into
        ' the Integer iNewTop, so Tops can drift by a pixel from exact multiples.
        For Each Hour As cHour In Me.Hours
            Hour.Height = Hour.HeigthFactor * iHeigthPerHour
            Hour.Top = iNewTop
            iNewTop += Hour.HeigthFactor * iHeigthPerHour + 1
        Next

        ' Bottom edge of the last hour plus its gap, which becomes the planner Height.
        Return iNewTop
    End Function

    '  X----------------------------------------------------------------------------X
    '   GROESSE bei Darstellung Zeitstrahl
    '  X----------------------------------------------------------------------------X

    Public Function CalcWidth() As Integer
        'Getting Total Factors of Width 
        Dim iTotalWidthFactors As Single = 0
        For Each day As cDay In Me.Days
            iTotalWidthFactors += day.WidthFactor
        Next

        ' Treated as 1 only for the division below, so a planner without persons does not divide
        ' by zero.
        Dim iCountPerson As Integer = Me.Persons.Count
        If iCountPerson = 0 Then
            iCountPerson = 1
        End If
        Dim iWidthPerDay As Single
        ' iWidthPerDay is pixels per width factor per person. Example: DisplayedWidth 979, factors
        ' totalling 5.7 and 2 persons give 979/11.4 ≈ 85.9, above 60, so that value is used.
        If DisplayedWidth / (iTotalWidthFactors * iCountPerson) < Me.MinWidth Then
            iWidthPerDay = Me.MinWidth
        Else
            iWidthPerDay = DisplayedWidth / (iTotalWidthFactors * iCountPerson)
        End If

        'Setting Me.Left and Me.Width for Each Day
        Dim iNewLeft As Integer = 0
        For Each day As cDay In Me.Days
            ' One pixel less than the exact share leaves room for the gap. In the example, a 0.4
            ' Saturday gets 0.4*85.9*2-1 ≈ 67.7, stored as 68.
            day.Width = day.WidthFactor * iWidthPerDay * iCountPerson - 1
            day.Left = iNewLeft
            iNewLeft += day.Width + 1
        Next

        ' Uses the real person count, so zero persons give a width of 0. That zero is what Refresh
        ' checks before drawing.
        Return (iWidthPerDay * iTotalWidthFactors) * Me.Persons.Count
    End Function

#End Region

#Region "Connect Task and Appointments"
    'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
    '   Spezialforn mane class for ccTasks
    '   Connect Task and Appointments
    'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
    Public Sub AddTaskRange(ByVal Appointments() As PL.Appointment) Implements IPlanerView.AddTaskRange
        Try
            If Not Me.Days Is Nothing Then

                ' Every visible column is emptied first, so calling this again replaces the
                ' earlier appointments instead of adding to them.
                For Each oDay As cDay In Me.Days
                    For Each oPerson As cPerson In Me.Persons
                        Me.PersonsColumn(oDay.DayDate, oPerson.ID).ResetColumn()
                    Next
                Next

                For Each _Appointment As PL.Appointment In Appointments
                    If _Appointment.ShowInPlaner Then
                        ' Whole calendar days between start and end. Example: start Monday 22:00
                        ' and end Wednesday 01:00 give 2, so Idx runs 0 to 2 and the appointment
                        ' goes into three day columns.
                        Dim DaysCount As TimeSpan = _Appointment.EndDate.Date.Subtract(_Appointment.StartDate.Date)
                        'Wenn Task mehrere Tage umspannt dann an einzelne Kolonnen hinzufügen
                        For Idx As Integer = 0 To DaysCount.Days
                            ' A failure for one day is logged and the other days of the
                            ' appointment are still added.
                            Try
                                ' Personal_Key must match cPerson.ID for the appointment to land
                                ' in a displayed column. Other keys still create columns through
                                ' the default property.
                                Me.PersonsColumn(_Appointment.StartDate.AddDays(Idx), _Appointment.Personal_Key).AddAppointment(_Appointment)
                            Catch ex As Exception
                                Logging.TraceError(ex)
                            End Try
                        Next
                    End If
                Next

            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every task label from the cached columns. Days must be set, which Refresh checks
    ''' before calling this.
    ''' </summary>
    Public Sub RefreshTasks()
        Me.FrontPanelClass.NewFrontPanel()

        'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
        '   Tasks hinzufügen
        'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX

        For Each Day As cDay In Me.Days
            Dim pncount As Integer = 0
            For Each Person As cPerson In Me.Persons
                Dim DayCol As cPersonColumn = Me.PersonsColumn(Day.DayDate, Person.ID)
                ' Overlap positions (PosNb, MaxCount) are worked out only when the column is not
                ' yet calculated, so later refreshes reuse them.
                If Not DayCol.IsCalculated Then
                    DayCol.ReorganizeTasks()
                End If

                'Width of a Person Column
                Dim PersonColWidth As Integer = Day.Width / Me.Persons.Count
                Dim sPersonColLeft As Integer = Me.PersonX(Day.DayDate, Person.ID)
                For Each Task As cTask In DayCol.Tasks
                    Try
                        Task.MainClass = Me
                        Dim pnl As New Label
                        pnl.Top = Me.HourY(Task.TaskBegin)
                        Dim TaskEnd As Date = Task.TaskEnde
                        ' Very short tasks are stretched to 15 minutes so their labels stay tall
                        ' enough to see and click.
                        If TaskEnd.Subtract(Task.TaskBegin).TotalMinutes < 15 Then
                            TaskEnd = Task.TaskBegin.AddMinutes(15)
                        End If

                        pnl.Height = Me.HourY(TaskEnd) - pnl.Top

                        'Left 
                        If Task.MaxCount > 0 Then
                            ' Overlapping tasks share the column in MaxCount equal slots. Example:
                            ' width 86, MaxCount 3, PosNb 2 gives Left = column left + 85/3 + 2 ≈
                            ' column left + 30.
                            pnl.Left = sPersonColLeft + (Task.PosNb - 1) * ((PersonColWidth - 1) / Task.MaxCount) + 2
                        Else
                            pnl.Left = 0
                        End If

                        If Task.MaxCount > 0 Then
                            ' Each slot loses 4 pixels as spacing. In the example, 86/3 - 4 ≈
                            ' 24.7, stored as 25.
                            pnl.Width = (PersonColWidth) / Task.MaxCount - 4
                        Else
                            pnl.Width = 10
                        End If
                        ' Icon-only tasks get a fixed 22-pixel height whatever their duration.
                        If Task.DBObject.ShowOnlyAsIcon Then
                            pnl.Height = 22
                        End If


                        ' The task keeps its label, and MainClass was set above, so the task can
                        ' reach this planner.
                        Task.Control = pnl
                        Task.Control.ContextMenuStrip = Me.TaskContextMenuStrip

                        Me.FrontPanelClass.FrontPanel.Controls.Add(pnl)

                    Catch ex As Exception
                        Logging.TraceError("Error in 7days ", ex)
                    End Try

                Next
                pncount += 1
            Next


            ' A special-day marker control is placed 16 pixels above the 8 o'clock line, at the
            ' left of the day, and brought in front of the task labels.
            Dim daysp As SpecialDays.SpecialDay = [Global].mySpecialDayGroup(Day.DayDate)
            If daysp IsNot Nothing Then
                Dim ctlDayType As SpecialDays.SpecialDayControl = daysp.GetNewControl
                ctlDayType.Top = Me.Hour(8).Top - 16
                ctlDayType.Left = Day.Left + 2
                Me.FrontPanelClass.FrontPanel.Controls.Add(ctlDayType)
                ctlDayType.BringToFront()
            End If
        Next
        'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX

        Me.FrontPanelClass.FrontPanelShow()

    End Sub

    '   X---------------------------------------------------------------------------X
    '   FRONTPANEL EINSTELLUNGEN
    '  X----------------------------------------------------------------------------X

    Public ReadOnly Property HourY(ByVal Time As Date) As Integer
        Get
            ' Hour top plus the minute share of the hour height. Example: Top 200, Height 45, 9:20
            ' gives 200 + 0.75*20 = 215.
            Dim Hour As cHour = Me.Hour(Time.Hour)
            Return Hour.Top + (Hour.Height / 60) * Time.Minute
        End Get
    End Property

    Public ReadOnly Property PersonX(ByVal DayDate As Date, ByVal PersonID As String) As Integer
        Get
            Dim Day As cDay = Me.Day(DayDate)
            Dim Person As cPerson = Nothing
            Dim PersonNb As Integer
            ' PersonNb counts the persons before the match, so it is the zero-based sub-column.
            For Each iPerson As cPerson In Me.Persons
                If iPerson.ID = PersonID Then
                    Person = iPerson
                    Exit For
                End If
                PersonNb += 1
            Next
            If Not Person Is Nothing Then
                ' Same split as DrawBackground: the day width divided evenly by person count,
                ' times the column number.
                Return Day.Left + (Day.Width / Me.Persons.Count) * PersonNb
            Else
                ' For an unknown person this Nothing becomes 0 as an Integer.
                Return Nothing
            End If
        End Get
    End Property

#End Region

#Region "Drawing 'N Painting the Plan"


    ''' <summary>
    ''' 4. The Row Panel brauchen wir nur für das moslange Element und für das hochscrollen
    ''' </summary>
    ''' <param name="g"></param>
    ''' <remarks></remarks>
    Private Sub DrawRow(ByVal g As Graphics)
        ' Paints the hour strip: a red line at each hour top, a light gray line at each half hour,
        ' and a label on every even hour.
        If g Is Nothing Then Exit Sub
        Dim iWidth As Integer = Me.RowPanel.Width

        ' Filled 30 pixels beyond the grid height, so the area below the last hour is covered.
        Dim rctBackground As New Rectangle(0, 0, iWidth, Me.Height + 30)
        'maybe this changesin the future for enablong larger buffer memory

        Dim FillPattern As Object
        If Me.UseSimpleGraphics = True Then
            FillPattern = New SolidBrush(Color.White)
        Else
            FillPattern = New Drawing2D.LinearGradientBrush(rctBackground, Color.White, Color.LightGray, LinearGradientMode.ForwardDiagonal)
        End If
        g.FillRectangle(FillPattern, rctBackground)

        For HourNb As Integer = 0 To 23
            Dim Hour As cHour = Me.Hours(HourNb + 1)
            g.DrawLine(Pens.Red, 2, Hour.Top, iWidth, Hour.Top)
            Dim halfY As Integer = Hour.Top + Hour.Height / 2
            g.DrawLine(Pens.LightGray, 4, halfY, iWidth, halfY)
            If Int(HourNb / 2) = HourNb / 2 Then
                Dim hBrush As New SolidBrush(Color.FromArgb(120, 120, 120))
                ' Label size follows the hour height. Small hours get a tripled size, at least 7,
                ' and a darker brush. Example: height 9 gives 9/4.5 = 2, then 6, then 7.
                Dim sngFontSize As Short = Hour.Height / 4.5
                If sngFontSize < 7 Then
                    sngFontSize = sngFontSize * 3
                    If sngFontSize < 7 Then sngFontSize = 7
                    hBrush.Dispose()
                    hBrush = New SolidBrush(Color.FromArgb(40, 40, 40))
                End If
                Using hFont As New Font("Arial", sngFontSize)
                    g.DrawString(HourNb.ToString & ":00", hFont, hBrush, 0, Hour.Top)
                End Using
                hBrush.Dispose()
            End If
        Next
    End Sub


    Private Sub DrawBackground(ByVal g As Graphics)
        ' With no persons a marker square is drawn and nothing else. This check comes before the
        ' null check on g.
        If Me.Persons.Count = 0 Then
            g.FillRectangle(Brushes.Aqua, 100, 100, 100, 100)
            Exit Sub
        End If

        If g Is Nothing Then Exit Sub
        Dim rctBackground As New Rectangle(0, 0, Me.Width, Me.Height)
        'maybe this changesin the future for enablong larger buffer memory

        Dim sf As New StringFormat(StringFormatFlags.NoWrap)
        sf.Alignment = StringAlignment.Center        'Auto aligment Center/Right/Left/ Top/Bottom

        If Me.UseSimpleGraphics = False Then
            'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
            'BACKGROUND
            'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
            Dim FillPattern As System.Drawing.Drawing2D.LinearGradientBrush = New _
                        System.Drawing.Drawing2D.LinearGradientBrush(rctBackground, Color.White, Color.LightGray, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            g.FillRectangle(FillPattern, rctBackground)

        End If

        '   XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
        ''   Colorising the Week-end
        'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
        Dim SpecialDay As SpecialDays.SpecialDay
        ' Layer order per day: person colours, then either the special-day overlay or workday and
        ' weekend shading. Later fills paint over earlier ones.
        For Each day As cDay In Me.Days
            SpecialDay = [Global].mySpecialDayGroup(day.DayDate)

            ' Same even split as PersonX and RefreshTasks, so the painted person stripes line up
            ' with the task labels.
            Dim WidthWorktimes As Integer = day.Width / Me.Persons.Count
            Dim DayRect As New Rectangle( _
                        day.Left _
                        , 0 _
                        , day.Width _
                        , Me.Height)

            'Columns with Sections per Person
            For PersonNb As Integer = 0 To Me.Persons.Count - 1
                Dim Person As cPerson = Me.Persons.Item(PersonNb + 1)
                Dim PersonColRect = New Rectangle( _
                                day.Left + (PersonNb * WidthWorktimes) _
                                , 0 _
                                , WidthWorktimes _
                                , Me.Height)


                If Me.UseSimpleGraphics = False Then
                    Dim CT As New SolidBrush(Color.FromArgb(220, Person.Color))
                    g.FillRectangle(CT, PersonColRect)
                Else
                    Dim CT As New SolidBrush(Person.Color)
                    g.FillRectangle(CT, PersonColRect)
                End If
            Next

            If Not SpecialDay Is Nothing Then
                ' DayType 1 tints the whole day. DayType 2 fills a triangle from the 8 o'clock
                ' line at the left to the 17 o'clock line at the right, with its third corner at
                ' the right end of the 8 o'clock line.
                If SpecialDay.DayType = 1 Then
                    If Me.UseSimpleGraphics = False Then
                        Dim XPGradient As New SolidBrush(System.Drawing.Color.FromArgb(100, SpecialDay.BackColor))
                        g.FillRectangle(XPGradient, DayRect)
                    Else
                        Dim XPGradient As New SolidBrush(SpecialDay.BackColor)
                        g.FillRectangle(XPGradient, DayRect)
                    End If

                ElseIf SpecialDay.DayType = 2 Then
                    If Me.UseSimpleGraphics = False Then
                        Dim XPGradient As New SolidBrush(SpecialDay.BackColor)
                        g.FillPolygon(XPGradient, New Point() {New Point(day.Left, Me.Hour(8).Top), New Point(day.Left + day.Width, Me.Hour(17).Top), New Point(day.Left + day.Width, Me.Hour(8).Top)})
                    Else
                        Dim XPGradient As New SolidBrush(SpecialDay.BackColor)
                        g.FillPolygon(XPGradient, New Point() {New Point(day.Left, Me.Hour(8).Top), New Point(day.Left + day.Width, Me.Hour(17).Top), New Point(day.Left + day.Width, Me.Hour(8).Top)})

                    End If
                End If
            Else
                If Me.UseSimpleGraphics = False Then
                    'Colorising Work-day
                    Dim XPGradient As New LinearGradientBrush(DayRect, System.Drawing.Color.FromArgb(40, System.Drawing.Color.Gray), Color.Transparent, LinearGradientMode.Horizontal)
                    g.FillRectangle(XPGradient, DayRect)
                End If

                ' Weekend tint is applied only on days without a special-day entry.
                If day.DayDate.DayOfWeek = DayOfWeek.Sunday Then
                    If Me.UseSimpleGraphics = False Then
                        Dim CT As New SolidBrush(System.Drawing.Color.FromArgb(100, System.Drawing.Color.Gray))
                        g.FillRectangle(CT, DayRect)
                    Else
                        Dim Simple As New SolidBrush(Color.LightGray)
                        g.FillRectangle(Simple, DayRect)


                    End If
                End If

                If day.DayDate.DayOfWeek = DayOfWeek.Saturday Then
                    If Me.UseSimpleGraphics = False Then
                        Dim CT As New SolidBrush(System.Drawing.Color.FromArgb(100, System.Drawing.Color.LightGray))
                        g.FillRectangle(CT, DayRect)
                    Else
                        Dim Simple As New SolidBrush(Color.LightGray)
                        g.FillRectangle(Simple, DayRect)
                    End If
                End If
            End If
        Next
        'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX

        'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
        '   Colorising the Day Hours
        'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
        'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX

        If Not Me.UseSimpleGraphics Then
            ' Outside normal hours is darkened: gradient bands above hour 7, across 7, at 12,
            ' across 17, and from 18 to the bottom. The simple mode only greys above 8 and from 17
            ' down.
            Dim rct As New Rectangle(0, 0, Me.Width, Me.Hour(7).Top)
            Dim XPGradient As New LinearGradientBrush(rct, System.Drawing.Color.FromArgb(150, System.Drawing.Color.Gray), System.Drawing.Color.FromArgb(100, System.Drawing.Color.Gray), LinearGradientMode.Vertical)
            g.FillRectangle(XPGradient, rct)

            rctBackground = New Rectangle(0, Me.Hour(7).Top, Me.Width, Me.Hour(7).Height + 2)
            XPGradient = New LinearGradientBrush(rctBackground, Color.FromArgb(100, System.Drawing.Color.Gray), Color.Transparent, LinearGradientMode.Vertical)
            If Me.UseSimpleGraphics = False Then
                g.FillRectangle(XPGradient, rctBackground)
            End If

            rctBackground = New Rectangle(0, Me.Hour(12).Top, Me.Width, Me.Hour(12).Height + 2)
            XPGradient = New LinearGradientBrush(rctBackground, Color.FromArgb(50, System.Drawing.Color.DarkGray), Color.FromArgb(50, System.Drawing.Color.Gray), LinearGradientMode.Vertical)
            g.FillRectangle(XPGradient, rctBackground)


            rctBackground = New Rectangle(0, Me.Hour(17).Top, Me.Width, Me.Hour(17).Height + 2)
            XPGradient = New LinearGradientBrush(rctBackground, Color.Transparent, Color.FromArgb(150, System.Drawing.Color.DarkGray), LinearGradientMode.Vertical)
            g.FillRectangle(XPGradient, rctBackground)

            rctBackground = New Rectangle(0, Me.Hour(18).Top, Me.Width, Me.Height - Me.Hour(18).Top)
            XPGradient = New LinearGradientBrush(rctBackground, Color.FromArgb(100, System.Drawing.Color.Gray), Color.FromArgb(150, System.Drawing.Color.Gray), LinearGradientMode.Vertical)
            g.FillRectangle(XPGradient, rctBackground)
        Else
            Dim rct As New Rectangle(0, 0, Me.Width, Me.Hour(8).Top)
            Dim Simple As New SolidBrush(Color.LightGray)
            g.FillRectangle(Simple, rct)

            rctBackground = New Rectangle(0, Me.Hour(17).Top, Me.Width, Me.Height - Me.Hour(17).Top)
            g.FillRectangle(Simple, rctBackground)
        End If


        'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
        'Displaying the Time Lines 

        Dim iOldDayWidth As Object = 0
        ' Starts far to the left so the first day always gets hour labels. A later day gets labels
        ' only when it lies more than 200 pixels right of the last labelled day. Example: days 150
        ' wide label Left 0 and 302 but not 151.
        Dim iOldDayLeft As Integer = -5000
        For Each day As cDay In Me.Days
            'This is the VB 6.0 way: .FillRectangle  &H8000000F, RGB(225, 225, 225), .Left, 5, .Width, .Top


            If iOldDayWidth < 40 Then       'When picture to small then dont display Bookings

                For HourNb As Integer = 0 To 23
                    Dim Hour As cHour = Me.Hours(HourNb + 1)
                    g.DrawLine(Pens.Red, day.Left + 2, Hour.Top, day.Left + day.Width - 4, Hour.Top)
                    Dim halfY As Integer = Hour.Top + Hour.Height / 2
                    g.DrawLine(Pens.LightGray, day.Left + 4, halfY, day.Left + day.Width - 8, halfY)
                    If day.Left - iOldDayLeft > 200 Then
                        If Int(HourNb / 2) = HourNb / 2 Then
                            Dim hBrush As New SolidBrush(Color.FromArgb(120, 120, 120))
                            Dim sngFontSize As Short = Hour.Height / 4
                            If sngFontSize < 7 Then
                                sngFontSize = sngFontSize * 3
                                If sngFontSize < 6 Then sngFontSize = 6
                                hBrush.Dispose()
                                hBrush = New SolidBrush(Color.FromArgb(40, 40, 40))
                            End If
                            Using hFont As New Font("Arial", sngFontSize)
                                g.DrawString(HourNb.ToString & ":00", hFont, hBrush, day.Left + 2, Hour.Top)
                            End Using
                            hBrush.Dispose()
                        End If
                    End If
                Next

                'Header
                If day.Left - iOldDayLeft > 200 And Me.Days.Count <= 7 _
                        Or Me.Days.Count > 7 And (day.DayDate.DayOfWeek = DayOfWeek.Monday Or day.Width > 400) Then

                    Dim sngFontSize As Integer = 32
                    Dim objBrush As Brush = Brushes.DimGray

                    ' Text grows with width: narrow days show only "KW" and the week number in a
                    ' smaller font. Days over 400 pixels add short weekday and date, and days over
                    ' 700 pixels add the full name.
                    Dim AddText As String = "KW "
                    If day.Width < 100 Then
                        sngFontSize = 12
                        objBrush = Brushes.Black
                    ElseIf day.Width < 150 Then
                        sngFontSize = 20
                    ElseIf day.Width > 700 Then
                        AddText = Microsoft.VisualBasic.Format(day.DayDate, "dddd d.MMMM") & " KW "
                    ElseIf day.Width > 400 Then
                        AddText = Microsoft.VisualBasic.Format(day.DayDate, "ddd dd.MM") & " KW "
                    End If

                    g.DrawString(AddText & DateTime_Functions.GetKW(day.DayDate), New Font("Arial", sngFontSize), objBrush, _
                                 New Rectangle(New Point(day.Left, 10) _
                                 , New Size(day.Width, 50)), sf)
                End If

                'Draw Special Day text
                Dim sp As SpecialDays.SpecialDay = [Global].mySpecialDayGroup(day.DayDate)

                If Not sp Is Nothing Then
                    ' sf2 writes the special-day name vertically down the day from the 8 o'clock
                    ' line. sf3 writes the name plus its regions right-aligned at the top.
                    Dim sf2 As New StringFormat(StringFormatFlags.DirectionVertical Or StringFormatFlags.NoWrap)
                    sf2.Alignment = StringAlignment.Near
                    sf2.LineAlignment = StringAlignment.Center
                    Dim sf3 As New StringFormat(StringFormatFlags.NoWrap)
                    sf3.Alignment = StringAlignment.Far
                    sf3.LineAlignment = StringAlignment.Near


                    Dim sngFontSize As Integer = 45
                    Dim TextHight As Integer = 18
                    Dim objBrush As Brush = Brushes.Black

                    Dim AddText As String = sp.Name

                    ' Font sizes step down with day width so the vertical name fits in narrow
                    ' columns.
                    If day.Width < 80 Then
                        sngFontSize = 10
                        TextHight = 8
                    ElseIf day.Width < 100 Then
                        sngFontSize = 18
                        TextHight = 8
                    ElseIf day.Width < 150 Then
                        sngFontSize = 20
                        TextHight = 10
                    ElseIf day.Width < 250 Then
                        sngFontSize = 28
                        TextHight = 16
                    End If

                    g.DrawString(AddText, New Font("Arial", sngFontSize), Brushes.DimGray, _
                                 New Rectangle(New Point(day.Left, Me.Hour(8).Top) _
                                 , New Size(day.Width, Me.Height - Me.Hour(8).Top)), sf2)

                    AddText = sp.Name
                    For Each kvp As KeyValuePair(Of String, String) In sp.Regions
                        ' Entries keyed "ALLE" are left out of the regions list under the name.
                        If Not kvp.Key = "ALLE" Then
                            AddText = AddText & vbCrLf & kvp.Key
                        End If
                    Next

                    g.DrawString(AddText, New Font("Arial", TextHight), objBrush, _
                                 New Rectangle(New Point(day.Left + 17, Me.Hour(8).Top - 16) _
                                 , New Size(day.Width - 17, Me.Height)), sf3)
                End If
            End If

            ' Updates the reference point for the 200-pixel spacing of hour labels and headers.
            If day.Left - iOldDayLeft > 200 Then
                iOldDayLeft = day.Left
            End If

            Dim WidthWorktimes As Integer = day.Width / Me.Persons.Count
            Dim DayRect As New Rectangle(day.Left, 0, day.Width, Me.Height)

            'Columns with Sections per Person
            For PersonNb As Integer = 0 To Me.Persons.Count - 1
                Dim Person As cPerson = Me.Persons.Item(PersonNb + 1)
                Dim PersonColRect2 = New Rectangle( _
                                day.Left + (PersonNb * WidthWorktimes) _
                                , 0 _
                                , WidthWorktimes _
                                , Me.Height)

                ' Red outlines mark the person sub-columns, and a black outline is drawn around
                ' the whole day on top.
                g.DrawRectangle(Pens.Red, PersonColRect2)

            Next
            g.DrawRectangle(Pens.Black, DayRect)

            ' The current day gets a 2-pixel orange bar at the present time, placed through
            ' HourY(Now).
            If day.DayDate = Today Then
                Dim line As New System.Drawing.Rectangle(day.Left + 2, Me.HourY(Now), day.Width - 4, 2)
                g.FillRectangle(New System.Drawing.SolidBrush(System.Drawing.Color.Orange), line)
            End If

        Next

    End Sub


    ''' <summary>
    ''' Alternative background painting that always uses gradients and alpha fills. It shades the
    ''' hour bands first, then the day columns and weekends, then person colours at low opacity.
    ''' </summary>
    Private Sub DrawBackground2(ByVal g As Graphics)

        'BACKGROUND
        Dim rctBackground As New Rectangle(0, 0, Me.Width, Me.Height)
        Dim FillPattern As New LinearGradientBrush(rctBackground, Color.White, Color.LightGray, LinearGradientMode.ForwardDiagonal)
        g.FillRectangle(FillPattern, rctBackground)

        rctBackground = New Rectangle(0, 0, Me.Width, Me.Hour(7).Top)
        Dim XPGradient As New LinearGradientBrush(rctBackground, System.Drawing.Color.FromArgb(150, System.Drawing.Color.Black), System.Drawing.Color.FromArgb(150, System.Drawing.Color.Gray), LinearGradientMode.Vertical)
        g.FillRectangle(XPGradient, rctBackground)

        rctBackground = New Rectangle(0, Me.Hour(7).Top, Me.Width, Me.Hour(7).Height)
        XPGradient = New LinearGradientBrush(rctBackground, Color.FromArgb(100, System.Drawing.Color.DarkGray), Color.FromArgb(100, System.Drawing.Color.Gray), LinearGradientMode.Vertical)
        g.FillRectangle(XPGradient, rctBackground)


        rctBackground = New Rectangle(0, Me.Hour(12).Top, Me.Width, Me.Hour(12).Height)
        XPGradient = New LinearGradientBrush(rctBackground, Color.FromArgb(100, System.Drawing.Color.DarkGray), Color.FromArgb(100, System.Drawing.Color.Gray), LinearGradientMode.Vertical)
        g.FillRectangle(XPGradient, rctBackground)


        rctBackground = New Rectangle(0, Me.Hour(17).Top, Me.Width, Me.Height - Me.Hour(17).Top)
        XPGradient = New LinearGradientBrush(rctBackground, Color.FromArgb(100, System.Drawing.Color.Black), Color.FromArgb(100, System.Drawing.Color.DarkGray), LinearGradientMode.Vertical)
        g.FillRectangle(XPGradient, rctBackground)


        'DIVIDE in Days
        'COLUMNS
        For Each day As cDay In Me.Days
            'This is the VB 6.0 way: .FillRectangle  &H8000000F, RGB(225, 225, 225), .Left, 5, .Width, .Top
            Dim WidthWorktimes As Integer = day.Width / Me.Persons.Count
            Dim DayRect As New Rectangle(day.Left, 0, day.Width, Me.Height)

            Dim FillPattern22 As LinearGradientBrush = New _
                    LinearGradientBrush(DayRect, System.Drawing.Color.FromArgb(60, System.Drawing.Color.Gray), System.Drawing.Color.FromArgb(80, System.Drawing.Color.White), LinearGradientMode.Horizontal)
            ' The horizontal day gradient is painted only on screens with at least 16 bits per
            ' pixel.
            If My.Computer.Screen.BitsPerPixel >= 16 Then g.FillRectangle(FillPattern22, DayRect)

            If day.DayDate.DayOfWeek = DayOfWeek.Sunday Then
                Dim CT2 As New SolidBrush(System.Drawing.Color.FromArgb(100, System.Drawing.Color.Black))
                g.FillRectangle(CT2, DayRect)
            End If

            If day.DayDate.DayOfWeek = DayOfWeek.Saturday Then
                Dim CT2 As New SolidBrush(System.Drawing.Color.FromArgb(100, System.Drawing.Color.Gray))
                g.FillRectangle(CT2, DayRect)
            End If


            'Columns with Sections per Person
            For PersonNb As Integer = 0 To Me.Persons.Count - 1
                Dim Person As cPerson = Me.Persons.Item(PersonNb + 1)
                Dim PersonColRect = New Rectangle( _
                                day.Left + (PersonNb * WidthWorktimes) _
                                , 0 _
                                , WidthWorktimes _
                                , Me.Height)

                Dim CT As New SolidBrush(System.Drawing.Color.FromArgb(40, Person.Color))
                g.FillRectangle(CT, PersonColRect)
            Next
        Next


        Dim iOldDayWidth As Object = 0
        Dim iOldDayLeft As Integer = -5000
        ' Same hour-line and label pass as in DrawBackground, with the same 200-pixel spacing rule
        ' for labels.
        For Each day As cDay In Me.Days
            'This is the VB 6.0 way: .FillRectangle  &H8000000F, RGB(225, 225, 225), .Left, 5, .Width, .Top


            If iOldDayWidth < 40 Then       'When picture to small then dont display Bookings

                For HourNb As Integer = 0 To 23
                    Dim Hour As cHour = Me.Hours(HourNb + 1)
                    g.DrawLine(Pens.Red, day.Left + 2, Hour.Top, day.Left + day.Width - 4, Hour.Top)
                    Dim halfY As Integer = Hour.Top + Hour.Height / 2
                    g.DrawLine(Pens.LightGray, day.Left + 4, halfY, day.Left + day.Width - 8, halfY)
                    If day.Left - iOldDayLeft > 200 Then
                        If Int(HourNb / 2) = HourNb / 2 Then
                            Dim hBrush As New SolidBrush(Color.FromArgb(120, 120, 120))
                            Dim sngFontSize As Short = Hour.Height / 4
                            If sngFontSize < 7 Then
                                sngFontSize = sngFontSize * 3
                                If sngFontSize < 6 Then sngFontSize = 6
                                hBrush = New SolidBrush(Color.FromArgb(40, 40, 40))
                            End If
                            g.DrawString(HourNb.ToString & ":00", New Font("Arial", sngFontSize), hBrush, day.Left + 2, Hour.Top)
                        End If
                    End If
                Next
            End If


            If day.Left - iOldDayLeft > 200 Then
                iOldDayLeft = day.Left
            End If


            Dim WidthWorktimes As Integer = day.Width / Me.Persons.Count
            Dim DayRect As New Rectangle(day.Left, 0, day.Width, Me.Height)

            'Columns with Sections per Person
            For PersonNb As Integer = 0 To Me.Persons.Count - 1
                Dim Person As cPerson = Me.Persons.Item(PersonNb + 1)
                Dim PersonColRect2 = New Rectangle( _
                                day.Left + (PersonNb * WidthWorktimes) _
                                , 0 _
                                , WidthWorktimes _
                                , Me.Height)

                g.DrawRectangle(Pens.Red, PersonColRect2)

            Next
            g.DrawRectangle(Pens.Black, DayRect)

        Next

    End Sub

#End Region 'Drawing 'N Painting the Plan

#Region "Click -> Events"
    'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
    '   Send Events Procedures
    'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
    Friend Sub SendSelectionChanged(ByVal Day As Date, ByVal Hour As Integer, ByVal Minute As Integer, ByVal PersonNb As Integer, ByVal OnBackground As Boolean) Implements IPlanerView.SendSelectionChanged
        ' PersonNb is zero-based from PersonColFrom. Negative values raise no event, and the
        ' Collection index is 1-based, hence the +1.
        If PersonNb >= 0 Then
            Dim Person As cPerson = Me.Persons(PersonNb + 1)
            RaiseEvent SelectionChanged(Day, Hour, Minute, Person.DBObject, OnBackground)
        End If
    End Sub

#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposal runs once. The flag is set even when called with disposing False.
        If Not Me.disposedValue Then
            If disposing Then
                Logging.TraceInformation("Dispose c7days -->")
                ' Every cleanup step below continues after an error, so one failing Dispose does
                ' not leave the rest undone.
                On Error Resume Next
                If Me.Persons IsNot Nothing Then Me.Persons.Clear()
                If Me.Days IsNot Nothing Then Me.Days.Clear()
                If Me.Hours IsNot Nothing Then Me.Hours.Clear()
                Me.Persons = Nothing
                Me.Days = Nothing
                Me.Hours = Nothing
                If Not ToolTip Is Nothing Then ToolTip.Dispose() : ToolTip = Nothing
                If Me.grafx IsNot Nothing Then Me.grafx.Dispose()
                If Me.grafxHeader IsNot Nothing Then Me.grafxHeader.Dispose()
                If Me.grafxRow IsNot Nothing Then Me.grafxRow.Dispose()
                Me.grafx = Nothing
                Me.grafxHeader = Nothing
                Me.grafxRow = Nothing


                ' Only the panels created by this class are disposed. MainPanel came from the
                ' caller and is only released here.
                If Me.HeaderPanel IsNot Nothing Then Me.HeaderPanel.Dispose()
                If Me.RowPanel IsNot Nothing Then Me.RowPanel.Dispose()
                If Me.BackPanel IsNot Nothing Then Me.BackPanel.Dispose()
                Me.BackPanel = Nothing
                Me.MainPanel = Nothing
                Me.HeaderPanel = Nothing
                Me.RowPanel = Nothing

                Me.PersonsColumns.Clear()
                Me.PersonsColumns = Nothing

                If Not FrontPanelClass Is Nothing Then
                    If Not Me.FrontPanelClass.Cursor Is Nothing Then
                        ' The cursor reference is dropped before the front panel it draws on is
                        ' disposed.
                        Me.FrontPanelClass.Cursor = Nothing
                    End If
                    Me.FrontPanelClass.FrontPanel.Dispose()
                End If
                Me.FrontPanelClass = Nothing

                Me.TimerResize.Dispose()
                Me.TimerResize = Nothing


                Logging.TraceInformation("Dispose 7days Done")
            End If
        End If
        Me.disposedValue = True

    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' IPlanerView declares its own Dispose, so this forwards to the standard one.
    ''' </summary>
    Public Sub Dispose1() Implements IPlanerView.Dispose
        Me.Dispose()
    End Sub

#End Region

#Region "Appointment selection events"
    Public Sub SendAppointmentSelected(ByVal sender As Object, ByVal e As AppointmentSelectArgs) Implements IPlanerView.SendAppointmentSelected
        ' Lets the front panel and task objects raise this planner's AppointmentSelected event,
        ' which can only be raised from inside this class.
        RaiseEvent AppointmentSelected(sender, e)
    End Sub
#End Region

#Region "ContextMenuStrip"
    Private _TaskContextMenuStrip As ContextMenuStrip
    ''' <summary>
    ''' Assigned to every task label in RefreshTasks. A new strip affects only labels built by a
    ''' later refresh.
    ''' </summary>
    Public Property TaskContextMenuStrip() As ContextMenuStrip Implements IPlanerView.TaskContextMenuStrip
        Get
            Return _TaskContextMenuStrip
        End Get
        Set(ByVal value As ContextMenuStrip)
            _TaskContextMenuStrip = value
        End Set
    End Property
#End Region
End Class
End Namespace
