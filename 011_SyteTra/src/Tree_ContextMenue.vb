' Builds the right-click menu of a TS_TreeView from the object bound to the clicked node, and maps
' keyboard shortcuts onto that same menu. When the menu opens, it binds to the source tree view
' and asks GetContextMenuList for three kinds of entries: add entries, the bound object's own
' items, and fixed expand/collapse entries. It then replaces its items with that list. A key press
' on the bound tree rebuilds the list and clicks the entry whose Name matches the shortcut. Adding
' a child goes through the bound object's Paste and then selects the tree node carrying the new
' object.
Option Explicit On
Imports System.Collections.Generic
Imports System.Resources
Imports System.ComponentModel

Partial Public Class Tree_ContextMenue
    Inherits TS_ContextMenuStrip

    ''' <summary>
    ''' WithEvents hooks AfterSelect and KeyDown of whichever tree view is assigned through the
    ''' TreeView property, so shortcuts only act once a tree view has been assigned, for example
    ''' when the menu first opens on it.
    ''' </summary>
    Private WithEvents _TreeView As TS_TreeView
    Protected WithEvents MenuItem_EXPANDALL As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents MenuItem_COLLAPS As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Set from AfterSelect; the menu logic itself reads the tree view's own ClickedNode instead.
    ''' </summary>
    Private ClickedNode As TS_TreeNode

    Public Sub New()
    End Sub


    Public Property TreeView() As TS_TreeView
        Get
            Return _TreeView
        End Get
        Set(ByVal Value As TS_TreeView)

            _TreeView = Value
            If Not _TreeView Is Nothing Then
            Else
            End If

        End Set
    End Property


    Private Sub _TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles _TreeView.AfterSelect

        ' Only TS_TreeNode selections are kept; any other node type clears the stored node.
        If TypeOf e.Node Is TS_TreeNode Then
            ClickedNode = e.Node
        Else
            ClickedNode = Nothing
        End If
    End Sub

    Private Sub Tree_ContextMenue_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Opening

        If TypeOf Me.SourceControl Is TS_TreeView Then
            ' Assigning here also attaches this menu's AfterSelect and KeyDown handlers to this
            ' tree view.
            Me.TreeView = Me.SourceControl
            Dim Menu = GetContextMenuList()
            ' When no list comes back, for example when no bindable object is under the clicked
            ' node, the previous items stay as they were.
            If Not Menu Is Nothing Then
                Me.Items.Clear()
                For Each i In Menu
                    If Not i Is Nothing Then
                        Me.Items.Add(i)
                    End If
                Next
            End If

        End If

    End Sub

    Public Function GetContextMenuList() As List(Of System.Windows.Forms.ToolStripItem)

        ' TreeView must already be assigned. A clicked node without a Tag, or whose Tag is not
        ' I_TreeNodeBindable, yields Nothing.
        If Not Me.TreeView.ClickedNode Is Nothing AndAlso Not Me.TreeView.ClickedNode.Tag Is Nothing Then

            If TypeOf Me.TreeView.ClickedNode.Tag Is Tree.I_TreeNodeBindable Then
                Dim nb As Tree.I_TreeNodeBindable = Me.TreeView.ClickedNode.Tag
                Dim Menu As New List(Of System.Windows.Forms.ToolStripItem)()
                Dim SubNodes As List(Of Tree.NodeBindable_ObjectList) = nb.GetSubNodeClasses
                If Not SubNodes Is Nothing Then
                    For Each sn In SubNodes
                        If sn Is Nothing Then Continue For
                        ' Each entry learns the node it is offered for before any of its handlers
                        ' can run.
                        sn.ClickedNode = Me.TreeView.ClickedNode

                        ' And evaluates both sides. An entry with an ObjectList but AllowAdd False
                        ' falls through to the Handler branch. An entry with AllowAdd True whose
                        ' ObjectList is neither a generic instance nor a Type gets no item at all.
                        If Not (sn.ObjectList Is Nothing) And sn.AllowAdd Then
                            If sn.ObjectList.GetType.IsGenericType Then
                                Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem(sn.Add_Text, sn.Add_Image, New EventHandler(AddressOf MenuItem_Add_Click))
                                ' The Tag carries the entry so MenuItem_Add_Click can read its
                                ' ClassType from the sender.
                                MenuItem.Tag = sn
                                Menu.Add(MenuItem)
                            ElseIf TypeOf sn.ObjectList Is Type Then
                                Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem(sn.Add_Text, sn.Add_Image, New EventHandler(AddressOf MenuItem_Add_Click))
                                MenuItem.Tag = sn
                                Menu.Add(MenuItem)
                            End If
                        ElseIf Not (sn.Handler Is Nothing) Then
                            Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem(sn.Add_Text, sn.Add_Image, sn.Handler)
                            MenuItem.Tag = sn
                            Menu.Add(MenuItem)
                        End If

                    Next
                End If
                ' A separator is added only when something precedes it; with no add entries and no
                ' object items, the expand and collapse entries come first.
                If Menu.Count > 0 Then Menu.Add(New ToolStripSeparator)
                Menu.AddRange(nb.ToolStripItems)
                If Menu.Count > 0 Then Menu.Add(New ToolStripSeparator)

                ' Created once and reused on every opening, so the Handles clause stays wired to
                ' the same instance; its Name "EXPANDALL" is what PerformKey matches.
                If MenuItem_EXPANDALL Is Nothing Then
                    MenuItem_EXPANDALL = New System.Windows.Forms.ToolStripMenuItem("Alles aufklappen", Nothing, Nothing, "EXPANDALL")
                End If
                Menu.Add(MenuItem_EXPANDALL)

                If MenuItem_COLLAPS Is Nothing Then
                    MenuItem_COLLAPS = New System.Windows.Forms.ToolStripMenuItem("Alles zuklappen", Nothing, Nothing, "COLLAPS")
                End If
                Menu.Add(MenuItem_COLLAPS)



                Return Menu


            End If

        Else
        End If
        Return Nothing
    End Function


    Private Sub _TreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _TreeView.KeyDown

        ' = binds tighter than And, so each test means Ctrl is held and the key matches. Delete is
        ' the only shortcut without Ctrl. SuppressKeyPress follows whether a matching menu entry
        ' was found.
        If e.Control And e.KeyCode = Keys.C Then
            e.SuppressKeyPress = Me.PerformKey("COPY")
        ElseIf e.Control And e.KeyCode = Keys.X Then
            e.SuppressKeyPress = Me.PerformKey("CUT")
        ElseIf e.Control And e.KeyCode = Keys.V Then
            e.SuppressKeyPress = Me.PerformKey("PASTE")
        ElseIf e.KeyCode = Keys.Delete Then
            e.SuppressKeyPress = Me.PerformKey("DELETE")
        ElseIf e.Control And e.KeyCode = Keys.Home Then
            e.SuppressKeyPress = Me.PerformKey("FIRST")
        ElseIf e.Control And e.KeyCode = Keys.Up Then
            e.SuppressKeyPress = Me.PerformKey("UP")
        ElseIf e.Control And e.KeyCode = Keys.Down Then
            e.SuppressKeyPress = Me.PerformKey("DOWN")
        ElseIf e.Control And e.KeyCode = Keys.End Then
            e.SuppressKeyPress = Me.PerformKey("LAST")
        ElseIf e.Control And e.KeyCode = Keys.L Then
            e.SuppressKeyPress = Me.PerformKey("LOAD")
        ElseIf e.Control And e.KeyCode = Keys.S Then
            e.SuppressKeyPress = Me.PerformKey("SAVE_AS")
        End If

    End Sub

    Public Function PerformKey(ByVal FunctionName As String) As Boolean
        Try
            ' The list is rebuilt for the current clicked node, so only entries that node's object
            ' offers can be triggered.
            Dim List As List(Of System.Windows.Forms.ToolStripItem) = Me.GetContextMenuList()
            If List IsNot Nothing Then
                'Hole Menüpunkte
                For Each Item As System.Windows.Forms.ToolStripItem In List
                    If Item.Name = FunctionName Then
                        ' A disabled entry still returns True, so the key press is swallowed
                        ' without any action.
                        If Item.Enabled Then Item.PerformClick()
                        Return True
                    ElseIf TypeOf Item Is ToolStripMenuItem Then
                        'Durchsuche Untermenüpunkte
                        For Each sItem As System.Windows.Forms.ToolStripItem In DirectCast(Item, ToolStripMenuItem).DropDownItems
                            If sItem.Name = FunctionName Then
                                If sItem.Enabled Then sItem.PerformClick()
                                Return True
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            ' After a logged error the function falls through and returns the default False, as it
            ' also does when no name matches.
            Logging.TraceError(ex)
        End Try


    End Function

    Private Sub MenuItem_COLLAPS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_COLLAPS.Click
        If Not Me.TreeView.ClickedNode Is Nothing AndAlso Me.TreeView.ClickedNode.Tag IsNot Nothing Then
            ' Collapses only the clicked node, and only when that node carries a Tag.
            Me.TreeView.ClickedNode.Collapse()
        End If
    End Sub
    Private Sub MenuItem_EXPANDALL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_EXPANDALL.Click
        ' BeginUpdate and EndUpdate suspend redrawing while ExpandAll opens every descendant;
        ' EndUpdate runs even when no node qualifies.
        Me.TreeView.BeginUpdate()
        If Not Me.TreeView.ClickedNode Is Nothing AndAlso Me.TreeView.ClickedNode.Tag IsNot Nothing Then
            Me.TreeView.ClickedNode.ExpandAll()

        End If
        Me.TreeView.EndUpdate()
    End Sub
    Private Sub MenuItem_Add_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.TreeView.ClickedNode Is Nothing AndAlso Me.TreeView.ClickedNode.Tag IsNot Nothing AndAlso TypeOf Me.TreeView.ClickedNode.Tag Is Tree.I_TreeNodeBindable Then
            Dim nb As Tree.I_TreeNodeBindable = Me.TreeView.ClickedNode.Tag
            ' sender is the menu item built in GetContextMenuList; its Tag is read late-bound to
            ' get the entry stored there.
            Dim subNB As Tree.NodeBindable_ObjectList = sender.Tag

            'Wenn Elemennt gefunden und hinzugefügt wurde, so wähle diesen
            Dim New_Element = nb.Paste(subNB.ClassType, nb)
            If Not New_Element Is Nothing Then

                If Not Me.TreeView.ClickedNode Is Nothing Then
                    ' Expanding first makes the new child node visible before it is selected.
                    Me.TreeView.ClickedNode.Expand()
                    For Each n As System.Windows.Forms.TreeNode In Me.TreeView.ClickedNode.Nodes
                        ' Matching is by reference: the first node whose Tag is the very object
                        ' returned by Paste becomes selected.
                        If n.Tag Is New_Element Then
                            Me.TreeView.SelectedNode = n
                            Exit Sub
                        End If
                    Next

                    ' When the new object is not a direct child, the clicked node's siblings are
                    ' searched instead; a root node has no parent, so then nothing is selected.
                    If Not Me.TreeView.ClickedNode.Parent Is Nothing Then
                        For Each n As System.Windows.Forms.TreeNode In Me.TreeView.ClickedNode.Parent.Nodes
                            If n.Tag Is New_Element Then
                                Me.TreeView.SelectedNode = n
                                Exit Sub
                            End If
                        Next
                    End If
                End If

            End If

        End If
    End Sub


End Class
