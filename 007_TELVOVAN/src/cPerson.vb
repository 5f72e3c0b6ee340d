''' <summary>
''' Holds a person's identifier, display name, colour and underlying data object. NbOfAufträge stays
''' 0 unless the five-argument constructor sets it. cFrontPanel_TeamView reads ID and DBObject when
''' it hands a new appointment to the host.
''' </summary>
Public Class cPerson
    Public ID As String
    Public Name As String
    Public Color As System.Drawing.Color
    Public DBObject As Object
    Public NbOfAufträge As Integer = 0

    Public Sub New(ByVal ID As String, ByVal Name As String, ByVal DBObject As Object, ByVal Color As System.Drawing.Color)
        Me.ID = ID
        Me.Name = Name
        Me.DBObject = DBObject
        Me.Color = Color
    End Sub
    Public Sub New(ByVal ID As String, ByVal Name As String, ByVal DBObject As Object, ByVal Color As System.Drawing.Color, ByVal NbOfAufträge As Integer)
        Me.ID = ID
        Me.Name = Name
        Me.DBObject = DBObject
        Me.Color = Color
        Me.NbOfAufträge = NbOfAufträge
    End Sub
End Class
