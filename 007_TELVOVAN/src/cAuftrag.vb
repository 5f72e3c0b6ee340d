''' <summary>
''' Holds an identifier, display name, colour and underlying data object, plus a Persons collection
''' that starts empty; the constructor sets every field except Persons.
''' </summary>
Public Class cAuftrag
    Public ID As String
    Public AuftragName As String
    Public Color As System.Drawing.Color
    Public DBObject As Object
    Public Property Persons As New Collection
    Public Sub New(ByVal ID As String, ByVal AuftragName As String, ByVal DBObject As Object, ByVal Color As System.Drawing.Color)
        Me.ID = ID
        Me.AuftragName = AuftragName
        Me.DBObject = DBObject
        Me.Color = Color
    End Sub


End Class
