' Shows a tree of checkable nodes and reports which bound objects are checked. Create rebuilds the
' tree from Root_Objects. Each check change restarts a 100 ms timer, so a burst of checks produces
' one SelectionChanged event. That event carries the distinct objects bound to checked leaf nodes.
' Between BeginUpdate and EndUpdate, check changes start no timer, and EndUpdate raises the event
' once, immediately.
Imports SyteTra

Public Class SelectionTree

    Public Event SelectionChanged(ByVal List As List(Of Object))

    Public Property Root_Object() As Tree.I_TreeNodeBindable
        Get

        End Get
        Set(ByVal value As Tree.I_TreeNodeBindable)

        End Set
    End Property


    Private _Root_Objects As New List(Of Tree.I_TreeNodeBindable)
    Public Property Root_Objects() As List(Of Tree.I_TreeNodeBindable)
        Get
            Return _Root_Objects
        End Get
        Set(ByVal value As List(Of Tree.I_TreeNodeBindable))
            ' Assigning Nothing is ignored, so this setter never makes the backing list Nothing.
            If Not value Is Nothing Then _Root_Objects = value
        End Set
    End Property

    Private Checking As Boolean

    Public Sub Create()

        Try
            TreeView.BeginUpdate()
            Dim nodes() As TreeNode
            nodes = TreeView.AllNodes
            ' Clears each old node's BoundedObject and Tag before Clear, so the discarded nodes
            ' stop holding the bound objects.
            For Each tsn As TS_TreeNode In nodes
                tsn.BoundedObject = Nothing
                tsn.Tag = Nothing
            Next
            TreeView.Nodes.Clear()
            If Not _Root_Objects Is Nothing Then

                For Each ler As Tree.I_TreeNodeBindable In Root_Objects
                    Dim tsn As New TS_TreeNode(ler)
                    tsn.CreateSubNodes(999)
                    TreeView.Nodes.Add(tsn)
                    ' After the first Add the count is never zero, so the first root is expanded
                    ' on every iteration.
                    If TreeView.Nodes.Count > 0 Then TreeView.Nodes(0).Expand()
                Next
            End If
            TreeView.EndUpdate()
            ' Runs after EndUpdate, once all roots have been added.
            TreeView.CalcMixedCheckState()
        Catch ex As Exception
            ' Closes the BeginUpdate on failure as well, so the tree is not left in update mode.
            TreeView.EndUpdate()
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub Permission_TreeView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterCheck
        ' Debounce: each check stops and restarts the timer. For example, three checks 50 ms apart
        ' give a single tick 100 ms after the last one.
        If Not _Updating Then
            Me.Timer_Selected.Stop()
            Me.Timer_Selected.Interval = 100
            Me.Timer_Selected.Start()
        End If
    End Sub


    Private _Updating As Boolean = False
    Public Sub BeginUpdate()
        _Updating = True
    End Sub
    Public Sub EndUpdate()
        _Updating = False
        ' Raises SelectionChanged at once rather than waiting for the timer.
        Timer_Selected_Tick(Nothing, Nothing)
    End Sub



    Private Sub Permission_TreeView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView.MouseUp


    End Sub

    Private Sub Timer_Selected_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_Selected.Tick


        Me.Timer_Selected.Stop()



        Dim tns_List As New List(Of Object)

        Dim nodes() As TreeNode
        nodes = TreeView.AllNodes
        For Each tsn As TS_TreeNode In nodes
            If tsn.Checked Then
                ' Only leaf nodes count. If the same object is bound to two checked leaves, it is
                ' listed once.
                If tsn.Nodes.Count = 0 AndAlso Not tns_List.Contains(tsn.BoundedObject) Then
                    tns_List.Add(tsn.BoundedObject)
                End If

            End If

        Next
        RaiseEvent SelectionChanged(tns_List)
    End Sub
End Class
