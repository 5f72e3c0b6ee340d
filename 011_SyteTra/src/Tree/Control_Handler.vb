' Mirrors the children of one tree node in a WinForms ListView and routes the list's events back
' to those nodes. BuildListView makes one row per child TS_Node from its Fields and stores the
' node in the item's Tag. The draw, double-click, right-click and selection handlers read that Tag
' back. Selection is pushed into the shared TS_TreeHandler2. Header clicks install a
' ListViewItemComparer whose direction alternates.
Imports SyteTra.Database_Definition
Imports System.Windows

Namespace Tree
Public Class Control_Handler

    ''' <summary>
    ''' Stored by the constructor; nothing in this class reads it.
    ''' </summary>
    Public Control As Object


    ''' <summary>
    ''' WithEvents makes the Handles clauses below follow whichever ListView is assigned, including
    ''' one assigned through the ListView property. Only the constructor sets OwnerDraw.
    ''' </summary>
    Private WithEvents mListView As System.Windows.Forms.ListView

    ''' <summary>
    ''' Shared by all columns, so the direction flips on every header click, whichever column is
    ''' clicked. Example: an ascending sort on column 2, then a click on column 0, sorts column 0
    ''' descending.
    ''' </summary>
    Private isSortedAscending As Boolean
    Private TreeHandler As TS_TreeHandler2

    Public Property ListView As ListView
        Get
            Return mListView
        End Get
        Set(ByVal value As ListView)
            mListView = value
        End Set
    End Property
    Public Overridable Sub mListView_DrawColumnHeader(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewColumnHeaderEventArgs) Handles mListView.DrawColumnHeader
        e.DrawDefault = True
    End Sub

    ''' <summary>
    ''' Default drawing runs first, then the node's image is drawn over the row's top-left corner.
    ''' </summary>
    Public Overridable Sub mListView_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewItemEventArgs) Handles mListView.DrawItem

        e.DrawDefault = True
        Try
            ' BaseType must equal TS_Node exactly, so only types that derive directly from TS_Node
            ' pass. A plain TS_Node or a deeper subclass is ignored, as in the other handlers.
            If e.Item.Tag.GetType.BaseType.Equals(GetType(TS_Node)) = True Then
                Dim Node As TS_Node = CType(e.Item.Tag, TS_Node)
                If Not (Node.Image Is Nothing) Then
                    e.Graphics.DrawImage(Node.Image, e.Bounds.X, e.Bounds.Y)
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub

    Public Overridable Sub mListView_DrawSubItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewSubItemEventArgs) Handles mListView.DrawSubItem
        e.DrawDefault = True
    End Sub

    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mListView.DoubleClick
        With ListView
            If (.SelectedItems.Count < 1) Then Exit Sub
            If .SelectedItems(0).Tag.GetType.BaseType.Equals(GetType(TS_Node)) = True Then
                Dim Node As TS_Node = CType(.SelectedItems(0).Tag, TS_Node)
                ' Activation goes to the first selected item only.
                Node.Node_Activate()

            End If

        End With
    End Sub

    Private Sub ListView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles mListView.ColumnClick
        'Each click on a column header reverses the sort order.
        With ListView
            If isSortedAscending = False Then
                .ListViewItemSorter = New ListViewItemComparer(e.Column, ListViewItemComparer.Directions.ASC)
                isSortedAscending = True
            Else
                .ListViewItemSorter = New ListViewItemComparer(e.Column, ListViewItemComparer.Directions.DESC)
                isSortedAscending = False
            End If
            .Sort()
            ' Sets the Sorting property after the comparer-driven Sort has run.
            .Sorting = System.Windows.Forms.SortOrder.Ascending
        End With
    End Sub


    Private Sub mListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mListView.SelectedIndexChanged
        Dim List As New List(Of TS_Node)
        For Each Item As System.Windows.Forms.ListViewItem In ListView.SelectedItems

            If Item.Tag.GetType.BaseType.Equals(GetType(TS_Node)) = True Then
                List.Add(CType(Item.Tag, TS_Node))
            End If

        Next
        ' Set on every change, so an empty selection yields an empty list.
        TreeHandler.SelectedNodes = List
        With ListView
            ' With no selection, SelectedItems and SelectedObject keep their previous values.
            If .SelectedItems.Count > 0 Then
                Try
                    TreeHandler.SelectedItems = .SelectedItems
                    TreeHandler.SelectedObject = .SelectedItems(0).Tag
                Catch ex As Exception
                    ' A failure while copying the selection clears SelectedObject.
                    TreeHandler.SelectedObject = Nothing
                End Try

            End If
        End With
    End Sub


    ''' <summary>
    ''' Columns come from each child's Fields: the first field is the item text and the rest are
    ''' subitems in order. Children with no fields get no row.
    ''' </summary>
    Public Overridable Sub BuildListView(ByVal Node As TS_Node)
        If ListView Is Nothing Then
            Exit Sub
        End If
        ' Rows are collected first, so the visible list is replaced in one BeginUpdate/EndUpdate
        ' step.
        Dim ItemList As New ArrayList
        Dim Child As TS_Node = Nothing
        For Each SubNode As System.Windows.Forms.TreeNode In Node.TreeNode.Nodes
            Try
                If SubNode.Tag.GetType.BaseType.Equals(GetType(TS_Node)) = True Then
                    Child = CType(SubNode.Tag, TS_Node)
                    If (Child.Fields.Count > 0) Then
                        Dim Item As New ListViewItem(Child.Fields.Item(0).ToString)
                        Item.Tag = Child
                        ' The node's Key becomes the item name, so the list can look up items by
                        ' key.
                        Item.Name = Child.Key
                        For Field_ID As Short = 1 To Child.Fields.Count - 1
                            Item.SubItems.Add(Child.Fields.Item(Field_ID).ToString)
                        Next
                        ItemList.Add(Item)
                    End If
                End If
            Catch ex As Exception
                ' A failing child is logged and skipped, and the remaining children are still
                ' listed.
                Logging.WriteLine("Fehler beim Build List " & ex.Message)
            End Try
        Next

        With ListView
            .BeginUpdate()
            .Items.Clear()
            .Items.AddRange(ItemList.ToArray(GetType(System.Windows.Forms.ListViewItem)))
            .EndUpdate()
        End With


    End Sub

    Private Sub mListView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mListView.MouseDown

        Try
            ' Only a right-click on an item changes the menu. Clicking empty space keeps the last
            ' assigned menu.
            If e.Button = Forms.MouseButtons.Right Then
                With Me.mListView.HitTest(e.X, e.Y)
                    If Not .Item Is Nothing Then
                        Dim Node As TS_Node = CType(.Item.Tag, TS_Node)
                        Me.mListView.ContextMenuStrip = Node.GetContextMenuStrip()
                    End If
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub New(ByVal TreeHandler As TS_TreeHandler2, ByVal Control As Object, ByVal ListView As System.Windows.Forms.ListView)
        Me.TreeHandler = TreeHandler
        Me.mListView = ListView
        ' OwnerDraw is what makes the three Draw handlers run.
        If Me.mListView IsNot Nothing Then Me.mListView.OwnerDraw = True

        Me.Control = Control
    End Sub


End Class

Public Class ListViewItemComparer
    Implements IComparer

    Private col As Integer
    Private Direction As Directions
    ''' <summary>
    ''' Direction keeps its default, ASC, the enum's first member.
    ''' </summary>
    Sub New()
        col = 0
    End Sub
    Sub New(ByVal column As Integer, ByVal Direction As Directions)
        col = column
        Me.Direction = Direction
    End Sub
    ''' <summary>
    ''' Each pair chooses its own comparison: a date comparison if both texts are dates, otherwise a
    ''' numeric one if both are numbers, otherwise an ordinal string comparison. Example: "10"
    ''' against "9" compares numerically, so 9 sorts first, while a string comparison would put "10"
    ''' first.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' A statement that throws is skipped and execution continues, so a failed comparison can
        ' leave Result at 0, which counts as equal.
        On Error Resume Next
        Dim Result As Integer
        Dim aComp = CType(x, ListViewItem).SubItems(col).Text
        Dim bComp = CType(y, ListViewItem).SubItems(col).Text
        If (Me.Direction = Directions.ASC) Then

            If (IsDate(aComp) And IsDate(bComp)) Then
                Result = (Date.Compare(aComp, bComp))
            Else
                If (IsNumeric(aComp) And IsNumeric(bComp)) Then
                    Result = CDbl(aComp).CompareTo(CDbl(bComp))
                Else
                    Result = String.Compare(aComp, bComp)
                End If
            End If
        Else

            If (IsDate(aComp) And IsDate(bComp)) Then
                ' Descending order swaps the operands instead of negating the result.
                Result = (Date.Compare(bComp, aComp))
            Else
                If (IsNumeric(aComp) And IsNumeric(bComp)) Then
                    Result = CDbl(bComp).CompareTo(CDbl(aComp))
                Else
                    Result = String.Compare(bComp, aComp)
                End If
            End If

        End If

        Return Result

    End Function

    Enum Directions
        ASC
        DESC
    End Enum
End Class
End Namespace
