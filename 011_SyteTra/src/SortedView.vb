Imports System.ComponentModel

''' <summary>
''' A sortable, bindable view of a list. It holds the list's items in its own order; items added
''' or removed through the view are added to or removed from the list as well.
''' </summary>
Public Class SortedView
    Inherits BindingList(Of Object)

    Private _List As IList

    Public Sub New(ByVal List As IList)
        _List = List
        For Each Item As Object In List
            Items.Add(Item)
        Next
        AllowNew = TypeOf List Is IBindingList
    End Sub

    ''' <summary>
    ''' Sorts by the named property of the items (case-insensitive, e.g. "value" for a
    ''' KeyValuePair).
    ''' </summary>
    Public Sub ApplySort(ByVal PropertyName As String, ByVal Direction As ListSortDirection)
        If Items.Count = 0 Then Exit Sub
        Dim Prop As PropertyDescriptor = TypeDescriptor.GetProperties(Items(0)).Find(PropertyName, True)
        If Prop Is Nothing Then Exit Sub
        Dim Sorted As List(Of Object) = Items.OrderBy(Function(i) Prop.GetValue(i)).ToList
        If Direction = ListSortDirection.Descending Then Sorted.Reverse()
        Items.Clear()
        For Each Item As Object In Sorted
            Items.Add(Item)
        Next
        ResetBindings()
    End Sub

    Protected Overrides Function AddNewCore() As Object
        Dim Item As Object = CType(_List, IBindingList).AddNew()
        Add(Item)
        Return Item
    End Function

    Protected Overrides Sub InsertItem(index As Integer, item As Object)
        If Not _List.Contains(item) Then _List.Add(item)
        MyBase.InsertItem(index, item)
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
        _List.Remove(Items(index))
        MyBase.RemoveItem(index)
    End Sub
End Class
