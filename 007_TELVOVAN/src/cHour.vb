''' <summary>
''' Holds an hour number with layout values: position, size defaulting to 20 high and 4 wide, and
''' scale factors defaulting to 1.
''' </summary>
Public Class cHour
    Public Hour As Integer
    Public HeigthFactor As Single = 1
    Public WidthFactor As Single = 1
    Public Top As Single = 0
    Public Left As Single = 0
    Public Height As Single = 20
    Public Width As Single = 4

    Public Sub New(ByVal Hour As Integer)
        Me.Hour = Hour
    End Sub
End Class
