' Contract for a planner view: callers set the shown days with SetDays, load appointments with
' AddTaskRange, and map pixel positions to days and times with DayFrom and TimeFrom. The Send
' methods let outside code raise the two events. SendSelectionChanged takes a person index, while
' the event carries a Person.
Imports TELVOVAN.PL

Public Interface IPlanerView

    Property Persons As Collection
    Property TaskContextMenuStrip As ContextMenuStrip

    Property DoUpdade As Boolean
    ReadOnly Property Cursor() As c_Cursor

    Sub SetDays(StartDay As Date, Count As Integer)
    ReadOnly Property Hour(HourNr As Integer) As cHour
    ReadOnly Property DayFrom(X As Integer) As cDay
    ReadOnly Property TimeFrom(Y As Integer) As Date
    Sub AddTaskRange(Tasks() As Appointment)
    Sub Refresh()
    Sub Dispose()
    Event SelectionChanged(ByVal Day As Date, ByVal Hour As Integer, ByVal Minute As Integer, Person As Person, ByVal OnBackground As Boolean)
    Event AppointmentSelected(ByVal sender As Object, ByVal e As AppointmentSelectArgs)

    Sub SendSelectionChanged(ByVal Day As Date, ByVal Hour As Integer, ByVal Minute As Integer, ByVal PersonNr As Integer, ByVal OnBackground As Boolean)
    Sub SendAppointmentSelected(ByVal sender As Object, ByVal e As AppointmentSelectArgs)
End Interface
