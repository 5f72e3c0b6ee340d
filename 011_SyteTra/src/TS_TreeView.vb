''' <summary>
''' A tree view control that draws its own nodes, keeps parent check marks in step with their
''' children, and loads child nodes only when a node is expanded. OnDrawNode paints each node's text
''' and then draws over the checkbox area with an image chosen by the node's CheckBoxOverPaintState.
''' CalcMixedCheckState sets that state bottom-up from the leaf Checked values. AfterCheck copies a
''' node's check to all its descendants and then calls CalcMixedCheckState. The shared _Checking
''' flag stops the Checked changes made during that work from starting the propagation again.
''' </summary>
Public Class TS_TreeView

#Region "Modificationhandling"
    'Bereitstellung eines Events, das anderern Komponenten signalisiert, daß irgendein
    'Knoten im Baum in irgendeiner Form modifiziert wurde
    Public Event UnsavedModification(ByVal sender As Object, ByVal e As EventArgs)
#End Region
    ''' <summary>
    ''' Set by both AfterSelect and NodeMouseClick; Nothing when the node involved is not a
    ''' TS_TreeNode.
    ''' </summary>
    Private _ClickedNode As TS_TreeNode

    ''' <summary>
    ''' Lets node code report a change through this control's event without needing its own access
    ''' to the event.
    ''' </summary>
    Public Sub SendUnsavedModification(ByVal Sender As Object)
        RaiseEvent UnsavedModification(Sender, New EventArgs())
    End Sub

#Region "Create / Destroy"
    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub
