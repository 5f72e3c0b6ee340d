''' <summary>
''' Holds one displayed day: its date, its pixel rectangle and width factor, and an optional holiday
''' name and type.
''' </summary>
Public Class cDay
    Public DayDate As Date
    Public WidthFactor As Single = 1
    Public Top As Single
    Public Left As Single = 0
    Public Height As Single = 30
    Public Width As Single = 60

    Public HolydayName As String = ""
    Public HolydayTyp As Integer = 0
#Region "Form-Bereich"
    Public Sub New(ByVal DayDate As Date)
        Me.DayDate = DayDate
    End Sub
#End Region

End Class
