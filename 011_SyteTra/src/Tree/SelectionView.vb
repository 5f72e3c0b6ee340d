' Keeps a ListView of marked tree nodes; each item is named by the node's Key and holds the node
' in its Tag. Each node has an integer Selected level. The clear methods reset low levels to 0 and
' drop items left at 0. ListOfSimilarNodes finds the other tree nodes with the same key and type,
' so the level can be copied to them. List selections are passed on to TreeHandler, and Hide and
' Show collapse and restore the list's width.
Imports SyteTra.Tree

Namespace Tree
Public Class SelectionView

    Friend WithEvents ListView As System.Windows.Forms.ListView
    Private TreeHandler As TS_TreeHandler2
    Private LastWidth As Integer

    Public Sub New(ByVal ListView As System.Windows.Forms.ListView, ByVal TreeHandler As TS_TreeHandler2, ByVal ImageList As System.Windows.Forms.ImageList)
        Me.ListView = ListView
        Me.TreeHandler = TreeHandler
        Me.ListView.SmallImageList = ImageList
    End Sub

    ''' <summary>
    ''' Only touches items whose Tag type name equals ClassName and whose key differs from
    ''' Key_NotRemove. On those items, levels 0 and 1 become 0 and levels of 2 or more are kept.
    ''' </summary>
    Public Sub ClearUnfixed(ByVal ClassName As String, Optional ByVal Key_NotRemove As String = "")
        Try

            For Each List_Item As ListViewItem In ListView.Items
                If List_Item.Tag.GetType.ToString = ClassName Then
                    Dim Node As TS_Node = DirectCast(List_Item.Tag, TS_Node)
                    If Not List_Item.Name = Key_NotRemove Then
                        Try
                            If Node.Selected < 2 Then Node.Selected = 0
                            List_Item.Tag.Selected = Node.Selected
                        Catch ex As Exception
                            Logging.TraceError(ex)
                        End Try

                        For Each Item In ListOfSimilarNodes(Node)
                            Item.Selected = Node.Selected
                        Next
                    Else
                    End If
                End If
            Next

            ' Runs backwards so that removing an item does not shift the indices still to be
            ' visited. This pass removes every item at level 0, whatever its type.
            For i As Integer = ListView.Items.Count - 1 To 0 Step -1
                If ListView.Items(i).Tag.Selected = 0 Then ListView.Items(i).Remove()
            Next

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Public Sub ClearAll()
        Try

            For Each Item As ListViewItem In ListView.Items
                Dim Node As TS_Node = DirectCast(Item.Tag, TS_Node)
                Try
                    ' The threshold here is 3 and there is no type filter, so only levels of 3 or
                    ' more survive.
                    If Node.Selected < 3 Then
                        Node.Selected = 0
                        Item.Remove()

                    Else
                    End If
                    For Each itmNode In ListOfSimilarNodes(Node)
                        itmNode.Selected = Node.Selected
                    Next
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try
            Next

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    Public Sub Add(ByVal Node As TS_Node, ByVal SelectedType As Integer)
        ' When the key is absent, the node is listed with SelectedType as its level, even when
        ' that level is 0. When the key is present, a positive SelectedType makes the node take
        ' the level of the listed node, and 0 or less removes the item. For example, Add(n, 0) on
        ' a listed n unlists it.
        If Not ListView.Items.ContainsKey(Node.Key) Then
            If Not Node.Selected = SelectedType Then Node.Selected = SelectedType
            Dim lvi As New ListViewItem(Node.Text)
            lvi.Name = Node.Key
            lvi.Tag = Node
            lvi.Group = ListView.Groups(Node.Group)
            ListView.Items.Add(lvi)
        Else
            Dim lvi As ListViewItem = ListView.Items(Node.Key)
            If SelectedType > 0 Then
                Node.Selected = lvi.Tag.Selected
            Else
                Try
                    lvi.Remove()
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try
            End If
        End If
    End Sub

    Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.DoubleClick
        With ListView
            If .SelectedItems.Count < 1 Then Exit Sub
            ' Only Tags whose direct base class is TS_Node qualify; a Tag of exactly TS_Node, or
            ' of a deeper subclass, is ignored.
            If .SelectedItems(0).Tag.GetType.BaseType.Equals(GetType(TS_Node)) Then
                Dim Node As TS_Node = .SelectedItems(0).Tag
                Node.Node_Activate()
            End If
        End With
    End Sub

    Private Sub ListView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView.MouseDown
        With ListView
            If e.Button = Windows.Forms.MouseButtons.Right Then
                If .GetItemAt(e.X, e.Y) Is Nothing Then Exit Sub
                Dim Node As TS_Node = .GetItemAt(e.X, e.Y).Tag
            End If

        End With
    End Sub

    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        Dim NodeList As New List(Of TS_Node)

        For Each itm As System.Windows.Forms.ListViewItem In ListView.SelectedItems
            ' When several items are selected, SelectedObject ends up as the last one.
            ' SelectedNodes is set even when the list is empty.
            TreeHandler.SelectedObject = itm.Tag
            If itm.Tag.GetType.BaseType.Equals(GetType(TS_Node)) Then
                NodeList.Add(itm.Tag)
            End If
        Next
        TreeHandler.SelectedNodes = NodeList
    End Sub

    Public Sub Hide()
        ' Widths of 10 or less are not remembered, so hiding twice keeps the width from before the
        ' first hide.
        If ListView.Width > 10 Then LastWidth = ListView.Width
        ListView.Width = 2
    End Sub
    Public Sub Show()
        ' For example, calling Show before any Hide on a 2-pixel list stores 2, which the next
        ' line raises to 40.
        If LastWidth = 0 Then LastWidth = ListView.Width
        If LastWidth < 10 Then LastWidth = 40
        ListView.Width = LastWidth
    End Sub

    Public Sub RefreshNode(ByVal Node As TS_Node)
        Try
            For Each itmNode In ListOfSimilarNodes(Node)
                itmNode.Selected = Node.Selected
            Next
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Public Sub RefreshList()
        Try
            For Each itm As ListViewItem In ListView.Items
                If itm.Tag.GetType.BaseType.Equals(GetType(TS_Node)) Then
                    RefreshNode(itm.Tag)
                End If
            Next
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub

    Public Function ListOfSimilarNodes(ByVal Node As TS_Node) As List(Of TS_Node)
        ' The tree must have at least one root. The walk calls TreeHelp.NextNode before testing,
        ' so Nodes(0) itself is never compared. A match needs the node's Name to equal Node.Key
        ' and its Tag to be of exactly Node's type.
        Dim ActualNode As TreeNode = TreeHandler.Tree.Nodes(0)
        ListOfSimilarNodes = New List(Of TS_Node)
        Do While Not ActualNode Is Nothing
            Try
                ActualNode = TreeHelp.NextNode(ActualNode)
                If Not ActualNode Is Nothing Then
                    If ActualNode.Name = Node.Key Then
                        If ActualNode.Tag.GetType.Equals(Node.GetType) Then
                            ListOfSimilarNodes.Add(ActualNode.Tag)
                        End If
                    End If
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        Loop
        Return ListOfSimilarNodes
    End Function

End Class
End Namespace
