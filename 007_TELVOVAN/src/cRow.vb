''' <summary>
''' Describes one horizontal band of the view: its top and height, the person it shows and, when
''' set, its Auftrag. cFrontPanel_TeamView sizes the drag label from Top and Heigth.
''' </summary>
Public Class cRow
    Public Top As Integer
    Public Heigth As Integer
    Public Auftrag As cAuftrag
    Public Person As cPerson

    Public Sub New(ByVal Top As Integer, ByVal Height As Integer, ByVal Person As cPerson, ByVal Auftrag As cAuftrag)
        Me.Top = Top
        Me.Heigth = Height
        Me.Person = Person
        Me.Auftrag = Auftrag
    End Sub
End Class
