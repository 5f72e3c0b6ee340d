''' <summary>
''' An Outlook folder registered for the contact search: its EntryID, the path Outlook gives it,
''' whether its subfolders are searched too and whether it is searched through the number cache.
''' </summary>
Public Class OutlookFolder
    Public Property EntryID As String
    Public Property Name As String
    Public Property Recursive As Boolean
    Public Property Cached As Boolean

    Public Sub New(EntryID As String, Recursive As Boolean, Cached As Boolean)
        Me.EntryID = EntryID
        Me.Recursive = Recursive
        Me.Cached = Cached
    End Sub
End Class