#End Region

    ''' <summary>
    ''' Hidden from the designer's property grid because the value only exists at run time.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ClickedNode() As TS_TreeNode
        Get
            Return _ClickedNode
        End Get
    End Property

    ''' <summary>
    ''' Depth-first preorder with each root followed by all its descendants; roots A (children B, C)
    ''' and D give A, B, C, D.
    ''' </summary>
    Public Function AllNodes() As System.Windows.Forms.TreeNode()
        Dim Liste As New ArrayList
        For Each Node As TreeNode In Nodes
            Liste.Add(Node)
            GetNodes(Node, Liste)
        Next

        Return CType(Liste.ToArray(GetType(System.Windows.Forms.TreeNode)), System.Windows.Forms.TreeNode())
    End Function

    ''' <summary>
    ''' Unlike the parameterless overload, ParentNode itself is not included, so a leaf gives an
    ''' empty array; AfterCheck relies on this to touch only descendants.
    ''' </summary>
    Public Function AllNodes(ByVal ParentNode As TreeNode) As System.Windows.Forms.TreeNode()
        Dim Liste As New ArrayList
        GetNodes(ParentNode, Liste)
        Return CType(Liste.ToArray(GetType(System.Windows.Forms.TreeNode)), System.Windows.Forms.TreeNode())
    End Function

    ''' <summary>
    ''' Appends recursively to the caller's list, so several calls can collect into one list.
    ''' </summary>
    Public Sub GetNodes(ByVal ParentNode As TreeNode, ByVal List As ArrayList)
        For Each Node As TreeNode In ParentNode.Nodes
            List.Add(Node)
            GetNodes(Node, List)
        Next
    End Sub

    ''' <summary>
    ''' unkown is the starting value before any child has been seen.
    ''' </summary>
    Public Enum MixedStates
        unkown
        all
        none
        mixed
    End Enum
    ''' <summary>
    ''' Roots with children are recomputed recursively, while leaf roots are painted from their own
    ''' Checked. _Checking makes AfterCheck ignore the Checked writes, and BeginUpdate/EndUpdate
    ''' hold off redrawing until all states are set.
    ''' </summary>
    Public Sub CalcMixedCheckState()
        BeginUpdate()
        _Checking = True
        For Each SubNode As TS_TreeNode In Nodes
            If SubNode.Nodes.Count > 0 Then
                Me.CalcMixedCheckState(SubNode)
            Else
                SubNode.CheckBoxOverPaintState = TS_TreeNode.CheckBoxOverPaintStates.ShowLikeChecked
            End If
        Next
        _Checking = False
        EndUpdate()
    End Sub
    ''' <summary>
    ''' When False, parents only get the painted state and their Checked is left alone, and
    ''' AfterCheck does no propagation.
    ''' </summary>
    Public ManageMixCheckState As Boolean = True
    ''' <summary>
    ''' Folds the children into one state: the first child turns unkown into all or none, and any
    ''' later disagreement turns it into mixed, which no branch leaves. With children checked and
    ''' unchecked, the first gives all and the second gives mixed. A node without children stays
    ''' unkown and is painted Unchecked.
    ''' </summary>
    Public Function CalcMixedCheckState(ByVal ParentNode As TS_TreeNode) As MixedStates
        Dim i As MixedStates = MixedStates.unkown
        For Each SubNode As TS_TreeNode In ParentNode.Nodes
            If SubNode.Nodes.Count > 0 Then
                Dim x As MixedStates = CalcMixedCheckState(SubNode)
                If (x = MixedStates.mixed) Then
                    i = MixedStates.mixed
                ElseIf (x = MixedStates.all And i = MixedStates.unkown) Then
                    i = MixedStates.all
                ElseIf (x = MixedStates.none And i = MixedStates.unkown) Then
                    i = MixedStates.none
                ElseIf (x = MixedStates.none And i = MixedStates.all) Then
                    i = MixedStates.mixed
                ElseIf (x = MixedStates.all And i = MixedStates.none) Then
                    i = MixedStates.mixed
                End If
            Else
                If SubNode.Checked And i = MixedStates.unkown Then
                    i = MixedStates.all
                ElseIf SubNode.Checked And i = MixedStates.none Then
                    i = MixedStates.mixed
                ElseIf Not SubNode.Checked And i = MixedStates.unkown Then
                    i = MixedStates.none
                ElseIf Not SubNode.Checked And i = MixedStates.all Then
                    i = MixedStates.mixed
                End If
                ' Leaves are painted from their own Checked value.
                SubNode.CheckBoxOverPaintState = TS_TreeNode.CheckBoxOverPaintStates.ShowLikeChecked
            End If
        Next
        ' A mixed parent is unchecked, so a parent counts as checked only when every leaf below it
        ' is checked.
        If (i = MixedStates.mixed) Then
            ParentNode.CheckBoxOverPaintState = TS_TreeNode.CheckBoxOverPaintStates.Mixed
            If ManageMixCheckState Then
                ParentNode.Checked = False
            End If
        ElseIf (i = MixedStates.all) Then
            ParentNode.CheckBoxOverPaintState = TS_TreeNode.CheckBoxOverPaintStates.Checked
            If ManageMixCheckState Then
                ParentNode.Checked = True
            End If
        Else
            ParentNode.CheckBoxOverPaintState = TS_TreeNode.CheckBoxOverPaintStates.Unchecked
            If ManageMixCheckState Then
                ParentNode.Checked = False
            End If
        End If
        Return i
    End Function
    Public Sub SelectTreeBoundObject(ByVal NodeObject As SyteTra.Tree.I_TreeNodeBindable)

    End Sub

    ''' <summary>
    ''' The text is measured so that the highlight covers only the text plus 4 px, starting 1 px
    ''' right of the node bounds. If any step throws, the default drawing is used instead.
    ''' </summary>
    Protected Overrides Sub OnDrawNode(ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs)
        Try

            Dim s As String = e.Node.Text
            ' "a" CrLf "b" becomes "a b"; the double-space replace runs once, so four spaces still
            ' leave two.
            s = s.Replace(ControlChars.CrLf, " ").Replace(ControlChars.Lf, " ").Replace("  ", " ")

            ' Caps the drawn and measured text at 300 characters plus " ...".
            If s.Length > 300 Then
                s = s.Substring(0, 300) & " ..."
            End If

            Dim tf As TextFormatFlags = TextFormatFlags.NoPadding

            Dim sz As Size = New Size(Integer.MaxValue, Integer.MaxValue)
            Dim bnd As Rectangle = New Rectangle(e.Bounds.X + 1, e.Bounds.Y, TextRenderer.MeasureText(e.Graphics, s, Me.Font, sz, tf).Width + 4, e.Bounds.Height)

            If e.Node.IsVisible Then

                e.DrawDefault = False
                ' The selected node uses system highlight colours when the control has focus and
                ' light gray otherwise.
                If Not Me.SelectedNode Is Nothing AndAlso e.Node Is Me.SelectedNode Then
                    If Me.Focused Then
                        e.Graphics.FillRectangle(SystemBrushes.Highlight, bnd)
                        TextRenderer.DrawText(e.Graphics, s, Me.Font, bnd, SystemColors.HighlightText, SystemColors.Highlight, tf)
                    Else
                        e.Graphics.FillRectangle(Brushes.LightGray, bnd)
                        TextRenderer.DrawText(e.Graphics, s, Me.Font, bnd, Me.ForeColor, Color.LightGray, tf)
                    End If
                Else
                    Using br As New SolidBrush(Me.BackColor)
                        e.Graphics.FillRectangle(br, bnd)
                    End Using
                    TextRenderer.DrawText(e.Graphics, s, Me.Font, bnd, Me.ForeColor, Me.BackColor, tf)
                End If


                If TypeOf e.Node Is TS_TreeNode Then
                    Dim tn As TS_TreeNode = CType(e.Node, TS_TreeNode)
                    ' Each image is drawn one ItemHeight left of the text rectangle and 2 px down,
                    ' which covers the native checkbox.
                    Select Case tn.CheckBoxOverPaintState
                        Case TS_TreeNode.CheckBoxOverPaintStates.Checked
                            bnd.Offset(-ItemHeight, 2)
                            e.Graphics.DrawImage(My.Resources.icon_16x16_checked, bnd.Location)
                        Case TS_TreeNode.CheckBoxOverPaintStates.Unchecked
                            bnd.Offset(-ItemHeight, 2)
                            e.Graphics.DrawImage(My.Resources.icon_16x16_unchecked, bnd.Location)
                        Case TS_TreeNode.CheckBoxOverPaintStates.ShowLikeChecked
                            If tn.Checked Then
                                bnd.Offset(-ItemHeight, 2)
                                e.Graphics.DrawImage(My.Resources.icon_16x16_checked, bnd.Location)
                            Else
                                bnd.Offset(-ItemHeight, 2)
                                e.Graphics.DrawImage(My.Resources.icon_16x16_unchecked, bnd.Location)
                            End If
                        Case TS_TreeNode.CheckBoxOverPaintStates.Mixed
                            bnd.Offset(-ItemHeight, 2)
                            e.Graphics.DrawImage(My.Resources.icon_16x16_checked_mixed, bnd.Location)
                        ' Covers the checkbox slot with white and draws the tree line across it,
                        ' so the node looks as if it had no checkbox.
                        Case TS_TreeNode.CheckBoxOverPaintStates.Hide
                            bnd.Offset(-ItemHeight, 0)
                            e.Graphics.FillRectangle(Brushes.White, bnd)
                            Using LinePen As New Pen(Me.LineColor, 1)
                                e.Graphics.DrawLine(LinePen, bnd.Left - Me.Indent + 12, bnd.Top + bnd.Height \ 2, bnd.Left + bnd.Width, bnd.Top + bnd.Height \ 2)
                            End Using

                    End Select
                    '
                    If Not tn.Image Is Nothing Then
                        ' The node image goes in an ItemHeight-sized square directly left of the
                        ' node bounds.
                        bnd = e.Bounds
                        bnd.Offset(-ItemHeight, 0)
                        bnd.Height = ItemHeight
                        bnd.Width = ItemHeight
                        If Not tn.Image Is Nothing Then
                            e.Graphics.DrawImage(tn.Image, bnd)
                        End If
                        '
                        If Not tn.Image2 Is Nothing Then
                            ' Inflate(-2,-2) then Offset(2,2) gives an overlay 4 px smaller that
                            ' starts 4 px further right and down, so its right and bottom edges
                            ' match the main image.
                            Dim bnd2 As Rectangle = bnd
                            bnd2.Inflate(-2, -2)
                            bnd2.Offset(2, 2)
                            e.Graphics.DrawImage(tn.Image2, bnd2)
                        End If
                        '
                        If tn.ShowWarningImage Then
                            ' Drawn only when a node image exists, because it sits inside that
                            ' check.
                            e.Graphics.DrawImage(My.Resources.Warning, e.Bounds.X - 25, e.Bounds.Y)
                        End If
                        '
                        If tn.Inactive Then
                            ' White at alpha 160 over the 16x16 area left of the text fades the
                            ' icon of an inactive node.
                            Using VeilBrush As New SolidBrush(Color.FromArgb(160, Color.White))
                                e.Graphics.FillRectangle(VeilBrush, e.Bounds.X - 16, e.Bounds.Y, 16, 16)
                            End Using
                        End If
                    End If
                    ' The bound object paints its own extras. The width passed is the control
                    ' width minus 20 when the display rectangle is more than 8 px narrower than
                    ' the control, and the display width otherwise.
                    If TypeOf tn.Tag Is SyteTra.Tree.I_TreeNodeBindable Then
                        If Me.DisplayRectangle.Width < Me.Width - 8 Then
                            CType(tn.Tag, SyteTra.Tree.I_TreeNodeBindable).OnDrawNode(e, Me.Width - 20)
                        Else
                            CType(tn.Tag, SyteTra.Tree.I_TreeNodeBindable).OnDrawNode(e, Me.DisplayRectangle.Width)
                        End If
                    End If


                End If

            End If

        Catch ex As Exception
            e.DrawDefault = True

            MyBase.OnDrawNode(e)
        End Try
    End Sub

    ''' <summary>
    ''' Guard against re-entry, shared by AfterCheck and CalcMixedCheckState.
    ''' </summary>
    Dim _Checking As Boolean
    ''' <summary>
    ''' Setting tn.Checked raises AfterCheck again, and those nested calls return at the _Checking
    ''' test. Exceptions are swallowed so that the flag is always reset afterwards.
    ''' </summary>
    Private Sub TS_TreeView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Me.AfterCheck
        If Not ManageMixCheckState Then Exit Sub
        If Not Me.CheckBoxes Then Exit Sub
        If _Checking Then Exit Sub
        _Checking = True
        Try
            For Each tn As TreeNode In AllNodes(e.Node)
                tn.Checked = e.Node.Checked
            Next
            CalcMixedCheckState()

        Catch ex As Exception

        End Try
        _Checking = False
    End Sub

    Private Sub TS_TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Me.AfterSelect
        If TypeOf e.Node Is TS_TreeNode Then
            _ClickedNode = CType(e.Node, TS_TreeNode)
        Else
            _ClickedNode = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Creates the sub-nodes of the expanded node and of each of its children, so that each child
    ''' already knows whether it can be expanded. The wait cursor is shown while this runs.
    ''' </summary>
    Private Sub TS_TreeView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Me.BeforeExpand
        If TypeOf e.Node Is TS_TreeNode Then
            Dim tn As TS_TreeNode = CType(e.Node, TS_TreeNode)
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            If Not tn.SubNodesCreated Then
                tn.CreateSubNodes(1)
            End If
            For Each x As TS_TreeNode In e.Node.Nodes
                If Not x.SubNodesCreated Then
                    x.CreateSubNodes(1)
                End If
            Next
            Me.Cursor = System.Windows.Forms.Cursors.Default

            tn = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Clears BoundedObject and Tag on every TS_TreeNode so the nodes no longer refer to their
    ''' bound objects; any error is logged rather than thrown.
    ''' </summary>
    Private Sub TS_TreeView_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            For Each x As System.Windows.Forms.TreeNode In AllNodes()
                If TypeOf x Is TS_TreeNode Then
                    CType(x, TS_TreeNode).BoundedObject = Nothing
                    x.Tag = Nothing
                End If
            Next
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also fires for clicks that do not change the selection, such as right-clicks, so ClickedNode
    ''' follows the last node clicked.
    ''' </summary>
    Private Sub TS_TreeView_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Me.NodeMouseClick
        Try
            If TypeOf e.Node Is TS_TreeNode Then
                _ClickedNode = CType(e.Node, TS_TreeNode)
            Else
                _ClickedNode = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private _VisibleNodeTypes As List(Of Type)
    <System.ComponentModel.Browsable(False)> _
    Public Property VisibleNodeTypes() As List(Of Type)
        Get
            Return _VisibleNodeTypes
        End Get
        Set(ByVal value As List(Of Type))
            _VisibleNodeTypes = value
        End Set

    End Property


End Class
