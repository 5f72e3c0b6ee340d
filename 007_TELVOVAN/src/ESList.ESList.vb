''' <summary>
''' Two plain data holders: an Id with an untyped Collection, and two string IDs.
''' </summary>
Public Class ESList
    Public Id As String
    Public colList As New Microsoft.VisualBasic.Collection

End Class
Public Class ESListViewInfo
    Public CustomerID As String
    Public AuftragID As String
End Class
