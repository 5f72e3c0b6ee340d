' A Windows Forms control that hosts a scheduling grid in its three panels and swaps between a
' week view (c7Days) and a team view (cTeamView, with or without a task list). The Create methods
' choose the view and set StartDate and EndDate, then call LoadTermine. LoadTermine raises
' NeedAppontments so a handler can fill the appointment list for the shown persons and range.
' Selection events from the grid are passed on unchanged, and reloads requested while hidden wait
' until the control becomes visible.
Imports TELVOVAN.PL.Dispositon
Imports TELVOVAN.Planer
Imports TELVOVAN.PL
Imports TELVOVAN.gg
Imports SyteTra
Imports SyteTra.CalCulationValue

<System.ComponentModel.ToolboxItem(False)> _
Public Class planer_TableView
    Inherits System.Windows.Forms.UserControl


    Public StartDate As Date
    Public EndDate As Date

    Private WithEvents mPlaner As IPlanerView
    Public Event AfterRefresh()
    Public Event SelectionChanged(ByVal Day As Date, ByVal Hour As Integer, ByVal Minute As Integer, ByVal Person As Person, ByVal OnBackground As Boolean)
    ''' <summary>
    ''' AppontmentList is ByRef, so handlers fill or replace the list that LoadTermine then hands to
    ''' the grid.
    ''' </summary>
    Public Event NeedAppontments(ByVal StartDate As Date, ByVal EndDate As Date, ByVal PersonList As List(Of Person), ByRef AppontmentList As List(Of Appointment))
    Public Event AppointmentSelected(ByVal sender As Object, ByVal e As AppointmentSelectArgs)
    ''' <summary>
    ''' Shared with the team view: CreateAuftragPlaner pushes it into the view, and ShowAutragList
    ''' copies it back from the view.
    ''' </summary>
    Public Aufträge As Collection
    ''' <summary>
    ''' Set by RefreshAll when the control is hidden, and consumed by the VisibleChanged handler.
    ''' </summary>
    Private NeedRefresh As Boolean = False

    Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Creates a week view on first access if none exists, so callers never need a Create method
    ''' first; if construction throws, the error is logged and Nothing is returned.
    ''' </summary>
    Public ReadOnly Property Planer() As IPlanerView
        Get
            If mPlaner Is Nothing Then
                Try
                    mPlaner = New c7Days(PanelMain, PanelHeader, PanelRowHeader)
                    mySession.RegisterGrid(Me)

                Catch ex As Exception
                    logging.TraceError(ex)

                End Try
            End If
            Return mPlaner
        End Get
    End Property

    ''' <summary>
    ''' The getter does not create a view and returns Nothing when there is none, while the setter
    ''' goes through Planer and so may create a week view.
    ''' </summary>
    Public Property TaskContextMenuStrip() As ContextMenuStrip
        Get
            If mPlaner IsNot Nothing Then Return mPlaner.TaskContextMenuStrip
        End Get
        Set(ByVal Value As System.Windows.Forms.ContextMenuStrip)
            If Planer IsNot Nothing Then
                mPlaner.TaskContextMenuStrip = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A view of another type is disposed before a new one is built, so switching views never
    ''' leaves two grids on the same panels.
    ''' </summary>
    Public Sub CreateWeekPlaner(ByVal daysInView As Integer, ByVal StartDate As Date)
        If mPlaner IsNot Nothing AndAlso TypeOf mPlaner Is c7Days = False Then
            mPlaner.Dispose()
            mPlaner = Nothing
        End If
        If mPlaner Is Nothing Then
            Try
                mPlaner = New c7Days(PanelMain, PanelHeader, PanelRowHeader)
                mySession.RegisterGrid(Me)
            Catch ex As Exception
                logging.TraceError(ex)
            End Try
        End If
        Planer.SetDays(StartDate, daysInView)
        Me.StartDate = StartDate
        ' The range is inclusive, so with daysInView = 7 EndDate is StartDate plus six days.
        EndDate = StartDate.AddDays(daysInView - 1)
        LoadTermine()
    End Sub
    Public Sub CreateTeamPlaner(ByVal daysInView As Integer, ByVal StartDate As Date)
        If mPlaner IsNot Nothing AndAlso TypeOf mPlaner Is cTeamView = False Then
            mPlaner.Dispose()
            mPlaner = Nothing
        End If
        If mPlaner Is Nothing Then
            Try
                mPlaner = New cTeamView(PanelMain, PanelHeader, PanelRowHeader, False)
                mySession.RegisterGrid(Me)
            Catch ex As Exception
                logging.TraceError(ex)
            End Try
        End If
        ' The same cTeamView is reused when it already exists, so its order collection is reset to
        ' an empty one here.
        Dim c As cTeamView = mPlaner
        c.ShowTaskList = False
        c._Aufträge = New Collection
        Planer.SetDays(StartDate, daysInView)
        Me.StartDate = StartDate
        EndDate = StartDate.AddDays(daysInView - 1)
        LoadTermine()
    End Sub
    Public Sub CreateAuftragPlaner(ByVal daysInView As Integer, ByVal StartDate As Date)
        If mPlaner IsNot Nothing AndAlso TypeOf mPlaner Is cTeamView = False Then
            mPlaner.Dispose()
            mPlaner = Nothing
        End If
        Dim cP As cTeamView = mPlaner
        If mPlaner Is Nothing Then
            Try
                mPlaner = New cTeamView(PanelMain, PanelHeader, PanelRowHeader, True)
                mySession.RegisterGrid(Me)
            Catch ex As Exception
                logging.TraceError(ex)
            End Try
        End If

        cP = mPlaner
        cP.ShowTaskList = True

        Planer.SetDays(StartDate, daysInView)
        Me.StartDate = StartDate
        EndDate = StartDate.AddDays(daysInView - 1)

        ' If no order collection has been assigned yet, the view's own collection is taken over
        ' through ShowAutragList, so later calls pass the same collection back in.
        If Aufträge IsNot Nothing Then cP.Aufträge = Aufträge
        If Aufträge Is Nothing Then
            ShowAutragList()
        Else
            Dim count As Integer = Aufträge.Count
        End If

        LoadTermine()
    End Sub

    Public Sub LoadTermine()
        ' Does nothing until the window handle exists, so appointments requested before then are
        ' loaded only by a later call.
        If Created = False Then Exit Sub
        Dim AppointmentList As New List(Of Appointment)
        Dim PersonList As New List(Of Person)

        ' The event carries the underlying Person objects, not the grid's cPerson wrappers.
        For Each Person As cPerson In Planer.Persons
            PersonList.Add(Person.DBObject)
        Next
        RaiseEvent NeedAppontments(StartDate, EndDate, PersonList, AppointmentList)
        Planer.AddTaskRange(AppointmentList.ToArray)

    End Sub
    Public Sub GotoDay(ByVal SelDate As Date)
        If Planer.Cursor IsNot Nothing Then
            Planer.Cursor.SetCursor(SelDate, 7, 0)
        End If
    End Sub
    ''' <summary>
    ''' Shadows, not Overrides, so a call through a plain Control reference still runs the base
    ''' Refresh and not the grid's.
    ''' </summary>
    Public Shadows Sub Refresh()
        Planer.Refresh()
    End Sub
    ''' <summary>
    ''' A hidden control only marks itself, so repeated requests while hidden lead to a single
    ''' reload once it is shown.
    ''' </summary>
    Public Sub RefreshAll()
        NeedRefresh = True
        If Visible Then Refesh_Now()
    End Sub
    Private Sub Refesh_Now()
        NeedRefresh = False
        LoadTermine()
        Planer.Refresh()
    End Sub
    Public Sub AddPerson(ByVal Person As Person)
        With Person
            ' Persons is keyed by DB_Key, so adding the same person twice is ignored.
            If Planer.Persons.Contains(.DB_Key) = False Then
                Planer.Persons.Add(New cPerson(.DB_Key, .Name, Person, .Color), .DB_Key)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Replaces the whole list, and ClearPersons disposes the previous Person objects first;
    ''' entries with no DB_Key or a repeated key are skipped.
    ''' </summary>
    Public Sub AddPerson(ByVal Persons As List(Of Person))
        ClearPersons()
        For Each Person As Person In Persons
            With Person
                If .DB_Key IsNot Nothing AndAlso Planer.Persons.Contains(.DB_Key) = False Then
                    Planer.Persons.Add(New cPerson(.DB_Key, .Name, Person, .Color), .DB_Key)
                End If
            End With
        Next
    End Sub
    Public Sub RemovePerson(ByVal Person As Person)
        With Person
            If Planer.Persons.Contains(.DB_Key) = True Then
                Planer.Persons.Remove(.DB_Key)
            End If
        End With
        ' The Person is disposed even when it was not in the grid, so callers must not use it
        ' afterwards.
        Person.Dispose()
    End Sub
    Public Sub ClearPersons()
        ' An exception part way through is logged and swallowed, which can leave some persons
        ' disposed while still in the collection.
        Try
            For Each Person As cPerson In Planer.Persons
                If TypeOf Person.DBObject Is Person Then
                    CType(Person.DBObject, Person).Dispose()
                    Person.DBObject = Nothing
                End If
            Next
            Planer.Persons.Clear()
        Catch ex As Exception
            logging.TraceError(ex)

        End Try
    End Sub
    Private Sub mPlaner_AppointmentSelected(ByVal sender As Object, ByVal e As TELVOVAN.AppointmentSelectArgs) Handles mPlaner.AppointmentSelected
        RaiseEvent AppointmentSelected(sender, e)
    End Sub

    Private Sub planer_TableView_SelectionChanged(ByVal Day As Date, ByVal Hour As Integer, ByVal Minute As Integer, ByVal Person As Person, ByVal OnBackground As Boolean) Handles mPlaner.SelectionChanged
        RaiseEvent SelectionChanged(Day, Hour, Minute, Person, OnBackground)
    End Sub

    ''' <summary>
    ''' Unregisters from mySession, the counterpart of the RegisterGrid call made when a view is
    ''' created.
    ''' </summary>
    Private Sub planer_TableView_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        mySession.UnregisterGrid(Me)
        If mPlaner IsNot Nothing Then mPlaner.Dispose()
        mPlaner = Nothing
    End Sub
    Public Sub BeginUpdate()
        Planer.DoUpdade = True
    End Sub
    ''' <summary>
    ''' Clears the flag set by BeginUpdate and then redraws once.
    ''' </summary>
    Public Sub EndUpdate()
        Planer.DoUpdade = False
        Planer.Refresh()
    End Sub
    Public Sub ShowAutragList()
        If TypeOf mPlaner Is cTeamView Then
            Try
                Dim c As cTeamView = mPlaner

                ' Only team views have an order collection; the session receives it before the
                ' local field is made to point at the same collection.
                mySession.SendShowTaskList(Me, c.Aufträge)
                Aufträge = c.Aufträge

                Refresh()

            Catch ex As Exception
                logging.TraceError(ex)
            End Try
        End If

    End Sub
    Private Sub planer_TableView_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If NeedRefresh Then
            Refesh_Now()
        End If
    End Sub

End Class
