Imports System.Drawing
Imports System.Windows.Forms

Namespace Tree
Public MustInherit Class TS_Node
    Public NoListViewBuild As Boolean = False
    Public Image As Drawing.Image

#Region " Declarations "
    Private _inactive As Boolean = False
    Public Filter As New TS_Filter

    ''' <summary>
    ''' Referenz zum Steuerelement
    ''' </summary>
    Private Control_Handler As Control_Handler

    ''' <summary>
    ''' Referenz zur TreeHandler Klasse
    ''' </summary>
    Private mTreeHandler As TS_TreeHandler2

    ''' <summary>
    ''' Referenz zum Express-Treeview-Knoten
    ''' </summary>
    Private mTreeNode As TreeNode

    Private mText As String

    ''' <summary>
    ''' Fields relevant for Reload. Will be filled when DBObject is created
    ''' </summary>
    Private mFields As ArrayList

    ''' <summary>
    ''' If node is selected or not
    ''' </summary>
    ''' <remarks>
    ''' Selected determinates the image
    ''' </remarks>
    Public mSelected As Int32

    Private mDBObject As Object

    Public DBList As Object

    Public DBItem As Object

#End Region

#Region " Properties "

    Public Property Inactive() As Boolean
        Get
            Return _inactive
        End Get
        Set(ByVal value As Boolean)
            _inactive = value
        End Set
    End Property

    ''' <summary>
    ''' Control handlers are shared through TreeHandler.ControlCollection under ControlName(), so
    ''' nodes returning the same name share one control and list view. CreateControl and GetListView
    ''' are called only when that name is not yet in the collection.
    ''' </summary>
    Public ReadOnly Property Control() As Object

        Get
            If Control_Handler Is Nothing Then
                Dim Key As String = ControlName()

                ' add a cached control as shared item in the handler


                With TreeHandler.ControlCollection
                    If .Contains(Key) Then
                        ' Die Instanz der Control-Struktur gibt es schon!
                        ' Nur das Control wird gesetzt



                        Control_Handler = CType(.Item(Key), Control_Handler)
                    Else
                        ' Die Instanz der Control-Struktur muss angelegt werden
                        Control_Handler = New Control_Handler(TreeHandler, CreateControl(), GetListView)

                        ' ... und gleich mal in die Sammlung eingefügt ...
                        .Add(Control_Handler, Key)
                    End If
                End With
            End If

            Return Control_Handler.Control
        End Get
    End Property

    Public Property TreeHandler() As TS_TreeHandler2
        Get
            Return Me.mTreeHandler
        End Get
        Set(ByVal Value As TS_TreeHandler2)
            Me.mTreeHandler = Value
        End Set
    End Property

    Public Property TreeNode() As TreeNode
        Get
            Return Me.mTreeNode
        End Get
        Set(ByVal Value As TreeNode)
            Me.mTreeNode = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return mText
        End Get
        Set(ByVal value As String)
            mText = value
        End Set
    End Property

    ''' <summary>
    ''' Never returns Nothing; a list is created on first read.
    ''' </summary>
    Public Property Fields() As ArrayList
        Get
            If mFields Is Nothing Then
                mFields = New ArrayList
            End If
            Return mFields
        End Get
        Set(ByVal value As ArrayList)
            mFields = value
        End Set
    End Property

    ''' <summary>
    ''' Update runs only when the value changes, so repeated assignments do not redraw.
    ''' </summary>
    Public Property Selected() As Int32
        Get
            Return mSelected
        End Get
        Set(ByVal value As Int32)
            If mSelected <> value Then
                mSelected = value
                Update()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing for a root node, and also when the parent's Tag type does not derive directly from
    ''' TS_Node, since only the immediate base type is compared.
    ''' </summary>
    Public ReadOnly Property ParentNode() As TS_Node
        Get
            Dim retValue As TS_Node = Nothing
            If TreeNode.Parent IsNot Nothing Then
                If TreeNode.Parent.Tag.[GetType]().BaseType.Equals(GetType(TS_Node)) Then
                    retValue = CType(TreeNode.Parent.Tag, TS_Node)
                End If
            End If
            Return retValue
        End Get
    End Property

    ''' <summary>
    ''' On first read SetDBObject is called with Nothing; if it returns Nothing, it is called again
    ''' on every read.
    ''' </summary>
    Public Property DBObject() As Object
        Get
            If mDBObject Is Nothing Then
                mDBObject = SetDBObject(mDBObject)
            End If
            Return mDBObject
        End Get
        Set(ByVal value As Object)
            mDBObject = value
        End Set
    End Property

    ''' <summary>
    ''' The Key property is the connection between the displayed Tree in a eb_Express_Tree and
    ''' the corresponding Source data in a seperated collection or Datatable
    ''' </summary>
    Public Key As String

    Public ReadOnly Property FullKey() As String
        Get
            Dim ExpressNode As TreeNode = TreeNode
            Dim RetKey As String = ""

            While ExpressNode IsNot Nothing

                ' A Tag without a Key member throws here; the error is logged and the walk
                ' continues with the parent.
                Try
                    RetKey = "\" & ExpressNode.Tag.Key & RetKey
                Catch ex As Exception
                    'Die Instanz kann sich selber nicht auflösen (Vermutlich aus einem fremden Projekt übergebene Node
                    Logging.TraceWarning(ex)
                End Try
                ExpressNode = ExpressNode.Parent
            End While
            Return RetKey
        End Get
    End Property

    ''' <summary>
    ''' Being TRUE shows that the Treenode is valid
    ''' </summary>
    ''' <remarks>
    ''' Only valid nodes will be updated on reload
    ''' Nodes which are not valid, feel free to remove them from the tree
    ''' </remarks>
    Public IsValid As Boolean

    ''' <summary>
    ''' TRUE if all required data has loaded
    ''' </summary>
    Public IsLoaded As Boolean

    Public IsNew As Boolean
#End Region
    Public Group As String

#Region " Public Methods "

    ''' <summary>
    ''' Mustoverride
    ''' </summary>
    Public MustOverride Function NodeLeave() As String


    ''' <summary>
    ''' Mustoverride
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function ControlName() As String


    ''' <summary>
    ''' Mustoverride
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function CreateControl() As Object

    ''' <summary>
    ''' Liefert den Listview zum in einem Modul enthaltenen UserControl
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function GetListView() As ListView

    ''' <summary>
    ''' Mustoverride
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Sub Activate(ByVal Control As Object)

    ''' <summary>
    ''' Liefert das Contextmenü für einen Treenode
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function GetContextMenuStrip() As ContextMenuStrip

    ''' <summary>
    ''' Gets called before drawing a TreeNode
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Sub BeforeDraw()

    ''' <summary>
    ''' Setzt das Datenobjekt
    ''' </summary>
    ''' <param name="DBObject"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function SetDBObject(ByVal DBObject As Object) As Object

    ''' <summary>
    ''' TreeHandler is set before BeforeDraw so overrides can use it, and Text is read after
    ''' BeforeDraw so they can still set the caption. Name must equal Key, because SubNodes and
    ''' FindNode look children up by Key. On an exception IsValid is not set.
    ''' </summary>
    Public Sub Add(ByVal TreeHandler As TS_TreeHandler2, ByVal ParentNode As TreeNode)
        Try
            Me.TreeHandler = TreeHandler
            BeforeDraw()
            Me.TreeNode = New TreeNode(Text)
            Me.TreeNode.Name = Me.Key

            ' The Tag links the TreeNode back to this object; the lookups and casts in this class
            ' rely on it.
            Me.TreeNode.Tag = Me

            If ParentNode Is Nothing Then
                TreeHandler.Tree.Nodes.Add(Me.TreeNode)
            Else
                ParentNode.Nodes.Add(Me.TreeNode)
            End If

            Me.IsValid = True
        Catch ex As Exception
            Logging.WriteLine("Fehler bei Add TS_Node " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing before Add has created the TreeNode. Setting IsValid here keeps the node
    ''' through RemoveUnvalidNodes during a reload.
    ''' </summary>
    Public Overridable Sub Update()

        If TreeNode Is Nothing Then Exit Sub
        BeforeDraw()

        With TreeNode
            If .Text <> Text Then .Text = Text
        End With

        If Control_Handler IsNot Nothing AndAlso Not Control_Handler.ListView Is Nothing Then
            Control_Handler.ListView.Refresh()
        End If

        Me.IsValid = True


    End Sub

    ''' <summary>
    ''' The selection is moved before the TreeNode is removed: to the next sibling, else the
    ''' previous one, else the parent. The node that ends up selected is then activated again.
    ''' </summary>
    Public Overridable Sub Remove()
        If TreeNode Is Nothing Then Exit Sub

        'If the TreeNode should be deleted, the selected Node moves to another Node
        Dim NewSelectedNode As TreeNode = TreeHandler.Tree.SelectedNode
        If NewSelectedNode Is TreeNode Then
            If TreeNode.NextNode IsNot Nothing Then
                NewSelectedNode = TreeNode.NextNode
            ElseIf TreeNode.PrevNode IsNot Nothing Then
                NewSelectedNode = TreeNode.PrevNode
            Else
                NewSelectedNode = TreeNode.Parent
            End If
        End If

        TreeHandler.Tree.SelectedNode = NewSelectedNode
        Dim opTS_Node As TS_Node = Nothing
        If NewSelectedNode IsNot Nothing Then opTS_Node = NewSelectedNode.Tag
        'Then the selected node will be removed
        TreeNode.Remove()
        'at last, the new selected node will be activated again.
        If opTS_Node IsNot Nothing Then opTS_Node.Node_Activate()

    End Sub

    Public Overridable Sub Find()
    End Sub

    ''' <summary>
    ''' Creates  Subnodes if necessary. Subnodes have to been updated first
    ''' </summary>
    ''' <param name="SubNodes"></param>
    ''' <remarks></remarks>
    Public Overridable Sub SubNodesExists(ByVal SubNodes As Boolean)
        ' Uses And rather than AndAlso, so both operands are always evaluated.
        If SubNodes And Not IsNew Then
            If TreeNode.Nodes.Count = 0 Then
                ' The placeholder has no Tag, so it only makes the expand glyph appear;
                ' SetAllUnvalid and RemoveUnvalidNodes drop it on the next SubNodes call. It is
                ' not added for new nodes or when children already exist.
                TreeNode.Nodes.Add("EMPTY")
            End If
        End If
    End Sub

    Public Overridable Sub Node_Select()
        Try
            TreeHandler.Tree.SelectedNode = TreeNode
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread, so Help_Thread runs there rather than on a
    ''' separate thread. The 10 ms interval defers the work until the current message has been
    ''' handled.
    ''' </summary>
    Private WithEvents timer1 As New Timer 'required for help thread.

    Private Sub timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer1.Tick
        Help_Thread()
    End Sub

    Public Overridable Sub Show_InOwnFrom()

    End Sub

    Public Overridable Sub Show_InOwnFrom(ByVal ParentNode As TS_Node)

    End Sub

    Private Sub CreateHelpThread()
        timer1.Interval = 10
        timer1.Start()
    End Sub

    ''' <summary>
    ''' Start a Thread for refreshing the subnodes in the background
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Help_Thread()

        Try
            ' Stopped first so each CreateHelpThread call runs the refresh once.
            timer1.Stop()

            '/* Eine allfällig offene Liste soll diesen Node Updaten:
            If TreeHandler.SelectionView IsNot Nothing Then
                TreeHandler.SelectionView.RefreshList()
            End If

            'Refresh all subnodes
            If TreeNode.TreeView IsNot Nothing Then

                TreeNode.TreeView.BeginUpdate()
                For Each MyTreeNode As TreeNode In TreeNode.Nodes
                    Try
                        Dim TS_Node As TS_Node = DirectCast(MyTreeNode.Tag, TS_Node)
                        TS_Node.SubNodesExists(False)
                    Catch ex As Exception
                        Logging.TraceError(ex)
                    End Try
                    ' Lets pending messages be processed between children, so other UI events can
                    ' run while this loop is in progress.
                    Application.DoEvents()
                Next
                TreeNode.TreeView.EndUpdate()

            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Ignored while TreeHandler.IsWorking. Without a panel the control is shown as a maximized MDI
    ''' child of the tree's form; otherwise it is docked into the panel.
    ''' </summary>
    Public Overridable Sub Node_Activate()
        If TreeHandler.IsWorking Then Exit Sub

        If TreeHandler.mPanel IsNot Nothing AndAlso TreeHandler.mPanel.Controls.Count > 0 Then
            Dim ctrl As Object = Nothing
            Try
                ctrl = TreeHandler.mPanel.Controls(0)
            Catch ex As Exception
                Logging.TraceWarning("Die LEAVE Funktion wurde für des Steuerelement nicht gefunden: " & ctrl.ToString, ex, Log.TraceMessage.DisplayTypes.Log_Only)
            End Try
        End If

        If TreeHandler.mPanel Is Nothing Then
            With Control
                .MdiParent = TreeHandler.Tree.FindForm
                .WindowState = FormWindowState.Maximized
                If .Visible = False Then .Show()
                .TabIndex = 0
            End With
        Else

            Dim ctl As Control = CType(Control, Control)
            ' Reload loads the children once before the control is attached; the later SubNodes
            ' call runs only if IsLoaded is still False.
            If Not IsLoaded Then
                Reload()
            End If
            TreeHandler.mPanel.FindForm.SuspendLayout()
            With ctl
                .SuspendLayout()

                'Make sure, that the control is attached to the TreeHandler.mPanel.Controls
                If .FindForm Is Nothing Then TreeHandler.mPanel.Controls.Add(Control)
                'Updating the SubNodes will be done in the first activation only
                If IsLoaded = False Then SubNodes(Nothing)

                Activate(ctl)

                'Wird das Listview soeben eingeblendet, wird die Liste angezeigt
                If NoListViewBuild = False Then Control_Handler.BuildListView(Me)
                .Dock = DockStyle.Fill

                .BringToFront()
                .ResumeLayout()
                .Visible = True
                ' BringToFront has just moved this control to index 0, so index 1 holds the
                ' control shown before it, which is hidden here.
                If TreeHandler.mPanel.Controls.Count > 1 Then TreeHandler.mPanel.Controls(1).Visible = False


            End With
            TreeHandler.mPanel.FindForm.ResumeLayout()
        End If


    End Sub

    ''' <summary>
    ''' Reconciles the children with NodeList: all are marked invalid, each entry is added by Key or
    ''' bound to the existing TreeNode, then the ones still invalid are removed. Reusing existing
    ''' TreeNodes keeps their place in the tree. With Nothing the list is empty, so every existing
    ''' child is removed.
    ''' </summary>
    Public Overridable Sub SubNodes(ByVal NodeList As List(Of TS_Node))
        If NodeList Is Nothing Then NodeList = New List(Of TS_Node)
        If IsNew Then Exit Sub

        TreeHandler.Tree.FindForm.Cursor = Cursors.WaitCursor
        Try
            SetAllUnvalid()
            If NodeList IsNot Nothing Then

                Try
                    Dim count As Integer = 0

                    For Each SubNode As TS_Node In NodeList
                        If SubNode IsNot Nothing Then
                            If Not TreeNode.Nodes.ContainsKey(SubNode.Key) Then
                                SubNode.Add(TreeHandler, TreeNode)
                            Else
                                ' An existing TreeNode is rebound to the new TS_Node object;
                                ' Update sets IsValid back to True so RemoveUnvalidNodes keeps it.
                                Dim SortSubNode As TreeNode = TreeNode.Nodes(SubNode.Key)
                                SubNode.TreeHandler = TreeHandler
                                SubNode.TreeNode = SortSubNode
                                SortSubNode.Tag = SubNode
                                SubNode.Update()
                            End If
                        End If

                        ' The count is checked after an entry is handled: with 5000 entries the
                        ' loop ends once the 3001st is handled. Existing children beyond that
                        ' point stay invalid and are removed below.
                        count += 1
                        If count > 3000 Then
                            MsgBox("Es werden nur 3000 von insgesamt " & NodeList.Count & " Einträgen angezeigt!")
                            Exit For
                        End If
                    Next

                Catch ex As Exception
                    Logging.WriteLine("Fehler in SubNodes -Subnodes  " & ex.Message)
                End Try

            End If
            RemoveUnvalidNodes()
            IsLoaded = True
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

        Try
            CreateHelpThread()
            TreeHandler.Tree.FindForm.Cursor = Cursors.Default
        Catch ex As Exception
        End Try

    End Sub

    Private Sub SetAllUnvalid()
        For Each ExpressNodeX As TreeNode In TreeNode.Nodes

            'Set the items in the treeview to "INVALID"
            Dim TS_Node As Object = ExpressNodeX.Tag
            Try
                If TS_Node Is Nothing Then
                    ExpressNodeX.Remove()
                Else
                    CType(TS_Node, TS_Node).IsValid = False
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        Next
    End Sub

    Private Sub RemoveUnvalidNodes()
        ' Runs backwards so removing a node does not shift the indexes still to be visited.
        For Ind As Integer = TreeNode.Nodes.Count - 1 To 0 Step -1
            Dim SortExpressNode As TreeNode = TreeNode.Nodes(Ind)

            'Set the items in the treeview to "INVALID"
            Dim TS_Node As Object = SortExpressNode.Tag
            If TS_Node Is Nothing Then
                SortExpressNode.Remove()
            End If

            'Remove all Items which are not valid
            Try
                Dim SortTS_Node As TS_Node = CType(TS_Node, TS_Node)
                If SortTS_Node.IsValid = False Then
                    SortExpressNode.Remove()
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' die Unterknoten werden als ungültig markiert.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub Reload()
        Try
            IsLoaded = False
            Update()
            SubNodes(Nothing)

            'Refresh the currently visible ListView
            'The ListView of the other nodes will be refreshed later
            If Not NoListViewBuild Then
                If Me.Control_Handler IsNot Nothing Then Control_Handler.BuildListView(Me)

            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub

#End Region

#Region " Methods working with nodes and searching for nodes "

    ''' <summary>
    ''' Finds the desired TreeNode of a full key.
    ''' </summary>
    ''' <param name="FullKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindNode(ByVal FullKey As String, ByVal CreateNode As Boolean) As TreeNode
        Try
            Dim Key As String = TreeHelp.GetFirstKey(FullKey)

            If Key <> "" Then
                Reload()
                If TreeNode.Nodes.ContainsKey(Key) Then
                    Dim ExpressNode As TreeNode = TreeNode.Nodes.Item(Key)

                    If FullKey <> "" Then
                        If ExpressNode.Tag.[GetType]().BaseType.Equals(GetType(TS_Node)) Then
                            Dim TSNode As TS_Node = CType(ExpressNode.Tag, TS_Node)
                            ExpressNode = TSNode.FindNode(FullKey, CreateNode)
                        End If
                    End If
                    Return ExpressNode
                Else
                    If CreateNode Then
                        Dim SearchedNode As TreeNode = Nothing
                        ' The base CreateSearchedNode returns its TSNode argument, so creating a
                        ' node depends on an override.
                        Dim TSNode As TS_Node = CreateSearchedNode(Key, Nothing)
                        If FullKey <> "" Then
                            SearchedNode = TSNode.FindNode(FullKey, CreateNode)
                        Else
                            SearchedNode = TSNode.TreeNode
                        End If
                        Return SearchedNode
                    End If
                End If

            End If
        Catch ex As Exception
            Logging.TraceError(ex)

        End Try

        Return Nothing


    End Function

    ''' <summary>
    ''' Sucht das Parent-Node aufgrund des übergebenen Typnamens 
    ''' </summary>
    ''' <param name="TypeName"></param>
    ''' <returns></returns>
    ''' <remarks>Bsp: ebTypeName = "SyteTra.Tree.PersonenTreeNode"</remarks>
    Public Function FindParentNode(ByVal TypeName As String) As TS_Node
        Dim ExpressNode As Object = TreeNode
        Do Until ExpressNode.Tag.[GetType]().ToString = TypeName _
            Or Not ExpressNode.Tag.[GetType]().BaseType.Equals(GetType(TS_Node))
            If ExpressNode.Parent Is Nothing Then Exit Do
            ExpressNode = ExpressNode.Parent
        Loop
        If ExpressNode.Tag.[GetType]().ToString = TypeName Then
            Return CType(ExpressNode.tag, TS_Node)
        Else
            Return Nothing
        End If
    End Function

    Public Overridable Function CreateSearchedNode(ByVal Key As String, ByVal TSNode As TS_Node) As TS_Node
        Return TSNode
    End Function

#End Region

#Region "Methods for Drawing Nodes"

    ''' <summary>
    ''' Draws the node. With procedure, it is possible to draw images/lines/rectangles/text.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>This functionality is activated by setting the property Tree.ActivateNodeDraw= true</remarks>
    Public Overridable Sub DrawNode(ByVal sender As Object, ByVal e As DrawTreeNodeEventArgs)
        If e.Node.IsVisible Then
            ' DrawDefault lets the control draw the text; the images below are drawn to the left
            ' of the text bounds.
            e.DrawDefault = True

            If (e.Node.IsSelected) Then
                Dim NewBounds As Rectangle = e.Bounds
                ' The selection marker sits 25 pixels left of the text and 2 pixels down.
                e.Graphics.DrawImage(My.Resources.Right1, e.Bounds.X - 25, e.Bounds.Y + 2)
            End If

            If Me.Image IsNot Nothing Then

                e.Graphics.DrawImage(Me.Image, e.Bounds.X - 16, e.Bounds.Y)
                If Me.Inactive Then
                    ' An alpha of 160 of 255 lays a white wash of about 63 percent over the 16 by
                    ' 16 image to mark the node inactive.
                    Using WashBrush As New SolidBrush(Color.FromArgb(160, Color.White))
                        e.Graphics.FillRectangle(WashBrush, e.Bounds.X - 16, e.Bounds.Y, 16, 16)
                    End Using
                End If
            End If
        End If
    End Sub

#End Region

    Public Overridable Function AddRow(ByVal Node As TS_Node) As TS_Node
        Node.Add(TreeHandler, TreeNode)
        Return Node
    End Function
End Class
End Namespace
