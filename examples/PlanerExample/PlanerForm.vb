Imports System.Globalization
Imports TELVOVAN
Imports TELVOVAN.PL
Imports TELVOVAN.SpecialDays

''' <summary>
''' Example host of the TELVOVAN planner: a form with a Calender that answers its requests from
''' the persons, appointments and holidays it holds, and shows what the user selects or opens.
''' </summary>
Public Class PlanerForm
    Inherits Form

    Public WithEvents Calender As New Calender
    Public WithEvents TeamButton As New ToolStripButton("Team")
    Public ReadOnly Status As New ToolStripStatusLabel
    Public ReadOnly TaskMenu As New ContextMenuStrip
    Public WithEvents FinishedMenuItem As New ToolStripMenuItem("Erledigt")

    Public ReadOnly Persons As New List(Of Person)
    Public ReadOnly Appointments As New List(Of Appointment)
    Public ReadOnly Holidays As New Dictionary(Of Date, SpecialDay)

    Public Sub New()
        Text = "Planer"
        Size = New Size(1100, 700)

        Dim HostBar As New ToolStrip
        TeamButton.CheckOnClick = True
        TeamButton.ToolTipText = "Planeransicht / Personen"
        HostBar.Items.Add(TeamButton)
        Dim StatusBar As New StatusStrip
        Status.Text = "Bereit"
        StatusBar.Items.Add(Status)
        Calender.Dock = DockStyle.Fill
        Controls.Add(Calender)
        Controls.Add(HostBar)
        Controls.Add(StatusBar)

        TaskMenu.Items.Add(FinishedMenuItem)
        Calender.TaskContextMenuStrip = TaskMenu

        AddPerson("P1", "Anna Berger", "AB", Color.LightSteelBlue)
        AddPerson("P2", "Carl Dietz", "CD", Color.Khaki)
        AddPerson("P3", "Eva Fuchs", "EF", Color.PaleGreen)

        ' The data lies in the current week, so the first view shows it.
        Dim Monday As Date = Today.AddDays(-((Today.DayOfWeek + 6) Mod 7))
        AddAppointment("A1", "P1", "Kundentermin Meier", Monday.AddHours(9), Monday.AddHours(11), Color.LightCoral, "Angebot besprechen")
        AddAppointment("A2", "P1", "Rückruf Schulz", Monday.AddHours(10), Monday.AddHours(10.5), Color.Gold, "")
        AddAppointment("A3", "P2", "Schulung", Monday.AddDays(1).AddHours(8), Monday.AddDays(1).AddHours(12), Color.LightBlue, "Telefonanlage")
        AddAppointment("A4", "P3", "Teambesprechung", Monday.AddDays(2).AddHours(14), Monday.AddDays(2).AddHours(15.5), Color.Plum, "")
        Dim Arzt = AddAppointment("A5", "P2", "Arzt", Monday.AddDays(3).AddHours(13), Monday.AddDays(3).AddHours(14), Color.Silver, "")
        Arzt.Private = True

        Dim Holiday As New SpecialDay
        Holiday.DayDate = Monday.AddDays(4)
        Holiday.Name = "Feiertag"
        Holiday.Regions.Add(New KeyValuePair(Of String, String)("BY", "Bayern"))
        Holidays.Add(Holiday.DayDate, Holiday)
    End Sub

    Private Sub AddPerson(ID As String, Name As String, Matchcode As String, Color As Color)
        Dim P As New Person
        P.DB_Key = ID
        P.Name = Name
        P.Matchcode = Matchcode
        P.Color = Color
        Persons.Add(P)
    End Sub

    Private Function AddAppointment(ID As String, PersonID As String, Name As String, StartDate As Date, EndDate As Date, BackColor As Color, Information As String) As Appointment
        Dim A As New Appointment
        A.DB_Key = ID
        A.Personal_Key = PersonID
        A.Name = Name
        A.StartDate = StartDate
        A.EndDate = EndDate
        A.BackColor = BackColor
        A.Information = Information
        A.ShowInPlaner = True
        Appointments.Add(A)
        Return A
    End Function

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        Calender.AddPerson(Persons)
        Calender.CreateWeekPlaner(Calender.PlanerView.viewPlaner7, Today)
    End Sub

    ''' <summary>
    ''' A change of the view type builds a new view without persons, so they are handed in again.
    ''' </summary>
    Private Sub TeamButton_CheckedChanged(sender As Object, e As EventArgs) Handles TeamButton.CheckedChanged
        Calender.SetPlanerType(If(TeamButton.Checked, Calender.PlanerTypes.Planer, Calender.PlanerTypes.Calender))
        Calender.AddPerson(Persons)
        Calender.RefeshAll()
    End Sub

    Private Sub Calender_NeedAppontments(StartDate As Date, EndDate As Date, PersonList As List(Of Person), ByRef AppontmentList As List(Of Appointment)) Handles Calender.NeedAppontments
        ' EndDate is the last day shown, at midnight.
        Dim Keys As List(Of String) = PersonList.Select(Function(P) P.DB_Key).ToList
        AppontmentList.AddRange(Appointments.Where(Function(A) Keys.Contains(A.Personal_Key) AndAlso A.StartDate < EndDate.AddDays(1) AndAlso A.EndDate >= StartDate))
    End Sub

    Private Sub Calender_NeedSpecialDays(StartDate As Date, EndDate As Date, ByRef SpecialDay_List As Dictionary(Of Date, SpecialDay)) Handles Calender.NeedSpecialDays
        ' EndDate is the day after the last day shown.
        For Each Entry In Holidays
            If Entry.Key >= StartDate AndAlso Entry.Key < EndDate Then SpecialDay_List.Add(Entry.Key, Entry.Value)
        Next
    End Sub

    Private Sub Calender_AppointmentSelected(sender As Object, e As AppointmentSelectArgs) Handles Calender.AppointmentSelected
        If e.SelectType = AppointmentSelectArgs.SelectTypes.OpenAsNew Then
            ' A real host would open its editor here; the example keeps the new appointment.
            e.Appointment.DB_Key = "N" & Appointments.Count + 1
            e.Appointment.Name = "Neuer Termin"
            e.Appointment.BackColor = Color.LightGreen
            Appointments.Add(e.Appointment)
            Status.Text = "Neuer Termin: " & e.StartDate.ToString("g") & " - " & e.EndDate.ToShortTimeString & " " & e.SelectedPerson.Name
            Calender.RefeshAll()
        Else
            Status.Text = "Termin geöffnet: " & e.Appointment.Name & " " & e.Appointment.StartDate.ToString("g")
        End If
    End Sub

    Private Sub Calender_SelectionChanged(Day As Date, Hour As Integer, Minute As Integer, Person As Person, OnBackground As Boolean) Handles Calender.SelectionChanged
        Status.Text = "Auswahl: " & Day.ToString("ddd dd.MM.yyyy") & " " & Hour & ":" & Minute.ToString("00") & If(Person Is Nothing, "", " " & Person.Name)
    End Sub

    ''' <summary>
    ''' The planner puts the appointment under the mouse into the menu's Tag.
    ''' </summary>
    Private Sub FinishedMenuItem_Click(sender As Object, e As EventArgs) Handles FinishedMenuItem.Click
        Dim A As Appointment = TryCast(TaskMenu.Tag, Appointment)
        If A Is Nothing Then Exit Sub
        A.Finished = Not A.Finished
        Status.Text = A.Name & If(A.Finished, " erledigt", " nicht erledigt")
        Calender.RefeshAll()
    End Sub
End Class

Public Module Program
    ''' <summary>
    ''' The planner reads and writes dates as German text, so the host runs in de-DE.
    ''' </summary>
    Public Sub Main()
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Application.EnableVisualStyles()
        Application.Run(New PlanerForm)
    End Sub
End Module
