''' <summary>
''' Event data for an appointment selection, carrying the appointment, its date range, the chosen
''' person and how it was selected.
''' </summary>
Public Class AppointmentSelectArgs
    Inherits System.EventArgs
    Public Appointment As PL.Appointment
    Public StartDate As Date
    Public EndDate As Date
    Public SelectedPerson As PL.Person
    Public SelectType As SelectTypes

    Enum SelectTypes
        Open
        MouseOver
        OpenAsNew
        Clicked
    End Enum
End Class
