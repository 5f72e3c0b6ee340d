''' <summary>
''' ListView whose items are dragged to a new place in the same list or into another
''' DragAndDropListView (AllowReorder). While dragging, a line in LineColor marks where the items
''' go. The items are moved before the DragDrop event is raised, so its handlers see the new order.
''' </summary>
Public Class DragAndDropListView
    Inherits ListView

    Public Property AllowReorder As Boolean = False
    Public Property LineColor As Color = Color.Red

    Private _InsertIndex As Integer = -1

    Private Class DragItems
        Public Items As New List(Of ListViewItem)
    End Class

    Protected Overrides Sub OnItemDrag(e As ItemDragEventArgs)
        MyBase.OnItemDrag(e)
        If Not AllowReorder OrElse SelectedItems.Count = 0 Then Exit Sub
        Dim Data As New DragItems
        For Each Item As ListViewItem In SelectedItems
            Data.Items.Add(Item)
        Next
        DoDragDrop(Data, DragDropEffects.Move)
    End Sub

    Private Function GetDragItems(e As DragEventArgs) As DragItems
        If e.Data Is Nothing OrElse Not e.Data.GetDataPresent(GetType(DragItems)) Then Return Nothing
        Return CType(e.Data.GetData(GetType(DragItems)), DragItems)
    End Function

    ''' <summary>
    ''' Index before which the dropped items go: the item under the point, or the one after it
    ''' when the point is in its lower half; Items.Count below the last item.
    ''' </summary>
    Private Function IndexAt(ScreenPoint As Point) As Integer
        Dim p As Point = PointToClient(ScreenPoint)
        Dim Item As ListViewItem = GetItemAt(p.X, p.Y)
        If Item Is Nothing Then
            For Each lvi As ListViewItem In Items
                If p.Y < lvi.Bounds.Top Then Return lvi.Index
            Next
            Return Items.Count
        End If
        If p.Y > Item.Bounds.Top + Item.Bounds.Height \ 2 Then Return Item.Index + 1
        Return Item.Index
    End Function

    Protected Overrides Sub OnDragEnter(e As DragEventArgs)
        MyBase.OnDragEnter(e)
        If AllowReorder AndAlso GetDragItems(e) IsNot Nothing Then e.Effect = DragDropEffects.Move
    End Sub

    Protected Overrides Sub OnDragOver(e As DragEventArgs)
        MyBase.OnDragOver(e)
        If Not AllowReorder OrElse GetDragItems(e) Is Nothing Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If
        e.Effect = DragDropEffects.Move
        Dim NewIndex As Integer = IndexAt(New Point(e.X, e.Y))
        If NewIndex <> _InsertIndex Then
            _InsertIndex = NewIndex
            Refresh()
            DrawInsertLine()
        End If
    End Sub

    Protected Overrides Sub OnDragLeave(e As EventArgs)
        MyBase.OnDragLeave(e)
        _InsertIndex = -1
        Invalidate()
    End Sub

    Private Sub DrawInsertLine()
        If _InsertIndex < 0 Then Exit Sub
        Dim y As Integer
        If Items.Count = 0 Then
            y = 0
        ElseIf _InsertIndex < Items.Count Then
            y = Items(_InsertIndex).Bounds.Top
        Else
            y = Items(Items.Count - 1).Bounds.Bottom
        End If
        Using g As Graphics = CreateGraphics(), p As New Pen(LineColor, 2)
            g.DrawLine(p, 0, y, ClientSize.Width, y)
        End Using
    End Sub

    Protected Overrides Sub OnDragDrop(e As DragEventArgs)
        Dim Data As DragItems = GetDragItems(e)
        If AllowReorder AndAlso Data IsNot Nothing Then
            Dim Index As Integer = IndexAt(New Point(e.X, e.Y))
            BeginUpdate()
            For Each Item As ListViewItem In Data.Items
                ' Items taken from above the drop place in this list shift it up by one.
                If Item.ListView Is Me AndAlso Item.Index < Index Then Index -= 1
                Item.Remove()
                Items.Insert(Index, Item)
                Index += 1
            Next
            EndUpdate()
        End If
        _InsertIndex = -1
        Invalidate()
        MyBase.OnDragDrop(e)
    End Sub
End Class
