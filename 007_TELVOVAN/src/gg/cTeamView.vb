' Draws a team planner with one column per day and one row per person. It sits in three host
' panels: a scrolling day grid, a header strip and a column of row labels. SetDays and SetHours
' build the day and hour models. Refresh then has CalcWidth and CalcHeight lay out the geometry,
' paints the grid, header and labels into off-screen buffers, and the panels' Paint handlers copy
' those buffers to the screen. Appointments passed to AddTaskRange are sorted into cPersonColumn
' objects per day, person and order, and RefreshTasks turns each task into a Label on the front
' panel. SetDays must run before Refresh, because Refresh draws nothing while Days is Nothing.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace gg
Public Class cTeamView
    Implements IPlanerView
    Implements IDisposable

    ''' <summary>
    ''' Size of the buffers allocated at present. Refresh grows each one to 1.5 times the size
    ''' needed, so small increases reuse the same buffers, and resets both to 0 when allocation
    ''' fails, so the next Refresh tries again.
    ''' </summary>
    Dim MaxHeight As Integer = 0, MaxWidth As Integer = 0
    Public Event SelectionChanged As IPlanerView.SelectionChangedEventHandler Implements IPlanerView.SelectionChanged
    Public Event AppointmentSelected As IPlanerView.AppointmentSelectedEventHandler Implements IPlanerView.AppointmentSelected

    ''' <summary>
    ''' When set, Refresh first hands the stored appointment list back to AddTaskRange. CalcHeight
    ''' also reserves the 10-pixel separator whenever this is set.
    ''' </summary>
    Public ShowTaskList As Boolean
    ''' <summary>
    ''' Refresh sets both displayed sizes to the main panel's size minus 21 pixels before measuring.
    ''' </summary>
    Public DisplayedWidth As Integer
    Public DisplayedHeigth As Integer
    ''' <summary>
    ''' MinWidth is the smallest width of a full-weight day. MinHeigth is the smallest height of a
    ''' top-level person row.
    ''' </summary>
    Public MinWidth As Integer = 35
    Public MinHeigth As Integer = 40
    ''' <summary>
    ''' Fixed pixel heights of each person row inside an order and of each order's header band.
    ''' CalcHeight, RefreshTasks, DrawRow and DrawBackground all step through these same values, so
    ''' they must agree.
    ''' </summary>
    Private AuftragHeight As Integer = 25
    Private AuftragHeaderHeight As Integer = 25


    ''' <summary>
    ''' Fill colour that marks orders and persons with no appointments in the shown range.
    ''' </summary>
    Dim Color_NoAufträge As Color = Color.CornflowerBlue

    'Outputs
    Public Rows As List(Of cRow)
    ''' <summary>
    ''' Height and Width hold the total content size returned by CalcHeight and CalcWidth. Refresh
    ''' sizes the panels from them.
    ''' </summary>
    Public Height As Integer
    Public Width As Integer
    ''' <summary>
    ''' Height of each top-level person row, set by CalcHeight and capped at 150.
    ''' </summary>
    Public oneHeigth As Integer

    'Day Collection
    Public Days As Collection

    Public Hours As Collection
    'Persons Collection
    Public _Persons As New Collection
    'Notiz Collection
    Public _Aufträge As New Collection
    ''' <summary>
    ''' Cache of cPersonColumn objects, keyed by short date, person ID and order ID. PersonsColumn
    ''' creates entries on first use, and nothing here removes them before Dispose.
    ''' </summary>
    Public PersonsColumns As New Collection
    Public WithEvents MainPanel As Panel
    Public WithEvents BackPanel As Panel
    Public WithEvents HeaderPanel As Panel
    Public WithEvents RowPanel As Panel
    Public FrontPanelClass As cFrontPanel_TeamView

    ''' <summary>
    ''' Off-screen buffer for the day grid, sized MaxWidth by MaxHeight. BackPanel_Paint copies it
    ''' to the screen.
    ''' </summary>
    Dim grafx As BufferedGraphics
    Public ReadOnly Property Cursor As c_Cursor Implements IPlanerView.Cursor
        Get
            Return FrontPanelClass.Cursor
        End Get
    End Property

    Public _DoUpdade As Boolean
    Public Property DoUpdade() As Boolean Implements IPlanerView.DoUpdade
        Get
            Return Me._DoUpdade
        End Get
        Set(ByVal value As Boolean)
            Me._DoUpdade = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a new collection redraws nothing; Refresh has to be called afterwards.
    ''' </summary>
    Public Property Persons As Collection Implements IPlanerView.Persons
        Get
            Return _Persons
        End Get
        Set(value As Collection)
            Me._Persons = value
        End Set
    End Property

    Public Property Aufträge As Collection
        Get
            Return Me._Aufträge
        End Get
        Set(ByVal value As Collection)
            Me._Aufträge = value
        End Set

    End Property

    ''' <summary>
    ''' Looks an order up by its ID. Returns Nothing when the collection is Nothing or has no such
    ''' key, instead of throwing.
    ''' </summary>
    Default Public ReadOnly Property Auftrag(ByVal AuftragId As String) As cAuftrag
        Get
            If Me.Aufträge Is Nothing Then Return Nothing
            If Me.Aufträge.Contains(AuftragId) Then
                Return CType(Me.Aufträge(AuftragId), cAuftrag)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the cached column or creates and stores it. A top-level row uses an empty order ID, so
    ''' person "P7" gets the key "&lt;short date&gt; P7 " with a trailing space. The date part
    ''' follows the current culture's short date format.
    ''' </summary>
    Public ReadOnly Property PersonsColumn(ByVal DayDate As Date, ByVal PersonID As String, ByVal AuftragID As String) As cPersonColumn
        Get
            Dim Key As String = DayDate.ToShortDateString + " " + PersonID + " " + AuftragID
            If Me.PersonsColumns.Contains(Key) Then
                Return CType(Me.PersonsColumns(Key), cPersonColumn)
            Else
                Dim RC As New cPersonColumn(DayDate, PersonID, AuftragID)
                Me.PersonsColumns.Add(RC, Key)
                Return RC
            End If
        End Get
    End Property

    Public ReadOnly Property Day(ByVal DayDate As Date) As cDay
        Get
            If Me.Days Is Nothing Then Return Nothing
            ' The key is the long date string, the same key SetDays uses when adding the day.
            If Me.Days.Contains(DayDate.ToLongDateString) Then
                Return CType(Me.Days(DayDate.ToLongDateString), cDay)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Hour(ByVal HourNr As Integer) As cHour Implements IPlanerView.Hour
        Get
            ' The hour number becomes a string key, matching the integer key SetHours passed to
            ' Collection.Add. Numbers outside 0–23 return Nothing.
            Dim Key As String = HourNr
            If Me.Hours Is Nothing Then Return Nothing
            If Me.Hours.Contains(Key) Then
                Return CType(Me.Hours(Key), cHour)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Clears the front panel and rebuilds Days from scratch. Saturday gets weight 0.4 and Sunday
    ''' 0.3; other days keep cDay's own WidthFactor. Nothing is redrawn until Refresh is called.
    ''' </summary>
    Public Sub SetDays(ByVal StartDay As Date, ByVal Count As Integer) Implements IPlanerView.SetDays
        Me.FrontPanelClass.NewFrontPanel()
        Me.Days = New Collection
        For Offset As Integer = 0 To Count - 1
            Dim SDay As Date = StartDay.AddDays(Offset)
            Dim RC As New cDay(SDay)
            If SDay.DayOfWeek = DayOfWeek.Saturday Then
                RC.WidthFactor = 0.4
            ElseIf SDay.DayOfWeek = DayOfWeek.Sunday Then
                RC.WidthFactor = 0.3
            End If
            Me.Days.Add(RC, SDay.ToLongDateString)
        Next
    End Sub

    ''' <summary>
    ''' Builds 24 hours. Hours 0–7 and 18–23 are narrowed to weight 0.1, so working hours fill most
    ''' of a day. CalcWidth divides by the sum of the weights, so the hours always span exactly one
    ''' full-weight day.
    ''' </summary>
    Public Sub SetHours()
        Me.Hours = New Collection
        For Offset As Integer = 0 To 23
            Dim RC As New cHour(Offset)
            If Offset < 8 Then
                RC.WidthFactor = 0.1
            ElseIf Offset > 17 Then
                RC.WidthFactor = 0.1
            End If
            Hours.Add(RC, Offset)
        Next
    End Sub

    Public Sub SelectFront()
        Me.FrontPanelClass.FrontPanel.Select()
    End Sub

    ''' <summary>
    ''' Rebuilds Rows in drawing order: one row of oneHeigth per person, the 10-pixel separator,
    ''' then for each order a header band and a row for each of its persons. Example:
    ''' DisplayedHeigth 600, one order with 2 persons (order space 2*25+25=75), 4 persons.
    ''' (600-75)/4 is not below 40, so oneHeigth = (600-75-30)/4 = 123.75, stored as 124. The
    ''' function returns 4*124+10+25+50 = 581.
    ''' </summary>
    Public Function CalcHeight() As Integer
        Me.Rows = New List(Of cRow)
        Dim Count As Single = Persons.Count
        Dim AufträgeCount As Single = 0
        For Each Auftrag1 As cAuftrag In Aufträge
            AufträgeCount += Auftrag1.Persons.Count * AuftragHeight + AuftragHeaderHeight
        Next

        ' The floor test does not subtract the 30 pixels that the assigned value does.
        If (DisplayedHeigth - AufträgeCount) / Count < MinHeigth Then
            oneHeigth = MinHeigth
        Else
            If Count > 0 Then oneHeigth = (DisplayedHeigth - AufträgeCount - 30) / Count
        End If

        If oneHeigth > 150 Then
            oneHeigth = 150
        End If

        Dim Position As Integer = 0
        For Each Person1 As cPerson In Persons
            Me.Rows.Add(New cRow(Position, oneHeigth, Person1, Nothing))
            Position += oneHeigth
        Next
        ' The 10-pixel separator is always drawn, so it takes its room once orders follow it.
        If ShowTaskList OrElse Aufträge.Count > 0 Then Position += 10

        For Each Auftrag1 As cAuftrag In Aufträge
            Position += AuftragHeaderHeight
            For Each Person1 As cPerson In Auftrag1.Persons
                Rows.Add(New cRow(Position, AuftragHeight, Person1, Auftrag1))
                Position += AuftragHeight
            Next
        Next

        Return Position
    End Function

    ''' <summary>
    ''' Sums the day weights and sets WidthDay, the width of a weight-1 day, floored at MinWidth.
    ''' Each day gets Width = weight × WidthDay and a Left that leaves a 1-pixel gap after the
    ''' previous day. Example: five weight-1 weekdays plus Saturday and Sunday sum to 5.7. A
    ''' DisplayedWidth of 1140 gives WidthDay 200, Saturday 80 and Sunday 60.
    ''' </summary>
    Public Function CalcWidth() As Integer
        Dim Count As Single = 0
        For Each Day1 As cDay In Days
            Count = Count + Day1.WidthFactor
        Next

        Dim WidthDay As Single
        If (DisplayedWidth / (Count * 1.0)) < MinWidth Then
            WidthDay = MinWidth
        Else
            WidthDay = DisplayedWidth / Count
        End If

        Dim Position As Integer = 0
        For Each Day1 As cDay In Days
            Day1.Width = (Day1.WidthFactor * WidthDay * 1.0)
            Day1.Left = Position
            Position = Position + (Day1.Width + 1)
        Next

        Dim Count1 As Double = 0
        ' Hours are laid out across WidthDay, in the coordinates of a full-weight day.
        ' RefreshTasks multiplies these x values by a day's WidthFactor and TimeFrom divides by
        ' it.
        For Each Hour1 As cHour In Hours
            Count1 = Count1 + Hour1.WidthFactor
        Next

        Dim Position1 As Double = 0
        For i = 0 To 23
            Dim Hour1 As cHour = Me.Hour(i)
            Hour1.Left = Position1
            Hour1.Width = (WidthDay * Hour1.WidthFactor) / Count1
            Position1 = Position1 + Hour1.Width
            Hour1 = Nothing
        Next

        ' The narrower a full-weight day, the larger the minute value handed to FrontPanelClass:
        ' under 40 px gives 120, under 80 px gives 60, otherwise 30.
        If WidthDay < 40 Then
            FrontPanelClass.RoundFactor_Minute = 120
        ElseIf WidthDay < 80 Then
            FrontPanelClass.RoundFactor_Minute = 60
        Else
            FrontPanelClass.RoundFactor_Minute = 30
        End If

        ' Total weighted width. The 1-pixel gaps between days are not included.
        Return WidthDay * Count
    End Function

    ''' <summary>
    ''' Clears the three host panels and puts this class's own HeaderPanel, RowPanel and BackPanel
    ''' into them, so earlier content is dropped. Hours are built here. Days are not, so SetDays
    ''' must follow before anything is drawn.
    ''' </summary>
    Sub New(ByVal MainPanel As Panel, ByVal PanelHeader As Panel, ByVal PanelRow As Panel, ByVal ShowTaskList As Boolean)
        Me.MainPanel = MainPanel
        Me.ShowTaskList = ShowTaskList

        'CREATE HEADER PANEL
        Me.HeaderPanel = New Panel
        Me.HeaderPanel.Name = "HeaderPanel"
        Me.HeaderPanel.Size = PanelHeader.Size
        PanelHeader.Controls.Clear()
        PanelHeader.Controls.Add(Me.HeaderPanel)

        'CREATE ROW PANEL
        Me.RowPanel = New Panel
        Me.RowPanel.Name = "RowPanel"
        Me.RowPanel.Size = PanelRow.Size
        PanelRow.Controls.Clear()
        PanelRow.Controls.Add(Me.RowPanel)

        SetHours()
        Me.BackPanel = New Panel
        Me.BackPanel.Name = "BackPanel"
        Me.MainPanel.Controls.Clear()
        Me.MainPanel.Controls.Add(Me.BackPanel)

        Me.FrontPanelClass = New cFrontPanel_TeamView(Me, Me.BackPanel)

    End Sub

    ''' <summary>
    ''' IsPainted enables the resize timer only after a complete paint. IsRefreshing stops a nested
    ''' Refresh from starting while one is running.
    ''' </summary>
    Dim IsPainted As Boolean
    Dim IsRefreshing As Boolean = False

    Public Sub Refresh() Implements IPlanerView.Refresh
        If IsRefreshing Then Exit Sub
        IsRefreshing = True
        ' Stops any pending resize tick so it cannot start a second refresh right after this one.
        Me.TimerResize.Stop()
        Try
            If ShowTaskList Then
                RefreshAuftragsList()
                AddTaskRange(_Tasks)
            End If

            ' With no persons and no orders there is nothing to lay out, so the existing buffers
            ' stay as they are.
            If Me.Persons.Count = 0 And Me.Aufträge.Count = 0 Then
                IsRefreshing = False
                Exit Sub
            End If

            If Me.Days Is Nothing Then
                IsRefreshing = False
                Exit Sub
            End If

            IsPainted = False

            Me.DisplayedHeigth = Me.MainPanel.Height - 21
            Me.DisplayedWidth = Me.MainPanel.Width - 21

            ' Width must be computed before CalcHeight, and both before the buffers are sized,
            ' because the buffer size depends on both.
            Me.Width = CalcWidth()

            'Calc Persons Height
            Me.Height = CalcHeight()

            ' Reallocates only when the content outgrows the buffers or none exist yet. Example: a
            ' first Height of 581 sets MaxHeight to 871, so a later Height of 700 reuses the same
            ' buffer.
            If Me.MaxHeight < Me.Height Or Me.MaxWidth < Me.Width Or Me.grafx Is Nothing Then
                If Me.Height > Me.MaxHeight Then
                    Me.MaxHeight = Me.Height * 1.5
                End If
                If Me.Width > Me.MaxWidth Then
                    Me.MaxWidth = Me.Width * 1.5
                End If

                Dim ByteSize As Integer = (MaxHeight * MaxWidth)
                Dim MB As Double = ByteSize / 1024 ^ 2

                ' The shared buffer context must allow at least the new size before Allocate is
                ' asked for it.
                If context.MaximumBuffer.Height < Me.MaxHeight Or
                    context.MaximumBuffer.Width < Me.MaxWidth Then

                    context.MaximumBuffer = New Size(Me.MaxWidth, Me.MaxHeight)
                End If
                ' Old buffers are disposed before new ones are allocated. The header buffer is 100
                ' px tall and the row buffer 100 px wide, matching the two strips. On failure both
                ' sizes go back to 0, so the next Refresh tries again.
                Try
                    If grafx IsNot Nothing Then grafx.Dispose()
                    If grafxHeader IsNot Nothing Then grafxHeader.Dispose()
                    If grafxRow IsNot Nothing Then grafxRow.Dispose()
                    Using gMain As Graphics = Me.MainPanel.CreateGraphics, gHeader As Graphics = Me.HeaderPanel.CreateGraphics, gRow As Graphics = Me.RowPanel.CreateGraphics
                        grafx = context.Allocate(gMain, New Rectangle(0, 0, MaxWidth, MaxHeight))
                        grafxHeader = context.Allocate(gHeader, New Rectangle(0, 0, MaxWidth, 100))
                        grafxRow = context.Allocate(gRow, New Rectangle(0, 0, 100, MaxHeight))
                    End Using
                Catch ex As Exception
                    SyteTra.Logging.TraceError(ex)
                    MaxWidth = 0
                    MaxHeight = 0
                End Try

            End If
            ' Stops here only when no buffer was ever allocated.
            If grafx Is Nothing Then
                IsRefreshing = False
                Exit Sub
            End If
            ' The order matters: clear the task labels, repaint the three buffers, size the panels
            ' to the content plus 1, refresh the panels so their Paint handlers copy the new
            ' buffers, and rebuild the task labels last on the cleared front panel.
            Me.FrontPanelClass.NewFrontPanel()
            DrawBackground(grafx.Graphics)
            DrawHeader(Me.grafxHeader.Graphics)
            DrawRow(Me.grafxRow.Graphics)
            BackPanel.Width = Width + 1
            BackPanel.Height = Height + 1
            HeaderPanel.Width = Width + 1
            RowPanel.Height = Height + 1
            ' Restores the cursor when a resize has flagged it with SelectCursor.
            If Me.Cursor IsNot Nothing AndAlso Me.Cursor.SelectCursor Then Me.Cursor.SetCursor()
            BackPanel.Refresh()
            HeaderPanel.Refresh()
            RowPanel.Refresh()
            RefreshTasks()

            Me.IsPainted = True
        Catch ex As Exception
            SyteTra.Logging.TraceError(ex)
        End Try
        ' Drops any tick that was queued while drawing.
        Me.TimerResize.Stop()
        IsRefreshing = False
    End Sub

    ''' <summary>
    ''' Debounces resizing: each size change sets a 200 ms interval and starts the timer, and only
    ''' the tick calls Refresh.
    ''' </summary>
    Private WithEvents TimerResize As New Timer
    Private Sub MainPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainPanel.SizeChanged
        ' Before the first complete paint, size changes are ignored.
        If IsPainted Then
            If Me.Cursor IsNot Nothing Then Me.Cursor.SelectCursor = True
            TimerResize.Interval = 200
            TimerResize.Start()
        End If
    End Sub

    ''' <summary>
    ''' When BackPanel moves inside the main panel during scrolling, the header follows it sideways
    ''' and the row labels follow it up and down, so they stay lined up with the grid.
    ''' </summary>
    Private Sub BackPanel_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackPanel.LocationChanged
        HeaderPanel.Left = BackPanel.Left
        RowPanel.Top = BackPanel.Top
    End Sub

    Private Sub BackPanel_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles BackPanel.MouseWheel
        SyteTra.Logging.WriteLine("pan1 MW")
    End Sub

    Dim grafxRow As BufferedGraphics
    ''' <summary>
    ''' The Paint handlers only copy buffers. What they show changes only when Refresh redraws the
    ''' buffers.
    ''' </summary>
    Private Sub RowPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles RowPanel.Paint
        Try
            If grafxRow IsNot Nothing Then If grafxRow.Graphics IsNot Nothing Then grafxRow.Render(e.Graphics)
        Catch ex As Exception
            SyteTra.Logging.TraceError(ex)
        End Try

    End Sub
    Dim grafxHeader As BufferedGraphics
    Private Sub HeaderPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles HeaderPanel.Paint
        Try
            If grafxHeader IsNot Nothing Then If grafxHeader.Graphics IsNot Nothing Then grafxHeader.Render(e.Graphics)
        Catch ex As Exception
            SyteTra.Logging.TraceError(ex)
        End Try

    End Sub
    Private Sub BackPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles BackPanel.Paint
        Try
            If grafx IsNot Nothing Then If grafx.Graphics IsNot Nothing Then grafx.Render(e.Graphics)
        Catch ex As Exception
            SyteTra.Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub TimerResize_Tick(sender As System.Object, e As System.EventArgs) Handles TimerResize.Tick
        ' Stopping before Refresh makes each tick cause exactly one refresh.
        TimerResize.Stop()
        Me.Refresh()
        TimerResize.Stop()
    End Sub

    ''' <summary>
    ''' Converts a grid x into hour and minute. x becomes an offset inside the day, and dividing by
    ''' the day's weight brings it into the full-weight coordinates the hours use. Example: an hour
    ''' with Left 100 and Width 20, and a scaled offset of 110, gives (10/20)*60 = 30 minutes.
    ''' Outside every day, or past the last hour, the result stays 23:59.
    ''' </summary>
    Public ReadOnly Property TimeFrom(ByVal X As Integer) As Date Implements IPlanerView.TimeFrom
        Get
            Dim Hour1 As Integer = 23
            Dim Minutes As Integer = 59
            Dim Day1 As cDay = Me.DayFrom(X)
            Dim RelX As Double = X
            If Day1 IsNot Nothing Then
                RelX = X - Day1.Left
                RelX = RelX / Day1.WidthFactor
                For Each Hour2 As cHour In Me.Hours
                    Try
                        If RelX >= Hour2.Left And RelX <= Hour2.Left + Hour2.Width Then
                            Hour1 = Hour2.Hour
                            If Hour2.Width > 0 Then
                                ' A point on the hour's right edge would round to 60, so it is
                                ' held at 59.
                                Minutes = CInt((RelX - Hour2.Left) / Hour2.Width * 60)
                                If Minutes > 59 Then Minutes = 59
                            Else
                                Minutes = 0
                            End If
                            Exit For
                        End If
                    Catch ex As Exception
                        SyteTra.Logging.TraceWarning(ex)
                    End Try
                Next
            End If
            Return Hour1.ToString & ":" & Minutes.ToString
        End Get
    End Property

    ''' <summary>
    ''' Linear search with both edges inclusive. Returns Nothing when x lies outside every day.
    ''' </summary>
    Public ReadOnly Property DayFrom(ByVal X As Integer) As cDay Implements IPlanerView.DayFrom
        Get
            For Each Day2 As cDay In Me.Days
                If X >= Day2.Left And X <= Day2.Left + Day2.Width Then
                    Return Day2
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property RowFrom(ByVal y As Integer) As cRow
        Get
            If Me.Rows Is Nothing Then Return Nothing
            For Each Row1 As cRow In Me.Rows
                ' Rows touch, so a y on a shared edge belongs to the upper row. Most of the
                ' separator and of each order header band belongs to no row.
                If y >= Row1.Top And y <= Row1.Top + Row1.Heigth Then Return Row1
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The last list given to AddTaskRange, so Refresh can apply it again.
    ''' </summary>
    Private _Tasks() As TELVOVAN.PL.Appointment

    Public Sub RefreshAuftragsList()

    End Sub

    ''' <summary>
    ''' Puts each appointment into the person row of every day it spans, as c7Days does. The
    ''' list is kept, because Refresh hands it in again in the order view.
    ''' </summary>
    Public Sub AddTaskRange(Tasks() As TELVOVAN.PL.Appointment) Implements IPlanerView.AddTaskRange
        ' Leaves early without storing the list while Days is Nothing.
        If Tasks Is Nothing OrElse Me.Days Is Nothing Then Exit Sub
        _Tasks = Tasks
        Try
            For Each Day1 As cDay In Me.Days
                For Each Person1 As cPerson In Me.Persons
                    ' Only the top-level columns (empty order ID) are emptied. Order columns keep
                    ' their contents.
                    Me.PersonsColumn(Day1.DayDate, Person1.ID, "").ResetColumn()
                Next
            Next
            For Each Appointment1 As TELVOVAN.PL.Appointment In Tasks
                If Appointment1.ShowInPlaner Then
                    ' One column for each calendar date the appointment touches. Example: start
                    ' Monday 22:00, end Wednesday 01:00 gives a difference of 2 days, so Idx runs
                    ' 0 to 2 and three columns are filled. The column key uses only the date, so
                    ' the start time-of-day does not matter.
                    For Idx As Integer = 0 To Appointment1.EndDate.Date.Subtract(Appointment1.StartDate.Date).Days
                        Me.PersonsColumn(Appointment1.StartDate.AddDays(Idx), Appointment1.Personal_Key, "").AddAppointment(Appointment1)
                    Next
                End If
            Next
        Catch ex As Exception
            SyteTra.Logging.TraceError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' For each day, walks rows in the same order as CalcHeight, with HeaderOffsetCount as the
    ''' running y. Person rows come first, then the 10-pixel separator, then each order's header and
    ''' its person rows. Columns not yet calculated are reorganised first so PosNb and MaxCount are
    ''' set.
    ''' </summary>
    Public Sub RefreshTasks()
        Me.FrontPanelClass.NewFrontPanel()
        For Each Day1 As cDay In Me.Days
            Dim PersonsCount As Integer = 0
            Dim HeaderOffsetCount As Integer = 0

            'PERSONS
            For Each Person1 As cPerson In Me.Persons
                Dim PC As cPersonColumn = Me.PersonsColumn(Day1.DayDate, Person1.ID, "")
                If PC.IsCalculated = False Then
                    PC.ReorganizeTasks()
                End If
                Dim T_Height As Integer = oneHeigth
                For Each Task1 As cTask In PC.Tasks
                    Try
                        Task1.MainClass = Me
                        Dim LL As New Windows.Forms.Label
                        ' HourX gives x in full-weight coordinates; multiplying by the day's
                        ' weight scales it to this day, and Day1.Left is added afterwards.
                        Dim Position As Integer = Me.HourX(Task1.TaskBegin) * Day1.WidthFactor
                        Dim ShownEnd As DateTime = Task1.TaskEnde
                        ' Short appointments are drawn as 15 minutes long, and the label width is
                        ' floored at 4 px, so even a zero-length appointment stays visible.
                        If ShownEnd.Subtract(Task1.TaskBegin).TotalMinutes < 15 Then
                            ShownEnd = Task1.TaskBegin.AddMinutes(15)
                        End If

                        LL.Width = (Me.HourX(ShownEnd) * Day1.WidthFactor) - Position
                        If LL.Width < 4 Then LL.Width = 4
                        ' Overlapping tasks share the row in MaxCount lanes, with PosNb counted
                        ' from 1. Example: row height 124, MaxCount 2, PosNb 2. The lane offset is
                        ' (124-4)/2 = 60, so the label sits 62 px below the row top and is 124/2-8
                        ' = 54 px tall.
                        LL.Top = HeaderOffsetCount + ((Task1.PosNb - 1) * ((T_Height - 4) / Task1.MaxCount)) + 2

                        If Task1.MaxCount > 0 Then
                            LL.Height = (T_Height / Task1.MaxCount) - 8
                        Else
                            LL.Height = 10
                        End If
                        LL.Left = Position + Day1.Left
                        ' The task keeps its label so it can reach the control later.
                        Task1.Control = LL
                        FrontPanelClass.FrontPanel.Controls.Add(LL)
                    Catch ex As Exception
                        SyteTra.Logging.TraceError("Error in 7days ", ex)
                    End Try
                Next
                PersonsCount += 1
                HeaderOffsetCount += oneHeigth
            Next

            ' Skips the separator, keeping y in step with CalcHeight.
            HeaderOffsetCount += 10

            ' Order rows use the same lane layout, with the fixed AuftragHeight.
            For Each Auftrag1 As cAuftrag In Aufträge
                HeaderOffsetCount += AuftragHeaderHeight

                'PERSONS
                For Each Person1 As cPerson In Auftrag1.Persons
                    Dim PC As cPersonColumn = Me.PersonsColumn(Day1.DayDate, Person1.ID, Auftrag1.ID)
                    If PC.IsCalculated = False Then
                        PC.ReorganizeTasks()
                    End If
                    Dim T_Height As Integer = AuftragHeight
                    For Each Task1 As cTask In PC.Tasks
                        Try
                            Task1.MainClass = Me
                            Dim LL As New Windows.Forms.Label
                            Dim Position As Integer = Me.HourX(Task1.TaskBegin) * Day1.WidthFactor
                            Dim ShownEnd As DateTime = Task1.TaskEnde
                            If ShownEnd.Subtract(Task1.TaskBegin).TotalMinutes < 15 Then
                                ShownEnd = Task1.TaskBegin.AddMinutes(15)
                            End If

                            LL.Width = (Me.HourX(ShownEnd) * Day1.WidthFactor) - Position
                            If LL.Width < 4 Then LL.Width = 4
                            LL.Top = HeaderOffsetCount + ((Task1.PosNb - 1) * ((T_Height - 4) / Task1.MaxCount)) + 2

                            If Task1.MaxCount > 0 Then
                                LL.Height = (T_Height / Task1.MaxCount) - 8
                            Else
                                LL.Height = 10
                            End If
                            LL.Left = Position + Day1.Left
                            Task1.Control = LL
                            FrontPanelClass.FrontPanel.Controls.Add(LL)
                        Catch ex As Exception
                            SyteTra.Logging.TraceError("Error in 7days ", ex)
                        End Try
                    Next
                    PersonsCount += 1
                    HeaderOffsetCount += AuftragHeight
                Next
            Next
        Next
        ' Shows the front panel only after every label has been added.
        Me.FrontPanelClass.FrontPanelShow()
    End Sub

    ReadOnly Property HourY(ByVal Time As DateTime) As Integer
        Get
            Dim Hour1 As cHour = Me.Hour(Time.Hour)
            ' Works like HourX but uses the hour's Top and Height.
            Dim RC As Integer = Hour1.Top + (Hour1.Height / 60 * Time.Minute)
            Return RC
        End Get
    End Property
    ReadOnly Property HourX(ByVal Time As DateTime) As Integer
        Get
            Dim Hour1 As cHour = Me.Hour(Time.Hour)
            ' Seconds are ignored. Example: an hour with Left 100 and Width 20 puts 08:30 at x =
            ' 110. Any DateTime hour is 0–23, so the lookup always finds an hour.
            Dim RC As Integer = Hour1.Left + (Hour1.Width / 60 * Time.Minute)
            Return RC
        End Get
    End Property
    ''' <summary>
    ''' Splits the day's width evenly among all persons and returns the left edge of the matching
    ''' person's slice, using a 0-based index. Example: a 200 px day, 4 persons, the third person
    ''' gives Left+100.
    ''' </summary>
    ReadOnly Property PersonX(ByVal DayDate As Date, ByVal PersonID As String) As Integer
        Get
            Dim Day1 As cDay = Me.Day(DayDate)
            Dim Nb As Integer
            Dim Person1 As cPerson = Nothing
            For Each Person2 As cPerson In Me.Persons
                If Person2.ID = PersonID Then
                    Person1 = Person2
                    Exit For
                End If
                Nb += 1
            Next
            If Person1 IsNot Nothing Then
                Return Day1.Left + ((Day1.Width / (Me.Persons.Count()) * Nb))
            End If
        End Get
    End Property

    Private Sub DrawRow(ByVal g As Graphics)
        ' From here on, a failing drawing call skips to the next statement instead of leaving the
        ' method.
        On Error Resume Next

        Dim SF As New StringFormat(StringFormatFlags.NoWrap)
        SF.Alignment = StringAlignment.Center
        SF.LineAlignment = StringAlignment.Far
        Dim SF1 As New StringFormat

        SF1.Alignment = StringAlignment.Center
        SF1.LineAlignment = StringAlignment.Near
        Dim F As New Font("Arial", 10, FontStyle.Bold)
        Dim B As New SolidBrush(Color.Black)
        Dim Pos As Integer = 0

        ' Draws 35-px label boxes in the same vertical order as CalcHeight. Persons with a
        ' DBObject show its matchcode at the top of the box. When a row is taller than 60 px, the
        ' name is also drawn at the bottom of a box that starts 20 px lower and is 20 px shorter.
        For Each Person1 As cPerson In Me.Persons
            Dim R1 As New Rectangle(2, Pos, 35, oneHeigth - 1)
            Dim Lgb1 As New LinearGradientBrush(R1, Color.White, Color.LightGray, LinearGradientMode.ForwardDiagonal)

            g.FillRectangle(Lgb1, R1)
            Dim BR As New SolidBrush(Color.FromArgb(220, Person1.Color))
            g.DrawRectangle(Pens.Red, R1)
            If Person1.DBObject Is Nothing Then
                g.DrawString(Person1.Name, F, B, R1, SF)
            Else
                g.DrawString(Person1.DBObject.matchcode, F, B, R1, SF1)
                If oneHeigth > 60 Then
                    R1.Offset(0, 10)
                    R1.Inflate(0, -10)
                    g.DrawString(Person1.Name, F, B, R1, SF)
                End If
            End If

            Pos += oneHeigth
        Next

        ' Matches the 10 px that CalcHeight reserves.
        g.FillRectangle(Brushes.DimGray, 0, Pos, Me.Width, 10)
        Pos += 10

        SF1 = New StringFormat
        SF1.Alignment = StringAlignment.Center
        SF1.LineAlignment = StringAlignment.Near

        For Each Auftrag1 As cAuftrag In Me.Aufträge
            Dim R1 As New Rectangle(2, Pos, 35, AuftragHeaderHeight)
            Dim Lgb1 As New LinearGradientBrush(R1, Color.White, Color.FromArgb(190, 190, 190), LinearGradientMode.Vertical)
            g.FillRectangle(Lgb1, R1)
            g.DrawRectangle(Pens.Black, R1)
            ' An order with no persons gets a coloured box in its header label.
            If Auftrag1.Persons.Count = 0 Then
                Dim BR As New SolidBrush(Color_NoAufträge)
                Dim R2 As New Rectangle(5, Pos + 3, 29, AuftragHeaderHeight - 6)
                g.FillRectangle(BR, R2)

            End If
            Pos += AuftragHeaderHeight
            For Each Person1 As cPerson In Auftrag1.Persons
                Dim R2 As New Rectangle(2, Pos, 35, AuftragHeight - 1)
                Dim gc As Color = Color_NoAufträge
                ' A person with appointments gets a plain white box; otherwise the gradient runs
                ' to the no-appointments colour.
                If Person1.NbOfAufträge > 0 Then gc = Color.White
                Dim Lgb2 As New LinearGradientBrush(R2, Color.White, gc, LinearGradientMode.ForwardDiagonal)
                g.FillRectangle(Lgb2, R2)
                Dim BR As New SolidBrush(Color.FromArgb(220, Person1.Color))
                If Person1.DBObject Is Nothing Then
                    g.DrawString(Person1.Name, F, B, R2, SF)
                Else
                    g.DrawString(Person1.DBObject.matchcode, F, B, R2, SF1)
                End If
                g.DrawRectangle(Pens.Red, R2)
                Pos += AuftragHeight
            Next
        Next
    End Sub

    ''' <summary>
    ''' Draws two bands of half U each. The top band holds week spans: KwDay marks where the current
    ''' week began. On a Sunday, or on the last day, a box from KwDay to the end of that day is
    ''' drawn with the week number and year, and KwDay moves to the next day. Example: a
    ''' Thursday–Wednesday range gives one span Thursday–Sunday and one Monday–Wednesday.
    ''' </summary>
    Private Sub DrawHeader(ByVal g As Graphics)

        Dim U As Integer = 35
        Dim SF As New StringFormat(StringFormatFlags.NoWrap)
        SF.Alignment = StringAlignment.Center
        Dim B As New SolidBrush(Color.Black)
        Dim KwDay As cDay = Days(1)
        Dim LastDay As cDay = Days(Days.Count)
        ' 1-based position of Day1 in Days, used to find the day after it.
        Dim idx As Integer = 1

        For Each Day1 As cDay In Days
            Dim F1 As New Font("Arial", 10, FontStyle.Bold)

            If Day1.DayDate.DayOfWeek = DayOfWeek.Sunday Or Day1 Is LastDay Then
                Dim KW As New Rectangle(KwDay.Left, 0, Day1.Left - KwDay.Left + Day1.Width, U / 2)
                Dim Lgb2 As New LinearGradientBrush(KW, Color.White, Color.Gray, LinearGradientMode.ForwardDiagonal)
                g.FillRectangle(Lgb2, KW)
                g.DrawRectangle(Pens.Black, KW)
                g.DrawString("Kalenderwoche " & SyteTra.DateTime_Functions.GetKW(Day1.DayDate) & " / " & Day1.DayDate.Year, F1, B, KW, SF)
                If idx < Days.Count Then KwDay = Days(idx + 1)
            End If
            idx += 1
            Dim d_width As Integer = Day1.Width
            Dim R As New Rectangle(Day1.Left, U / 2, Day1.Width, U / 2)
            Dim C As Color = Color.LightGray
            ' Today is always orange, even at a weekend.
            If Day1.DayDate <> Today Then
                If Day1.DayDate.DayOfWeek = DayOfWeek.Sunday Then C = Color.DarkRed
                If Day1.DayDate.DayOfWeek = DayOfWeek.Saturday Then C = Color.DimGray
            Else
                C = Color.Orange
            End If


            Dim Lgb1 As New LinearGradientBrush(R, Color.White, C, LinearGradientMode.ForwardDiagonal)
            ' Gradient fills are skipped on screens with fewer than 16 bits per pixel.
            If My.Computer.Screen.BitsPerPixel >= 16 Then
                g.FillRectangle(Lgb1, R)
            End If
            Dim DayLabel As String

            Dim width_ As Integer = R.Width


            ' Picks the label format from the day's width. Example: an 80 px Saturday falls in the
            ' 60–139 range and gets "ddd dd.MM"; under 45 px the font also shrinks to 8 pt.
            If width_ < 45 Then
                F1 = New Font("Arial", 8, FontStyle.Regular)
                DayLabel = Format(Day1.DayDate, "dd.MM")
            ElseIf width_ < 60 Then
                DayLabel = Format(Day1.DayDate, "dd.MM")
            ElseIf width_ < 140 Then
                DayLabel = Format(Day1.DayDate, "ddd dd.MM")
            ElseIf width_ < 350 Then
                DayLabel = Format(Day1.DayDate, "dddd d.MMMM ")
            Else

                DayLabel = Format(Day1.DayDate, "dddd d.MMMM yyyy")
            End If
            g.DrawString(DayLabel, F1, B, R, SF)

            g.DrawRectangle(Pens.Black, R)

        Next


    End Sub

    ''' <summary>
    ''' Paints each day's rectangles in CalcHeight's order, with a gradient towards the weekend
    ''' colour. Order header bands are drawn only while painting KwDay, which here stays the first
    ''' day. They span from that day's left edge to the right edge of the last day. When no person
    ''' of the order has any appointment, a notice box is added near the right end.
    ''' </summary>
    Private Sub DrawBackground(ByVal g As Graphics)
        On Error Resume Next

        Dim SF1 As New StringFormat

        SF1.Alignment = StringAlignment.Center
        SF1.LineAlignment = StringAlignment.Center

        Dim SF2 As New StringFormat

        SF2.Alignment = StringAlignment.Near
        SF2.LineAlignment = StringAlignment.Far


        Dim SF As New StringFormat(StringFormatFlags.NoWrap)
        SF.Alignment = StringAlignment.Center
        SF.LineAlignment = StringAlignment.Center

        Dim F As New Font("Arial", 10, FontStyle.Bold)
        Dim F1 As New Font("Arial", 9, FontStyle.Bold)

        Dim B As New SolidBrush(Color.Black)

        Dim KwDay As cDay = Days(1)
        Dim LastDay As cDay = Days(Days.Count)


        For Each Day1 As cDay In Days
            Dim Pos As Integer = 0
            Dim C As Color = Color.LightGray

            If Day1.DayDate.DayOfWeek = DayOfWeek.Sunday Then C = Color.DarkRed
            If Day1.DayDate.DayOfWeek = DayOfWeek.Saturday Then C = Color.DimGray


            For Each Person1 As cPerson In Me.Persons
                Dim R1 As New Rectangle(Day1.Left, Pos, Day1.Width, oneHeigth - 1)
                Dim Lgb1 As New LinearGradientBrush(R1, Color.White, C, LinearGradientMode.ForwardDiagonal)
                g.FillRectangle(Lgb1, R1)
                Dim BR As New SolidBrush(Color.FromArgb(220, Person1.Color))
                g.DrawRectangle(Pens.Red, R1)
                Pos += oneHeigth
            Next

            ' This separator spans the whole grid and is drawn again for each day.
            g.FillRectangle(Brushes.DimGray, 0, Pos, Me.Width, 10)
            Pos += 10


            For Each Auftrag1 As cAuftrag In Me.Aufträge
                Dim ANb As Integer = 0

                For Each Person1 As cPerson In Auftrag1.Persons
                    ' Sums the appointment counts of the order's persons. Zero means the whole
                    ' order has no appointments in the range.
                    ANb += Person1.NbOfAufträge
                Next

                If Day1 Is KwDay Then
                    Dim R1 As New Rectangle(KwDay.Left, Pos, LastDay.Left + LastDay.Width, AuftragHeaderHeight)
                    Dim Lgb1 As New LinearGradientBrush(R1, Color.White, Color.FromArgb(190, 190, 190), LinearGradientMode.Vertical)
                    g.FillRectangle(Lgb1, R1)
                    g.DrawRectangle(Pens.Black, R1)
                    g.DrawLine(Pens.Black, KwDay.Left, Pos + 1, LastDay.Left + LastDay.Width, Pos + 1)
                    g.DrawString(" " & Auftrag1.AuftragName, F, B, R1, SF2)

                    If ANb = 0 Then
                        Dim BR As New SolidBrush(Color_NoAufträge)
                        Dim R2 As New Rectangle(LastDay.Left + LastDay.Width - 293, Pos + 3, 220, AuftragHeaderHeight - 6)
                        g.FillRectangle(BR, R2)
                        g.DrawString("keine Temine in diesem Zeitraum!", F1, Brushes.Black, R2, SF)
                    End If
                End If
                Pos += AuftragHeaderHeight
                For Each Person1 As cPerson In Auftrag1.Persons
                    Dim R1 As New Rectangle(Day1.Left, Pos, Day1.Width, AuftragHeight - 1)
                    Dim gc As Color = Color.White
                    ' The gradient starts from the no-appointments colour for persons without any
                    ' appointments.
                    If Person1.NbOfAufträge = 0 Then gc = Color_NoAufträge
                    Dim Lgb1 As New LinearGradientBrush(R1, gc, C, LinearGradientMode.ForwardDiagonal)
                    g.FillRectangle(Lgb1, R1)
                    Dim BR As New SolidBrush(Color.FromArgb(220, Person1.Color))
                    g.DrawRectangle(Pens.Red, R1)
                    Pos += AuftragHeight
                Next
            Next
        Next

    End Sub

    Friend Sub SendSelectionChanged(ByVal Day As Date, ByVal Hour As Integer, ByVal Minute As Integer, ByVal PersonNb As Integer, ByVal OnBackground As Boolean) Implements IPlanerView.SendSelectionChanged
        ' PersonNb counts from 1, as Persons does. A PersonNb of 0 or less sends the event
        ' without a person.
        If PersonNb > 0 Then
            ' Collection indexes start at 1, so PersonNb indexes Persons directly. The event
            ' carries the person's DBObject, not the cPerson.
            Dim Person1 = CType(Persons(PersonNb), cPerson)
            RaiseEvent SelectionChanged(Day, Hour, Minute, Person1.DBObject, OnBackground)
        Else
            RaiseEvent SelectionChanged(Day, Hour, Minute, Nothing, OnBackground)
        End If
    End Sub

    ' IDisposable
    Private disposedValue As Boolean = False ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Runs the cleanup only once.
        If Not Me.disposedValue Then
            If disposing Then
                SyteTra.Logging.TraceInformation("Dispose cTeamView -->")
                ' From here on, a failing step does not stop the remaining cleanup.
                On Error Resume Next
                If Me.Persons IsNot Nothing Then Me.Persons.Clear()
                If Me.Days IsNot Nothing Then Me.Days.Clear()
                If Me.Hours IsNot Nothing Then Me.Hours.Clear()

                ' Collections, buffers and this class's own panels are released. The host
                ' MainPanel is only dereferenced, not disposed.
                Me._Aufträge = Nothing
                Me.Persons = Nothing
                Me.Days = Nothing
                Me.Hours = Nothing
                Me._Tasks = Nothing
                If Me.grafx IsNot Nothing Then Me.grafx.Dispose()
                If Me.grafxHeader IsNot Nothing Then Me.grafxHeader.Dispose()
                If Me.grafxRow IsNot Nothing Then Me.grafxRow.Dispose()
                Me.grafx = Nothing
                Me.grafxHeader = Nothing
                Me.grafxRow = Nothing
                If HeaderPanel IsNot Nothing Then HeaderPanel.Dispose()
                If RowPanel IsNot Nothing Then RowPanel.Dispose()
                If BackPanel IsNot Nothing Then BackPanel.Dispose()
                BackPanel = Nothing
                MainPanel = Nothing
                HeaderPanel = Nothing
                RowPanel = Nothing

                PersonsColumns.Clear()
                PersonsColumns = Nothing
                If FrontPanelClass IsNot Nothing Then
                    ' The cursor reference is dropped before the front panel is disposed.
                    If FrontPanelClass.Cursor IsNot Nothing Then
                        FrontPanelClass.Cursor = Nothing
                    End If
                    FrontPanelClass.FrontPanel.Dispose()
                End If

                FrontPanelClass = Nothing
                TimerResize.Dispose()
                TimerResize = Nothing

                SyteTra.Logging.TraceInformation("Dispose cTeamView Done")
            End If

        End If
        ' Set on every call, including calls with disposing False.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Routes the interface's Dispose to the same single cleanup.
    ''' </summary>
    Public Sub Dispose1() Implements IPlanerView.Dispose
        Me.Dispose()
    End Sub
#End Region

    Public Sub SendAppointmentSelected(ByVal sender As Object, ByVal e As AppointmentSelectArgs) Implements IPlanerView.SendAppointmentSelected
        ' Re-raises a selection reported from outside as this view's own event.
        RaiseEvent AppointmentSelected(sender, e)
    End Sub

    ''' <summary>
    ''' Stored for the interface; nothing in this class reads it.
    ''' </summary>
    Public Property TaskContextMenuStrip As ContextMenuStrip Implements IPlanerView.TaskContextMenuStrip

End Class
End Namespace
