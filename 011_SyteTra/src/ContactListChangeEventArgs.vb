''' <summary>
''' Event data for a contact list change: its kind (add, remove or reorder), the affected object,
''' that object's parent, and a settable Cancel flag.
''' </summary>
Public Class ContactListChangeEventArgs
    Inherits System.EventArgs
    Public Enum ChangedTypes
        Add
        Remove
        OrderChanged
    End Enum
    Public Property ChangedType As ChangedTypes
    Public Property AffectedObject As Object
    Public Property ParentObject As Object
    Public Property Cancel As Boolean
End Class
