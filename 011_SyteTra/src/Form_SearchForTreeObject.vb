''' <summary>
''' Shows a dialog in which the user picks one object, or checks several, from a tree built from
''' bindable objects. The constructors fill the tree through AddNodeObject and then set the starting
''' selection through SelectedNodeObject. The tree must be filled before that, because the setter
''' can only select a node that already exists. PickedNode is the state shared by AfterSelect and
''' the SelectedNodeObject getter. The getter only returns the picked object when its runtime type
''' is exactly TypeOfSearchedObject, and AfterSelect enables OK on the same test. The wizard and the
''' OK/Cancel buttons are set up only once the form has been shown.
''' </summary>
Public Class Form_SearchForTreeObject
    Inherits SyteTra.TS_Dialog_Form

    Public Property CheckBoxes
        Get
            Return TS_TreeView1.CheckBoxes
        End Get
        Set(ByVal value)
            TS_TreeView1.CheckBoxes = value
            ' Changing the checkbox mode makes the tree recompute its mixed check states, but only
            ' when the tree manages them.
            If TS_TreeView1.ManageMixCheckState = True Then TS_TreeView1.CalcMixedCheckState()
        End Set
    End Property

    Public Overrides Function WIZ_GetNextPage(ByRef Actual_Page As TabPage, ByRef Next_Page As TabPage, ByRef CanGoBack As Boolean) As TabPage
        Return MyBase.WIZ_GetNextPage(Actual_Page, Next_Page, CanGoBack)
    End Function

    ' The node picked last, kept because Mono's TreeView falls back to its earlier selection when
    ' the dialog closes.
    Private PickedNode As TreeNode

    Public Property SelectedNodeObject As SyteTra.Tree.I_TreeNodeBindable
        Get
            ' GetType.Equals compares exact types, so a node whose object is a subclass of
            ' TypeOfSearchedObject counts as no selection. If TypeOfSearchedObject was never set,
            ' every node counts as no selection.
            If Not PickedNode Is Nothing AndAlso Not PickedNode.Tag Is Nothing _
                AndAlso PickedNode.Tag.GetType.Equals(TypeOfSearchedObject) Then
                Return PickedNode.Tag
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As SyteTra.Tree.I_TreeNodeBindable)
            If Not value Is Nothing Then
                ' Nodes are matched by reference. If no node holds the given object, neither the
                ' tree selection nor PickedNode changes.
                For Each Node As TreeNode In TS_TreeView1.AllNodes
                    If Node.Tag Is value Then
                        TS_TreeView1.SelectedNode = Node
                        PickedNode = Node
                        Exit For
                    End If
                Next
            Else
                TS_TreeView1.SelectedNode = Nothing
                PickedNode = Nothing
            End If
        End Set
    End Property

    Public ReadOnly Property CheckedNodeObjects As List(Of SyteTra.Tree.I_TreeNodeBindable)
        Get

            Dim Objects As New List(Of SyteTra.Tree.I_TreeNodeBindable)
            Try
                ' An exception part-way through the loop is logged, and the objects collected up
                ' to then are still returned.
                For Each Node As TS_TreeNode In TS_TreeView1.AllNodes
                    If Node.Checked = True AndAlso TypeOf Node.Tag Is SyteTra.Tree.I_TreeNodeBindable Then
                        Objects.Add(Node.Tag)
                    End If
                Next
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try

            Return Objects
        End Get
    End Property

    Private _TypeOfSearchedObject As Type

    Public Property TypeOfSearchedObject As Type
        Get
            Return _TypeOfSearchedObject
        End Get
        Set(ByVal value As Type)
            _TypeOfSearchedObject = value
        End Set
    End Property

    Public Sub AddNodeObject(ByVal NodeObject As SyteTra.Tree.I_TreeNodeBindable)
        ' A single object gets sub nodes created to depth 3.
        Dim NewNode As New SyteTra.TS_TreeNode(NodeObject)
        NewNode.CreateSubNodes(3)
        TS_TreeView1.Nodes.Add(NewNode)
    End Sub

    Public Sub AddNodeObject(ByVal ListOfNodeObject As Object)
        ' Only generic objects are enumerated, such as a List or a Dictionary. A non-generic
        ' collection falls through and is accepted only if it is a BindObjectToTreeNode.
        If Not ListOfNodeObject Is Nothing AndAlso ListOfNodeObject.GetType.IsGenericType Then
            For Each Object1 In DirectCast(ListOfNodeObject, System.Collections.IEnumerable)
                Try
                    If TypeOf Object1 Is SyteTra.Tree.I_TreeNodeBindable Then
                        Dim NodeObject As SyteTra.Tree.I_TreeNodeBindable = Object1
                        Dim NewNode As New SyteTra.TS_TreeNode(NodeObject)
                        ' Objects taken directly from a list get depth 9999, which in effect
                        ' expands the whole subtree. Objects taken from a Value property get depth
                        ' 3.
                        NewNode.CreateSubNodes(9999)
                        TS_TreeView1.Nodes.Add(NewNode)
                    ElseIf Not Object1.GetType.GetProperty("Value") Is Nothing Then
                        If TypeOf Object1.Value Is SyteTra.Tree.I_TreeNodeBindable Then
                            Dim NodeObject As SyteTra.Tree.I_TreeNodeBindable = Object1.Value
                            Dim NewNode As New SyteTra.TS_TreeNode(NodeObject)
                            NewNode.CreateSubNodes(3)
                            TS_TreeView1.Nodes.Add(NewNode)
                        End If
                    End If
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try
            Next
        ElseIf Not ListOfNodeObject Is Nothing AndAlso TypeOf ListOfNodeObject Is SyteTra.Tree.BindObjectToTreeNode Then
            Dim NodeObject As SyteTra.Tree.I_TreeNodeBindable = ListOfNodeObject
            Dim NewNode As New SyteTra.TS_TreeNode(NodeObject)
            NewNode.CreateSubNodes(3)
            TS_TreeView1.Nodes.Add(NewNode)
        End If
    End Sub

    Private Sub TS_TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TS_TreeView1.AfterSelect
        ' PickedNode is set first because the SelectedNodeObject getter on the next line reads it.
        PickedNode = e.Node
        If Not SelectedNodeObject Is Nothing Then
            OK_Button.Enabled = True
        Else
            OK_Button.Enabled = False
        End If

        ' The grid shows the tag of any node, even when that tag is not the searched type.
        PropertyGrid1.SelectedObject = e.Node.Tag
    End Sub

    Private Sub Form_SearchForTreeObject_ExtraButtonClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ExtraButtonClicked
        ' The extra button returns No, so the caller can tell this choice apart from OK and
        ' Cancel.
        DialogResult = Windows.Forms.DialogResult.No
        Me.Close()
    End Sub

    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        SplitContainer1.Panel2Collapsed = True
    End Sub

    Public Sub New(ByVal Titel As String, ByVal TypeOfSearchedObject As Type, ByVal ListOfNodeObject As Object, ByVal SelectedNodeObject As SyteTra.Tree.I_TreeNodeBindable, Optional ByVal ShowPropertyGrid As Boolean = False)
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        SplitContainer1.Panel2Collapsed = Not ShowPropertyGrid

        Me.TypeOfSearchedObject = TypeOfSearchedObject
        ' Nodes have to exist before the selection is set, because the SelectedNodeObject setter
        ' searches the nodes the tree already holds.
        AddNodeObject(ListOfNodeObject)
        Me.SelectedNodeObject = SelectedNodeObject
        TabPage1.Text = Titel
        ' Only this constructor shows the extra button.
        ExtraButton.Visible = True
        ExtraButton.Text = "Zuordnung löschen"
        ExtraButton.AutoSize = True
    End Sub

    Public Sub New(ByVal Titel As String, ByVal TypeOfSearchedObject As Type, ByVal ListOfNodeObject As Object, ByVal SelectedText As String, Optional ByVal ShowPropertyGrid As Boolean = False)
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        SplitContainer1.Panel2Collapsed = Not ShowPropertyGrid

        Me.TypeOfSearchedObject = TypeOfSearchedObject
        AddNodeObject(ListOfNodeObject)
        If Not ListOfNodeObject Is Nothing AndAlso ListOfNodeObject.GetType.IsGenericType Then
            For Each Object1 In DirectCast(ListOfNodeObject, System.Collections.IEnumerable)
                Try
                    If TypeOf Object1 Is SyteTra.Tree.I_TreeNodeBindable Then
                        Dim NodeObject As SyteTra.Tree.I_TreeNodeBindable = Object1
                        ' The first object whose Name equals SelectedText wins. Because the
                        ' constructor has no parameter named SelectedNodeObject, this assignment
                        ' goes to the property and selects the node at once.
                        If SelectedText = NodeObject.Name Then
                            SelectedNodeObject = NodeObject
                            Exit For
                        End If
                    ElseIf Not Object1.GetType.GetProperty("Value") Is Nothing Then
                        If TypeOf Object1.Value Is SyteTra.Tree.I_TreeNodeBindable Then
                            Dim NodeObject As SyteTra.Tree.I_TreeNodeBindable = Object1.Value
                            If SelectedText = NodeObject.Name Then
                                SelectedNodeObject = NodeObject
                                Exit For
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try
            Next
        ElseIf Not ListOfNodeObject Is Nothing AndAlso TypeOf ListOfNodeObject Is SyteTra.Tree.BindObjectToTreeNode Then
            Dim NodeObject As SyteTra.Tree.I_TreeNodeBindable = ListOfNodeObject
            If SelectedText = NodeObject.Name Then
                SelectedNodeObject = NodeObject
            End If
        End If
        ' This reads the getter and writes the result back. If no name matched, or the matched
        ' object's type is not exactly TypeOfSearchedObject, the getter returns Nothing and the
        ' selection is cleared.
        Me.SelectedNodeObject = SelectedNodeObject

        TabPage1.Text = Titel
    End Sub

    Public Sub ExpandAll()
        TS_TreeView1.ExpandAll()
    End Sub

    Private Sub Form_SearchForTreeObject_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The wizard is only bound and started once the form is visible, after all constructor
        ' work is done.
        MyBase.Wiz_Control = TabControl1
        MyBase.WIZ_Start()
        MyBase.ButtonsVisible = SyteTra.TS_Dialog_Form.ButtonStyles.OKCancel
        ' Puts keyboard focus on the tree so the user can navigate it straight away.
        TS_TreeView1.Select()
    End Sub

    Private Sub Form_SearchForTreeObject_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The saver is built from the form and its Name and is not kept in any field here.
        Dim Saver As New SyteTra.FormSettingSaver(Me, Me.Name)
    End Sub
End Class
