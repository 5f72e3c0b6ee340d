' Connects a WinForms TreeView to TS_Node objects kept in each TreeNode's Tag and drives them from
' tree events. Expanding loads sub nodes lazily. Selecting records the selection and activates the
' node, with a delay for keyboard moves. Mouse down sets the context menu and starts a short
' auto-expand timer. The handlers skip nodes whose Tag's direct base class is not TS_Node or whose
' TreeHandler is another handler instance, so several handlers can share one tree. FindNode walks
' backslash-separated key paths, and SetSelectionValue pushes the right-clicked nodes into the
' SelectionView.
Namespace Tree
Public Class TS_TreeHandler2

    Public Event Action(ByVal ActionClass As Object)
    Public Event ItemChanged()

    Public WithEvents Tree As System.Windows.Forms.TreeView
    Private WithEvents mMDIForm As Form
    Private WithEvents TimerDelay As System.Windows.Forms.Timer

    Private colImages As Collection

    Public mPanel As Panel

    Private ID As Integer

    ''' <summary>
    ''' True while FindNode searches, and already False again when a requested activation runs.
    ''' </summary>
    Public IsWorking As Boolean
    Public ControlCollection As New Collection

    Public WithEvents Timer_AutoExpand As New Timer


    Sub ActionSend(ByVal ActionClass As Object)
        RaiseEvent Action(ActionClass)
    End Sub

    Sub New(ByVal cTree As System.Windows.Forms.TreeView, ByVal MDIForm As Form, ContainerPanel As Panel)
        MyBase.New()
        ' Absolute tick count, used only to tell handler instances apart in the log line below.
        ID = Math.Abs(Environment.TickCount)
        WriteLine("New TreeHandler " & ID)
        Tree = cTree
        mMDIForm = MDIForm
        colImages = New Collection
        mPanel = ContainerPanel
    End Sub

    ''' <summary>
    ''' Adds the node at the top of the tree. HasSubNodes is handed to SubNodesExists only after the
    ''' node has been added.
    ''' </summary>
    Sub RootNode(ByVal Node As TS_Node, Optional ByVal HasSubNodes As Boolean = True)
        Node.Add(Me, Nothing)
        Node.SubNodesExists(HasSubNodes)
    End Sub

    Sub RootNode(ByVal Node As TS_Node, ByVal ParentNode As System.Windows.Forms.TreeNode, Optional ByVal HasSubNodes As Boolean = True)
        Node.Add(Me, ParentNode)
        Node.SubNodesExists(HasSubNodes)
    End Sub

    Private Sub TimerDelay_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerDelay.Tick
        On Error Resume Next

        ' Stopped first so it fires once per keyboard selection. It then activates whatever node
        ' is selected at that moment, which is not necessarily the one that started the timer.
        TimerDelay.Stop()
        Dim mNode2 As TS_Node = Me.Tree.SelectedNode.Tag
        If mNode2 Is Nothing Then Exit Sub
        mNode2.Node_Activate()
        Tree.Focus()
    End Sub

    Private Sub Tree_AfterCollapse(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles Tree.AfterCollapse
        Timer_AutoExpand.Stop()
    End Sub

    Private Sub mTree_BeforeExpand(sender As Object, e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Tree.BeforeExpand
        Try
            ' Only a Tag whose direct base class is TS_Node passes. A Nothing Tag throws and ends
            ' in TraceError.
            If Not e.Node.Tag.GetType.BaseType.Equals(GetType(TS_Node)) Then Exit Sub
            Dim mNode As TS_Node = e.Node.Tag
            If mNode Is Nothing Then Exit Sub
            If Not mNode.TreeHandler Is Me Then Exit Sub ' Verwendet oberen Treehandler

            WriteLine("---------->   Before Expand")
            ' Sub nodes are built on first expansion only, and IsLoaded keeps later expansions
            ' from loading again.
            If mNode.IsLoaded = False Then mNode.SubNodes(Nothing)
        Catch ex As Exception
            TraceError(ex)
        End Try

    End Sub

    Private Sub mTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree.AfterSelect
        Try


            If Not e.Node.Tag.GetType.BaseType.Equals(GetType(TS_Node)) Then Exit Sub
            Dim mNode As TS_Node = e.Node.Tag
            If mNode Is Nothing Then Exit Sub
            If Not mNode.TreeHandler Is Me Then Exit Sub ' Verwendet oberen Treehandler
            SelectedObject = e.Node.Tag
            Me.SelectedItems = e.Node

            ' Keyboard moves restart a 250 ms timer, so holding an arrow key activates only the
            ' node where the user stops. Mouse selections are not activated here, and any other
            ' action activates at once.
            If e.Action = TreeViewAction.ByKeyboard Then
                ' Created on first use, and assigning the WithEvents field hooks up
                ' TimerDelay_Tick.
                If TimerDelay Is Nothing Then TimerDelay = New Windows.Forms.Timer
                TimerDelay.Stop()
                TimerDelay.Interval = 250
                TimerDelay.Start()
            ElseIf e.Action = TreeViewAction.ByMouse Then
                ' Just only MouseDown

            Else
                mNode.Node_Activate()
            End If

            Tree.ContextMenuStrip = mNode.GetContextMenuStrip

        Catch ex As Exception
            TraceError(ex)
        End Try

    End Sub

    Private Sub mTree_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Tree.MouseDown
        Try
            ' Gives the node being left its NodeLeave call before the click is handled. A Tag that
            ' cannot be used as a TS_Node raises and is only traced.
            If Me.Tree.SelectedNode IsNot Nothing Then
                Dim mNC As TS_Node = Me.Tree.SelectedNode.Tag
                mNC.NodeLeave()
            End If
        Catch ex As Exception
            TraceError(ex)
        End Try
        ' Cleared first, so a click on empty space or on a node of another handler shows no menu.
        Tree.ContextMenuStrip = Nothing
        Dim mNode As TreeNode
        Try
            mNode = Me.Tree.GetNodeAt(e.X, e.Y)
            If mNode Is Nothing Then Exit Sub
            If Not mNode.Tag.GetType.BaseType.Equals(GetType(TS_Node)) Then Exit Sub

            Dim mNC As TS_Node = mNode.Tag
            If mNC Is Nothing Then Exit Sub
            If Not mNC.TreeHandler Is Me Then Exit Sub


            If e.Button = Windows.Forms.MouseButtons.Right Then
                Tree.ContextMenuStrip = mNC.GetContextMenuStrip
            End If

            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' A collapsed node gets a 50 ms one-shot timer. Its Tick expands the node kept in
                ' the timer's Tag, unless some node expanded or collapsed in between, which stops
                ' the timer.
                If mNode.IsExpanded = False Then
                    Timer_AutoExpand.Interval = 50
                    Timer_AutoExpand.Tag = mNode
                    Timer_AutoExpand.Start()
                End If
                Tree.SelectedNode = mNode
            End If

            If e.Button = Windows.Forms.MouseButtons.Right Then
                Tree.SelectedNode = mNode
                ' Right-click replaces the multi-selection with just this node, which
                ' SetSelectionValue later uses.
                SelectedNodes = New List(Of TS_Node)
                SelectedNodes.Add(mNC)
            End If


        Catch ex As Exception
            TraceError(ex)
        End Try

    End Sub

    Public Event SelectedItemChanged(ByVal FirstItem As Object)
    Public Property SelectedObject As Object
        Get
            Return mSelectedObject
        End Get
        Set(value As Object)
            ' The event fires before the new value is stored, so handlers reading SelectedObject
            ' still see the old one.
            If mSelectedObject IsNot value Then
                RaiseEvent SelectedItemChanged(value)
            End If

            mSelectedObject = value
        End Set
    End Property

    Public SelectedItems As Object

    Public Property SelectedNodes As List(Of TS_Node)
        Get
            Return mSelectedNodes
        End Get
        Set(value As List(Of TS_Node))
            mSelectedNodes = value
        End Set
    End Property


    Public Sub Refresh()
        ' Needs a selected object, since Nothing makes GetType throw.
        If Not SelectedObject.GetType.BaseType.Equals(GetType(TS_Node)) Then Exit Sub
        Dim mNode As TS_Node = SelectedObject
        mNode.Reload()
    End Sub

    ''' <summary>
    ''' Example: for FullKey Root\Sub\Leaf, GetFirstKey returns Root and leaves Sub\Leaf. The
    ''' top-level node Root is found, and its TS_Node is asked for Sub\Leaf together with
    ''' CreateNode. A single key Root returns the top-level node itself. Nothing comes back when no
    ''' top-level node has the key.
    ''' </summary>
    Public Function FindNode(FullKey As String, Optional CreateNode As Boolean = False, Optional ActivateNode As Boolean = False, Optional SelectNode As Boolean = True) As TreeNode
        IsWorking = True

        Dim mNode As TreeNode = Nothing
        Try
            Dim Key As String = GetFirstKey(FullKey)

            If Key <> "" Then
                ' Only top-level nodes are searched here, and deeper levels are left to the node's
                ' own FindNode.
                If Tree.Nodes.ContainsKey(Key) Then
                    mNode = Tree.Nodes(Key)
                    If FullKey <> "" Then
                        If mNode.Tag.GetType.BaseType.Equals(GetType(TS_Node)) Then
                            Dim hNode As TS_Node = mNode.Tag
                            mNode = hNode.FindNode(FullKey, CreateNode)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            TraceError(ex)
        End Try
        If mNode IsNot Nothing Then
            If SelectNode Or ActivateNode Then Me.Tree.SelectedNode = mNode
            If ActivateNode Then
                ' IsWorking is already False while Node_Activate runs.
                IsWorking = False
                Try
                    mNode.Tag.Node_Activate()
                Catch ex As Exception
                    TraceError(ex)
                End Try
            End If

        End If
        IsWorking = False
        Return mNode
    End Function

    Private mSelectionView As SelectionView
    Private mSelectedObject As Object
    Private mSelectedNodes As List(Of TS_Node)

    Public Property SelectionView As SelectionView
        Set(value As SelectionView)
            mSelectionView = value
        End Set
        Get
            Return mSelectionView
        End Get
    End Property

    Sub SetSelectionListView(ByVal ListView As Windows.Forms.ListView)
        ' Just Interface
    End Sub


    ''' <summary>
    ''' Drawing is handed to the node. The event fires only when the tree's DrawMode is one of the
    ''' owner-draw modes.
    ''' </summary>
    Private Sub Tree_DrawNode(sender As Object, e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles Tree.DrawNode
        Try
            Dim mNode As TS_Node = e.Node.Tag
            If mNode IsNot Nothing Then
                mNode.DrawNode(sender, e)
            End If
        Catch ex As Exception
            TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes Value to every node in SelectedNodes and to the selection view inside
    ''' BeginUpdate/EndUpdate, then raises ItemChanged once. A missing view or node list raises and
    ''' is only traced.
    ''' </summary>
    Sub SetSelectionValue(Value As Integer)
        Dim mView As SelectionView = Me.SelectionView
        Try
            mView.ListView.BeginUpdate()
            For Each hNode As TS_Node In SelectedNodes

                hNode.Selected = Value
                mView.Add(hNode, Value)

            Next
            mView.ListView.EndUpdate()
            mView = Nothing

            RaiseEvent ItemChanged()
        Catch ex As Exception
            TraceError(ex)
        End Try
    End Sub

    Private Sub Timer_AutoExpand_Tick(sender As Object, e As System.EventArgs) Handles Timer_AutoExpand.Tick
        Dim mNode As TreeNode = Timer_AutoExpand.Tag
        Timer_AutoExpand.Stop()

        Try
            ' Root nodes are never auto-expanded, only nodes with a parent. On an error the timer
            ' is disposed.
            If mNode.Parent IsNot Nothing Then
                If mNode.IsExpanded = False Then
                    mNode.Expand()
                End If
            End If

        Catch ex As Exception
            Timer_AutoExpand.Dispose()
        End Try
    End Sub

    Private Sub Tree_Click(sender As Object, e As System.EventArgs) Handles Tree.Click

    End Sub

    Private Sub Tree_NodeMouseClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Tree.NodeMouseClick

    End Sub

    Private Sub Tree_AfterExpand(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles Tree.AfterExpand
        Timer_AutoExpand.Stop()


    End Sub

    Private Sub Tree_BeforeSelect(sender As Object, e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Tree.BeforeSelect
        Try
            ' Together with MouseDown, this gives the outgoing node a NodeLeave call before any
            ' selection change, including keyboard ones.
            If Me.Tree.SelectedNode IsNot Nothing Then
                Dim mNC As TS_Node = Me.Tree.SelectedNode.Tag
                mNC.NodeLeave()
            End If
        Catch ex As Exception
            TraceError(ex)
        End Try

    End Sub
End Class

Module TreeHelp
    ''' <summary>
    ''' Splits off the first path segment and shortens FullKey in place: "A\B\C" returns "A" and
    ''' leaves "B\C". A key without a backslash is returned whole and FullKey becomes empty. The
    ''' position is held in a Short, so the backslash must lie within the first 32767 characters.
    ''' </summary>
    Public Function GetFirstKey(ByRef FullKey As String) As String
        Dim mPos As Short = InStr(FullKey, "\")
        Dim mSingleKey As String = ""
        If mPos > 0 Then
            mSingleKey = Left(FullKey, mPos - 1)
            FullKey = Mid(FullKey, mPos + 1)
        Else
            mSingleKey = FullKey
            FullKey = ""
        End If
        Return mSingleKey
    End Function

    ''' <summary>
    ''' Returns the next node in depth-first pre-order: the first child if there is one. Otherwise
    ''' it climbs through the parents to the nearest node that has a next sibling and returns that
    ''' sibling. After the last node of the tree it returns Nothing.
    ''' </summary>
    Public Function NextNode(ByVal treeNode As TreeNode) As TreeNode
        If treeNode.Nodes.Count > 0 Then

            Return treeNode.Nodes(0)
        Else
            While treeNode.NextNode Is Nothing
                treeNode = treeNode.Parent
                If treeNode Is Nothing Then
                    Return Nothing
                End If
            End While
            Return treeNode.NextNode
        End If
    End Function
End Module
End Namespace
