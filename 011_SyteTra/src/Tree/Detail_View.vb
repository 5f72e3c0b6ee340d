' A user control that shows, beside a TS_TreeView, the editor control for the node the user
' selects. The tree's AfterSelect stores the node and, when the control sits visible on a form,
' runs the TimerSelectNode handler. That handler reads the node's Tag as an I_TreeNodeBindable,
' gets an editor by name from a cache through Custom_DetailControl and shows it through the
' ActiveDetailControl setter, which hides the other children of Panel_View. The cache dictionary
' is shared by Custom_DetailControl and Clear; the tree's BeforeSelect and AfterSelect are passed
' on as events of this control.
Imports System.ComponentModel


Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design


Namespace Tree

Public Class Detail_View
    ''' <summary>
    ''' The same event args object is passed on, so a subscriber that sets e.Cancel cancels the
    ''' tree's selection.
    ''' </summary>
    Public Event BeforeNodeSelected(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs)
    Public Event AfterNodeSelected(ByVal sender As Object, ByVal e As TreeViewEventArgs)

    ''' <summary>
    ''' Declared WithEvents, so assigning the TreeView property moves the Handles subscriptions from
    ''' the old tree to the new one.
    ''' </summary>
    Private WithEvents _TreeView As TS_TreeView
    ''' <summary>
    ''' Only TS_TreeNode instances are stored here (see _TreeView_AfterSelect), so the SelectetNode
    ''' property's conversion to TS_TreeNode holds.
    ''' </summary>
    Private _SelectetNode As TreeNode
    Private WithEvents _ActiveDetailControl As Control
    ''' <summary>
    ''' Editors keyed by I_TreeNodeBindable.DetailControlName, so nodes with the same name share one
    ''' editor instance.
    ''' </summary>
    Private _Custom_DetailyControls As New Dictionary(Of String, Control)


    Public Property TreeView() As TS_TreeView
        Get
            Return _TreeView
        End Get
        Set(ByVal value As TS_TreeView)
            _TreeView = value
        End Set
    End Property
    Public ReadOnly Property SelectetNode() As TS_TreeNode
        Get
            Return _SelectetNode
        End Get
    End Property


    Public Property ActiveDetailControl() As Control
        Get
            Return _ActiveDetailControl
        End Get
        Set(ByVal value As Control)
            _ActiveDetailControl = value
            ' DoEvents dispatches pending messages, which can run other event handlers of this
            ' control before the panel is rearranged.
            Windows.Forms.Application.DoEvents()

            If _ActiveDetailControl IsNot Nothing Then
                ' Every other panel child is hidden first, so at most the active editor stays
                ' visible.
                For Each ctr As Control In Panel_View.Controls
                    If Not ctr Is _ActiveDetailControl Then
                        ctr.Visible = False
                    End If
                Next

                Dim ctr2 As Control = _ActiveDetailControl
                ' A freshly built editor has no parent yet; it is docked and added to Panel_View,
                ' and a failure to add is logged while the setter carries on.
                If _ActiveDetailControl.Parent Is Nothing Then
                    ctr2.Dock = DockStyle.Fill
                    Try
                        Panel_View.Controls.Add(_ActiveDetailControl)
                    Catch ex As Exception
                        TraceError(ex)
                    End Try
                End If

                ' An editor parented elsewhere is detached first and then moved into Panel_View.
                If Not _ActiveDetailControl.Parent Is Panel_View Then
                    _ActiveDetailControl.Parent = Nothing
                    _ActiveDetailControl.Parent = Panel_View
                End If

                ' Docking, z-order and visibility are applied only once the editor's window handle
                ' exists.
                If ctr2.Created Then ctr2.Dock = DockStyle.Fill
                If ctr2.Created Then ctr2.BringToFront()
                If ctr2.Created Then ctr2.Visible = True
                ctr2 = Nothing

                For Each ctr3 As Control In Panel_View.Controls

                Next


            Else

                ' Nothing as the value hides all panel children; they stay in the panel and in the
                ' cache.
                For Each ctr3 As Control In Panel_View.Controls
                    ctr3.Visible = False
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the cached editor for Name or builds it with
    ''' ConfigClass.CreateDetailControl(Panel_View); for example, a second call with the same name
    ''' returns the same instance, and after that instance is disposed a new one is built. Nothing
    ''' is returned and nothing is cached when ConfigClass or the built control is Nothing.
    ''' </summary>
    Public ReadOnly Property Custom_DetailControl(ByVal Name As String, ByVal ConfigClass As I_TreeNodeBindable) As Control
        Get
            'Abfragen ob Controll aus _Custom_DetailyControls Dictionary


            If _Custom_DetailyControls.ContainsKey(Name) Then
                ' Created is False for disposed controls and also for controls whose handle is not
                ' created yet, and such entries are rebuilt.
                If Not _Custom_DetailyControls.Item(Name).Created Then
                    _Custom_DetailyControls.Remove(Name)
                End If
            End If

            If _Custom_DetailyControls.ContainsKey(Name) Then
                Return _Custom_DetailyControls.Item(Name)
            Else

                If Not ConfigClass Is Nothing Then
                    Dim CTR As Control = ConfigClass.CreateDetailControl(Panel_View)
                    If Not CTR Is Nothing Then
                        _Custom_DetailyControls.Add(Name, CTR)
                        If TypeOf CTR Is I_TreeNodeView Then
                            ' The tree reference is handed over only when the editor is built, so
                            ' a later change of the TreeView property does not reach cached
                            ' editors.
                            DirectCast(CTR, I_TreeNodeView).TreeView = _TreeView
                        End If
                        Return CTR
                    Else

                        Return Nothing
                    End If

                Else
                    Return Nothing
                End If

            End If
        End Get
    End Property

    Private Sub _TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles _TreeView.AfterSelect
        ' The event is raised before the node is stored, so handlers reading SelectetNode still
        ' see the previously selected node.
        RaiseEvent AfterNodeSelected(sender, e)
        If TypeOf e.Node Is TS_TreeNode Then
            _SelectetNode = e.Node
            ' When the control is not on a form or is hidden, only the node is stored and the
            ' detail area is left as it is.
            If Me.FindForm IsNot Nothing Then
                If Me.Visible Then
                    ' The tick handler ignores its arguments, so it is called directly with
                    ' Nothing.
                    TimerSelectNode_Tick(Nothing, Nothing)
                End If
            End If
        Else


        End If
    End Sub
    Public Sub Clear()
        ' Any exception is logged with TraceError instead of reaching the caller.
        Try
            Panel_View.Controls.Clear()
            ' Panel_View.Controls.Clear does not dispose the editors, so the cached ones are disposed
            ' here. Emptying the cache makes the next selection build new ones.
            For Each cachedCtr As Control In _Custom_DetailyControls.Values
                cachedCtr.Dispose()
            Next
            _Custom_DetailyControls.Clear()
        Catch ex As Exception
            TraceError(ex)
        End Try
      
    End Sub


    Private Sub TimerSelectNode_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerSelectNode.Tick
        ' Stopping first makes each timer start lead to a single refresh.
        TimerSelectNode.Stop()
        Dim frm As Form = Me.FindForm
        ' Without a node or a Tag the detail area is emptied, and the header is left unchanged.
        If Not _SelectetNode Is Nothing AndAlso Not _SelectetNode.Tag Is Nothing Then
            Try
                If frm IsNot Nothing Then frm.Cursor = Cursors.WaitCursor

                For Each ctr As Control In Panel_View.Controls

                Next

                If TypeOf _SelectetNode.Tag Is I_TreeNodeBindable Then

                    Dim obj As I_TreeNodeBindable = DirectCast(_SelectetNode.Tag, I_TreeNodeBindable)

                    ' An empty DetailControlName means the node has no editor: the panel is
                    ' emptied but the header still shows the node.
                    If Not obj.DetailControlName = ("") Then

                        Dim CTR As Control = Custom_DetailControl(obj.DetailControlName, obj)
                        ' When no editor can be built, the previously active editor stays shown.
                        If CTR IsNot Nothing Then
                            If TypeOf CTR Is I_TreeNodeView Then
                                ' The bound object is assigned before the editor is made visible,
                                ' so it shows the new node's data on appearance.
                                DirectCast(CTR, I_TreeNodeView).SelectetObject = obj
                            End If
                            ActiveDetailControl = CTR
                        Else

                        End If

                    Else

                        ActiveDetailControl = Nothing
                    End If

                    Image1_PictureBox.Image = obj.Image1
                    NodeText_Label.Text = obj.NodeText
                Else
                    ' A Tag that is not I_TreeNodeBindable clears the tool strip and header and
                    ' shows the fixed text instead.
                    ToolStrip1.Items.Clear()
                    ActiveDetailControl = Nothing
                    Image1_PictureBox.Image = Nothing
                    NodeText_Label.Text = "Keine Detailansicht Knoten"
                End If

            Catch ex As Exception
                TraceError(ex)
            End Try
            ' Runs after the Try block, so the wait cursor is reset even when an exception was
            ' logged.
            If frm IsNot Nothing Then frm.Cursor = Cursors.Default
        Else

            ActiveDetailControl = Nothing
        End If
    End Sub


    Private Sub ConfigControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

       
    End Sub
    ''' <summary>
    ''' Has no Handles clause, so it runs only where attached with AddHandler; for a selected
    ''' TS_TreeNode it rebuilds the sub nodes and refreshes the node, and other node types are
    ''' ignored.
    ''' </summary>
    Private Sub _PropertyGrid_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        If TreeView IsNot Nothing Then
            If TreeView.SelectedNode IsNot Nothing Then
                If TypeOf TreeView.SelectedNode Is TS_TreeNode Then
                    Dim node As TS_TreeNode = TreeView.SelectedNode
                    node.CreateSubNodes(3)
                    node.Refresh(False)
                End If
            End If
        End If
    End Sub

    Private Sub Panel_Head_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel_Head.Paint
        ' The brush is created and disposed on each paint.
        Using br As New Drawing2D.LinearGradientBrush(Panel_Head.Bounds, Color.White, SystemColors.InactiveCaption, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(br, Panel_Head.Bounds)
        End Using

    End Sub

    Private Sub ToolStrip_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ToolStrip1.Paint
        ' The strip fills its own client area from 0,0, starting with the caption colour at alpha
        ' 100.
        Using br As New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, ToolStrip1.Width, ToolStrip1.Height), Color.FromArgb(100, SystemColors.InactiveCaption), Color.White, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(br, 0, 0, ToolStrip1.Width, ToolStrip1.Height)
        End Using
    End Sub




    ''' <summary>
    ''' SelectedObject must not be Nothing. One item is added per entry: a generic ObjectList or an
    ''' ObjectList that is a Type gets MenuItem_Add_Click, and an entry without ObjectList but with
    ''' a Handler gets that Handler. For example, entries [generic list, Nothing, handler only]
    ''' yield two items, while other ObjectList types add nothing.
    ''' </summary>
    Public Sub CreateToolStrip(ByVal SelectedObject As I_TreeNodeBindable)
        ' Layout is suspended so the strip lays out once after all items are added.
        ToolStrip1.SuspendLayout()
        ToolStrip1.Items.Clear()
        Dim Nodes As List(Of NodeBindable_ObjectList) = SelectedObject.GetSubNodeClasses
        If Not Nodes Is Nothing Then
            For Each NodeList As NodeBindable_ObjectList In Nodes
                If NodeList Is Nothing Then Continue For
                If Not NodeList.ObjectList Is Nothing Then
                    If NodeList.ObjectList.GetType.IsGenericType Then
                        Dim ItemAdd As New ToolStripMenuItem(NodeList.Add_Text, NodeList.Add_Image, AddressOf MenuItem_Add_Click)

                        ' The Tag carries the entry to the click handler.
                        ItemAdd.Tag = NodeList
                        ItemAdd.ImageAlign = ContentAlignment.MiddleLeft
                        ToolStrip1.Items.Add(ItemAdd)
                    ElseIf TypeOf NodeList.ObjectList Is Type Then

                        Dim ItemAdd As New ToolStripMenuItem(NodeList.Add_Text, NodeList.Add_Image, AddressOf MenuItem_Add_Click)
                        ItemAdd.Tag = NodeList
                        ItemAdd.ImageAlign = ContentAlignment.MiddleLeft
                        ToolStrip1.Items.Add(ItemAdd)
                    End If
                ElseIf Not NodeList.Handler Is Nothing Then
                    Dim ItemAdd As New ToolStripMenuItem(NodeList.Add_Text, NodeList.Add_Image, NodeList.Handler)
                    ItemAdd.Tag = NodeList
                    ItemAdd.ImageAlign = ContentAlignment.MiddleLeft
                    ToolStrip1.Items.Add(ItemAdd)
                End If

            Next

        End If
        ToolStrip1.ResumeLayout()
    End Sub

    Private Sub MenuItem_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ToolStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked
        ' Validating the form commits pending edits of the focused control; the control must be on
        ' a form, since FindForm would return Nothing otherwise.
        Me.FindForm.Validate()
    End Sub

    Private Sub _TreeView_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles _TreeView.BeforeSelect
        RaiseEvent BeforeNodeSelected(sender, e)
    End Sub


    Private Sub _TreeView_UnsavedModification(ByVal sender As Object, ByVal e As System.EventArgs) Handles _TreeView.UnsavedModification

        Try


        Catch ex As Exception

        End Try

    End Sub

    Public Delegate Sub Delegate_OnSizeChanged()
    Public Sub Ínvoke_OnSizeChanged()

        Try

        Catch ex As Exception

        End Try
    End Sub
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
        If Me.Created Then
            ' BeginInvoke needs a window handle, hence the Created check; the call is queued to
            ' run after the current message has been handled.
            Me.BeginInvoke(New Delegate_OnSizeChanged(AddressOf Ínvoke_OnSizeChanged))
        End If


    End Sub

    Private Sub Detail_View_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

    End Sub

End Class
End Namespace
