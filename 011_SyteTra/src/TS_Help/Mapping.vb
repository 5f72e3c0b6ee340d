' Stores the help mappings as a list of MapItem that Windows Forms data binding can edit through
' IList and IBindingList. The list is read from and written to an XML file and is loaded lazily on
' the first lookup. Add, Insert, replacement, removal, clear, a successful load and item edits all
' raise ListChanged, so bound views refresh. Items entering through these members or through Load
' get this Mapping as Parent. Searching, sorting and indexes are not supported, and those members
' throw.
Imports System.ComponentModel

Namespace TS_Help
Public Class Mapping
    Implements System.Collections.IList, System.ComponentModel.IBindingList


    ''' <summary>
    ''' Backing store for every list member; Load replaces it as a whole.
    ''' </summary>
    Private m_list As List(Of MapItem) = New List(Of MapItem)

    Private m_filename As String
    Public Property Filename As String
        Get
            Return m_filename
        End Get
        Set(ByVal value As String)
            m_filename = value
        End Set
    End Property


    Public Sub New()
        ' The shared default is copied at construction time, so later changes to
        ' Helper.HelpFile_Name do not affect this instance.
        m_filename = Helper.DefaultHelpMapping
    End Sub

    Public Sub Save()
        Try
            ' Writes the whole list to Filename. Any failure here or in the copy below is
            ' swallowed, so Save reports nothing.
            xml_Serializer.Serializer(m_list, Filename, False, "", Nothing)
            Dim f As New IO.FileInfo(Filename)
            If f.Exists Then
                'wir speichern auch noch an einem zentalen Ort warscheinlich ist es der Ort unter dem auch die setupdatei abgelegt wird
                Dim DM As IO.DirectoryInfo = f.Directory.Parent.Parent
                FileSystem.FileCopy(f.FullName, DM.FullName + "\" + f.Name)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Load()
        Try
            If IO.File.Exists(Filename) Then
                ' The current list is kept when the deserializer returns Nothing. A missing file
                ' leaves the list untouched and raises no event.
                m_list = If(xml_Serializer.Deserializer(m_list.GetType, Filename, False, ""), m_list)
                For Each h As MapItem In m_list
                    ' Parent is not serialized, so each loaded item is reattached here. Without
                    ' this, edits to loaded items would not raise ListChanged.
                    h.Parent = Me
                Next
                ' Reset tells bound views to reread the whole list.
                RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.Reset, -1))
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Function FindMapItemById(ByVal id As String) As MapItem
        If m_list Is Nothing Then Return Nothing
        ' An empty list triggers a Load attempt on each lookup until the file yields items.
        If m_list.Count = 0 Then Call Load()
        If m_list.Count = 0 Then Return Nothing
        For Each h As MapItem In m_list
            ' The ID match is exact and case-sensitive; when IDs repeat, the first matching item
            ' wins.
            If id.Equals(h.ID) Then Return h
        Next

        'Falls wir keinen gefunden haben Prüfen wir den Eltern knoten kann ja sein es gibt einem für den aber keinen für das Control
        If id.IndexOf(".") = -1 Then
            Return Nothing
        End If

        ' Drops the last dotted part and retries. "MainForm.pnlLeft.tvNav.Orders" tries
        ' "MainForm.pnlLeft.tvNav", then "MainForm.pnlLeft", then "MainForm", and returns Nothing
        ' once no dot is left.
        Return FindMapItemById(id.Substring(0, id.LastIndexOf(".")))
    End Function

    Public Sub ItemChanged(ByVal sender As Object)
        ' Called by the MapItem setters. The index is -1 because the changed item's position is
        ' not looked up.
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemChanged, -1))
    End Sub

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        m_list.CopyTo(array, index)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return m_list.Count
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return m_list
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_list.GetEnumerator
    End Function

    Public Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
        ' Only MapItem values are accepted; anything else fails the cast. The returned index is
        ' the appended item's position.
        Dim e As MapItem = value
        e.Parent = Me
        m_list.Add(e)
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemAdded, m_list.Count - 1))
        Return m_list.Count - 1
    End Function

    Public Sub Clear() Implements System.Collections.IList.Clear
        m_list.Clear()
        ' Raises Reset because no single index describes a cleared list.
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.Reset, -1))
    End Sub

    Public Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
        ' MapItem does not override Equals, so Contains and IndexOf compare references.
        Return m_list.Contains(value)
    End Function

    Public Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
        Return m_list.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
        ' Parent is set before insertion so later edits to the new item reach this list.
        CType(value, MapItem).Parent = Me
        m_list.Insert(index, value)
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemAdded, index))
    End Sub

    Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Default Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Return m_list.Item(index)
        End Get
        Set(ByVal value As Object)
            ' Replacing an item is reported as ItemChanged at its index, not as a delete followed
            ' by an add.
            CType(value, MapItem).Parent = Me
            m_list.Item(index) = value
            RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemChanged, index))
        End Set
    End Property

    Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
        ' The position of the item is looked up so the ItemDeleted event carries its index.
        Dim index As Integer = m_list.IndexOf(value)
        If index >= 0 Then RemoveAt(index)
    End Sub

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
        ' An out-of-range index throws from the inner list before any event is raised.
        m_list.RemoveAt(index)
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemDeleted, index))
    End Sub

    Public Sub AddIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex
        ' Unsupported IBindingList members throw, consistent with SupportsSearching and
        ' SupportsSorting returning False.
        Throw New Exception("AddIndex is not supported")
    End Sub

    ''' <summary>
    ''' Creates a blank item and routes it through Add, so it gets its Parent and the ItemAdded
    ''' event.
    ''' </summary>
    Public Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew
        Dim e As New MapItem()
        Add(e)
        Return e
    End Function

    Public ReadOnly Property AllowEdit() As Boolean Implements System.ComponentModel.IBindingList.AllowEdit
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property AllowNew() As Boolean Implements System.ComponentModel.IBindingList.AllowNew
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property AllowRemove() As Boolean Implements System.ComponentModel.IBindingList.AllowRemove
        Get
            Return True
        End Get
    End Property

    Public Sub ApplySort(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection) Implements System.ComponentModel.IBindingList.ApplySort
        Throw New Exception("ApplySort is not supported")
    End Sub

    Public Function Find(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal key As Object) As Integer Implements System.ComponentModel.IBindingList.Find
        Throw New Exception("Find is not supported")
    End Function

    Public ReadOnly Property IsSorted() As Boolean Implements System.ComponentModel.IBindingList.IsSorted
        Get
            Return False
        End Get
    End Property

    Public Event ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Implements System.ComponentModel.IBindingList.ListChanged

    Public Sub RemoveIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.RemoveIndex
        Throw New Exception("RemoveIndex is not supported")
    End Sub

    Public Sub RemoveSort() Implements System.ComponentModel.IBindingList.RemoveSort
        Throw New Exception("RemoveSort is not supported")
    End Sub

    Public ReadOnly Property SortDirection() As System.ComponentModel.ListSortDirection Implements System.ComponentModel.IBindingList.SortDirection
        Get
            ' Fixed values, since no sort is ever applied.
            Return ListSortDirection.Ascending
        End Get
    End Property

    Public ReadOnly Property SortProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.IBindingList.SortProperty
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property SupportsChangeNotification() As Boolean Implements System.ComponentModel.IBindingList.SupportsChangeNotification
        Get
            ' True because the mutating members raise ListChanged.
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsSearching() As Boolean Implements System.ComponentModel.IBindingList.SupportsSearching
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsSorting() As Boolean Implements System.ComponentModel.IBindingList.SupportsSorting
        Get
            Return False
        End Get
    End Property
End Class
End Namespace
