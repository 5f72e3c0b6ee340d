Imports SyteTra
Imports SyteTra.Tree
Imports Folder = SyteTra.Tests.SyteTraTests.Folder

''' <summary>
''' The forms, views and controls of the base library, shown and used as the program parts use them.
''' </summary>
Public Class UITests

    ''' <summary>Processes window messages (timers, layout, paint) for Milliseconds.</summary>
    Friend Shared Sub Pump(Milliseconds As Integer)
        ' Until is fixed before the loop, and the Do...Loop While form runs DoEvents at least once
        ' even for 0 ms; the 10 ms sleep keeps the wait from spinning the processor while timers
        ' come due.
        Dim Until = Date.Now.AddMilliseconds(Milliseconds)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Date.Now < Until
    End Sub

#Region "Tree and property view"
    ''' <summary>
    ''' Builds a form with the tree docked left and the property view filling the rest, links the
    ''' view to the tree, selects the second child node and checks that the view shows a
    ''' Property_Control for that child's object.
    ''' </summary>
    <Fact>
    Public Sub SelectingANodeShowsItsObjectInThePropertyView()
        Dim Root As New Folder("Kunden", New Folder("Nord"), New Folder("Süd"))
        Using F As New Form With {.Size = New System.Drawing.Size(600, 400)}
            Dim Tree As New TS_TreeView With {.Dock = DockStyle.Left}
            Dim View As New Property_View With {.Dock = DockStyle.Fill}
            ' The Fill control is added before the Left one because Windows Forms docks controls
            ' in reverse order of adding, so the view gets only the space the tree leaves.
            F.Controls.Add(View)
            F.Controls.Add(Tree)
            View.TreeView = Tree
            Dim Node As New TS_TreeNode(Root)
            ' CreateSubNodes(2) builds the child nodes from Root's children; the test reads
            ' Node.Nodes(1) next, so at least two sub-nodes must exist at this point.
            Node.CreateSubNodes(2)
            Tree.Nodes.Add(Node)
            F.Show()
            Tree.SelectedNode = Node.Nodes(1)
            ' The selection change and the view's update may run through queued messages, so the
            ' message loop is pumped before the asserts.
            Pump(400)

            Assert.Same(Node.Nodes(1), View.SelectetNode)
            Dim Editor = Assert.IsType(Of Property_Control)(View.ActivePropertyControl)
            Assert.Same(Root.Children(1), Editor.SelectetObject)
            ' The editor is expected exactly four parent levels below the view, which pins the
            ' nesting of containers the view builds around it.
            Assert.Same(View, Editor.Parent.Parent.Parent.Parent)
        End Using
    End Sub

    ''' <summary>
    ''' A checkbox tree with a single node that has no children: ticking it must leave it ticked,
    ''' with no child state pulling it back.
    ''' </summary>
    <Fact>
    Public Sub TickedRootWithoutChildrenStaysTicked()
        Using F As New Form
            Dim Tree As New TS_TreeView With {.Dock = DockStyle.Fill, .CheckBoxes = True}
            F.Controls.Add(Tree)
            Dim Leaf As New TS_TreeNode("Nord")
            Tree.Nodes.Add(Leaf)
            F.Show()
            Leaf.Checked = True
            Assert.True(Leaf.Checked)
        End Using
    End Sub

    ''' <summary>
    ''' Opens the context menu on the selected root, clicks the add item found by its text and
    ''' checks that a second child exists whose Parent is the root; the COLLAPS key then reports
    ''' handled and folds the node.
    ''' </summary>
    <Fact>
    Public Sub ContextMenuOfATreeNodeAddsAChildObject()
        Dim Root As New Folder("Kunden", New Folder("Nord"))
        Using F As New Form
            Dim Tree As New TS_TreeView With {.Dock = DockStyle.Fill}
            F.Controls.Add(Tree)
            Dim Node As New TS_TreeNode(Root)
            Node.CreateSubNodes(2)
            Tree.Nodes.Add(Node)
            F.Show()
            Tree.SelectedNode = Node
            Dim Menu As New Tree_ContextMenue With {.TreeView = Tree}

            Dim Items = Menu.GetContextMenuList()
            ' First throws if no item carries this exact text, so a renamed menu entry fails the
            ' test here.
            Dim Add = Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text = "Ordner hinzufügen")
            Add.PerformClick()

            Assert.Equal(2, Root.Children.Count)
            Assert.Same(Root, Root.Children(1).Parent)
            Assert.True(Menu.PerformKey("COLLAPS"))
            Assert.False(Node.IsExpanded)
        End Using
    End Sub

    ''' <summary>A folder whose sub-node list starts with an empty entry, which the list may hold.</summary>
    Public Class FolderWithEmptyEntry
        Inherits Folder
        Public Sub New(Name As String, ParamArray Children As Folder())
            MyBase.New(Name, Children)
        End Sub
        ''' <summary>
        ''' The list starts with Nothing, so code walking the sub-node lists must step over an empty
        ''' entry to reach the real one that carries the add caption.
        ''' </summary>
        Public Overrides Function GetSubNodeClasses() As List(Of NodeBindable_ObjectList)
            Return New List(Of NodeBindable_ObjectList) From {Nothing, New NodeBindable_ObjectList(Children, "Ordner hinzufügen", Nothing)}
        End Function
    End Class

    ''' <summary>
    ''' Same add flow as the previous test, but on a root whose sub-node list begins with Nothing;
    ''' the child must still be added, and the tree must show two nodes once the messages are
    ''' pumped.
    ''' </summary>
    <Fact>
    Public Sub ContextMenuAddsAChildPastAnEmptyEntryOfTheSubNodeList()
        Dim Root As New FolderWithEmptyEntry("Kunden", New Folder("Nord"))
        Using F As New Form
            Dim Tree As New TS_TreeView With {.Dock = DockStyle.Fill}
            F.Controls.Add(Tree)
            Dim Node As New TS_TreeNode(Root)
            Node.CreateSubNodes(2)
            Tree.Nodes.Add(Node)
            F.Show()
            Tree.SelectedNode = Node
            Dim Menu As New Tree_ContextMenue With {.TreeView = Tree}

            Dim Add = Menu.GetContextMenuList().OfType(Of ToolStripMenuItem).First(Function(i) i.Text = "Ordner hinzufügen")
            Add.PerformClick()
            Pump(200)

            Assert.Equal(2, Root.Children.Count)
            Assert.Equal(2, Node.Nodes.Count)
        End Using
    End Sub

    ''' <summary>
    ''' The dialog is modal, so a Windows Forms timer, whose ticks run on the UI thread inside
    ''' ShowDialog's message loop, reads the preselected object, picks the first node and presses
    ''' OK.
    ''' </summary>
    <Fact>
    Public Sub SearchDialogSelectsTheObjectNamedAndReturnsThePickedAndTheTickedOnes()
        Dim List As New List(Of Folder) From {New Folder("Nord"), New Folder("Süd")}
        ' The last argument "Süd" names the object the dialog selects on opening; it is expected
        ' to be List(1).
        Using F As New Form_SearchForTreeObject("Ordner wählen", GetType(Folder), List, "Süd")
            Dim Named As Object = Nothing
            Dim Timer As New Timer With {.Interval = 200}
            AddHandler Timer.Tick, Sub()
                                       ' Stopping first keeps a second tick from running the body
                                       ' again while the OK click is being handled.
                                       Timer.Stop()
                                       Named = F.SelectedNodeObject
                                       F.TS_TreeView1.SelectedNode = F.TS_TreeView1.Nodes(0)
                                       F.OK_Button.PerformClick()
                                   End Sub
            Timer.Start()
            F.ShowDialog()
            Assert.Same(List(1), Named)
            Assert.Same(List(0), F.SelectedNodeObject)
            ' Switching checkboxes on after the dialog has closed gives no ticked objects, since
            ' none were ticked.
            F.CheckBoxes = True
            Assert.Empty(F.CheckedNodeObjects)
        End Using
    End Sub

    ''' <summary>
    ''' The values mix a gap of 0.2 with one in the billions; the comparer must give the plain
    ''' numeric order of their texts, ascending and then descending, on the same array.
    ''' </summary>
    <Fact>
    Public Sub ListViewSortOrdersNumbersThatDifferByLittleOrByMuch()
        Dim Values = {5000000000.0, 0.4, 1, 0.2}
        Dim Rows = Values.Select(Function(v) New ListViewItem(v.ToString)).ToArray
        Array.Sort(Rows, New ListViewItemComparer(0, ListViewItemComparer.Directions.ASC))
        Assert.Equal(Values.OrderBy(Function(v) v).Select(Function(v) v.ToString), Rows.Select(Function(r) r.Text))
        Array.Sort(Rows, New ListViewItemComparer(0, ListViewItemComparer.Directions.DESC))
        Assert.Equal(Values.OrderByDescending(Function(v) v).Select(Function(v) v.ToString), Rows.Select(Function(r) r.Text))
    End Sub

    ''' <summary>
    ''' Two items are added and the second is switched off, so Value joins only Name='Meier' and
    ''' leaves Ort=Kiel out. The lookup "name" against "Name" shows that item names match regardless
    ''' of case, and Item_Filter appends the extra term with AND.
    ''' </summary>
    <Fact>
    Public Sub FilterJoinsItsActiveItems()
        Dim Filter As New TS_Filter
        ' The last two arguments mark the item active and wrap its value in single quotes, which
        ' gives Name='Meier'.
        Filter.Add("Name", "Name", "Meier", "=", True, "'")
        Filter.Add("Ort", "Ort", "Kiel")
        Filter.SetActive("Ort", False)
        Assert.Equal("Name='Meier'", Filter.Value)
        Assert.Equal("Name='Meier' AND Aktiv=1", Filter.Item_Filter("name", "Aktiv=1"))
    End Sub

    ''' <summary>
    ''' Three message nodes hang under one root, two of them keyed "Meier". The list view shows the
    ''' selected node once, RefreshList sets Selected to 1 on its twin with the same key, and
    ''' ClearAll empties the list and sets that back to 0.
    ''' </summary>
    <Fact>
    Public Sub SelectionViewListsTheSelectedNodeAndMarksItsTwins()
        Using F As New Form
            Dim Tree As New TreeView With {.Dock = DockStyle.Left}
            Dim List As New ListView With {.Dock = DockStyle.Fill}
            F.Controls.AddRange({List, Tree})
            Dim Handler As New TS_TreeHandler2(Tree, F, Nothing)
            Dim View As New SelectionView(List, Handler, Nothing)
            ' Handler and view refer to each other; the view is built with the handler, so the
            ' handler's reference can only be set afterwards.
            Handler.SelectionView = View
            Dim Nodes = {"Wurzel", "Meier", "Meier"}.Select(Function(k) New c_MessageNode(Nothing, Nothing) With {.Key = k, .Text = k}).ToArray
            Handler.RootNode(Nodes(0), False)
            ' The overload with a parent TreeNode hangs the node under the root's TreeNode, which
            ' exists once the root was added on the line before.
            Handler.RootNode(Nodes(1), Nodes(0).TreeNode, False)
            Handler.RootNode(Nodes(2), Nodes(0).TreeNode, False)
            F.Show()

            Handler.SelectedNodes = New List(Of TS_Node) From {Nodes(1)}
            Handler.SetSelectionValue(1)
            Assert.Equal({"Meier"}, List.Items.Cast(Of ListViewItem).Select(Function(i) i.Name).ToArray)
            View.RefreshList()
            Assert.Equal(1, Nodes(2).Selected)
            View.ClearAll()
            Assert.Empty(List.Items)
            Assert.Equal(0, Nodes(2).Selected)
        End Using
    End Sub

    ''' <summary>
    ''' Setting SelectedValue looks the text up in the list. "süd" finds the object named "Süd", so
    ''' matching ignores case, and the inner text box shows the object's name; a value with no match
    ''' is shown in brackets with a not-found notice.
    ''' </summary>
    <Fact>
    Public Sub NodeObjectSelectionBoxShowsTheObjectOfItsValue()
        Dim List As New List(Of Folder) From {New Folder("Nord"), New Folder("Süd")}
        Using Box As New TS_NodeObjectSelectionBox With {.List = List}
            Dim Text = Box.Controls.Find("TextBox1", True)(0)
            Box.SelectedValue = "süd"
            Assert.Same(List(1), Box.SelectedItem)
            Assert.Equal("Süd", Text.Text)
            Box.SelectedValue = "West"
            Assert.Equal("[West] nicht gefunden!", Text.Text)
        End Using
    End Sub
#End Region

#Region "Form designer"
    ''' <summary>Raises a mouse event of Target as a user's mouse would.</summary>
    Private Shared Sub Mouse(Target As Control, EventName As String, Button As MouseButtons, X As Integer, Y As Integer)
        ' The On... methods of Control are protected, so reflection invokes the one named after
        ' EventName with the given button, click count 1 and wheel delta 0; a name without such a
        ' method makes GetMethod return Nothing and the call fails.
        GetType(Control).GetMethod("On" & EventName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, {New MouseEventArgs(Button, 1, X, Y, 0)})
    End Sub

    ''' <summary>A window with a panel that holds a button, as the edited screen of a caller.</summary>
    Private Shared Function NewScreen(ByRef Panel As Panel, ByRef Button As Button) As Form
        ' A manual start position at a fixed place keeps screen coordinates the same on every run.
        Dim F As New Form With {.Size = New System.Drawing.Size(500, 400), .StartPosition = FormStartPosition.Manual, .Location = New System.Drawing.Point(300, 0)}
        Panel = New Panel With {.Name = "Panel1", .Dock = DockStyle.Fill}
        Button = New Button With {.Name = "Button1", .Text = "OK", .Location = New System.Drawing.Point(40, 40), .Size = New System.Drawing.Size(80, 24)}
        Panel.Controls.Add(Button)
        F.Controls.Add(Panel)
        F.Show()
        Return F
    End Function

    ''' <summary>Selecting the button with the mouse and dragging the mover of the selection frame moves it.</summary>
    Private Shared Sub DragWithTheSelectionFrame(Panel As Panel, Button As Button)
        ' A down and up on the button select it, so the designer puts its selection frame into the
        ' panel; the pump lets that frame appear.
        Mouse(Button, "MouseDown", MouseButtons.Left, 5, 5)
        Mouse(Button, "MouseUp", MouseButtons.Left, 5, 5)
        Pump(100)
        ' Among the frame's helper controls, the first one larger than 1 by 1 pixel is taken as
        ' the mover.
        Dim Mover = Panel.Controls.OfType(Of Desiner.HelpControl).First(Function(c) c.Width > 1 AndAlso c.Height > 1)
        Mouse(Mover, "MouseDown", MouseButtons.Left, 0, 0)
        ' Mono reports the moves of the hidden mover relative to its parent.
        Cursor.Position = Mover.PointToScreen(New System.Drawing.Point(17, 18))
        Mouse(Mover, "MouseMove", MouseButtons.Left, Mover.Left + 17, Mover.Top + 18)
        Mouse(Mover, "MouseUp", MouseButtons.Left, 17, 18)
        Pump(100)
    End Sub

    ''' <summary>
    ''' Drags the button by 20, 10 from (40,40) with direct mouse events in the first designer; the
    ''' button must end at (60,48), and the generated code must name Button1 and hold that point in
    ''' exactly the form shown.
    ''' </summary>
    <Fact>
    Public Sub DesignerMovesAControlAndWritesItAsCode()
        Dim Panel As Panel = Nothing, Button As Button = Nothing
        Using Screen = NewScreen(Panel, Button)
            ' Show returns the designer form, which is closed in Finally so that a failing assert
            ' leaves no open window behind for later tests.
            Dim Designer = Form_Edit_Control.Show(Panel, Nothing, "", Nothing, Nothing)
            Try
                Mouse(Button, "MouseDown", MouseButtons.Left, 5, 5)
                Mouse(Button, "MouseMove", MouseButtons.Left, 25, 15)
                Mouse(Button, "MouseUp", MouseButtons.Left, 25, 15)

                Assert.Equal(New System.Drawing.Point(60, 48), Button.Location)
                Dim Code = Designer.DesignerCode
                Assert.Contains("Button1", Code)
                Assert.Contains("New System.Drawing.Point(60,48)", Code)
            Finally
                Designer.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Designers2And5MoveTheSelectedControl()
        ' Both designers are driven through the same steps; the factories differ only in the
        ' designer class they open.
        Dim Opens As Func(Of Panel, Form)() = {
            Function(P) Form_Edit_Control2.Show(P, Nothing, "", Nothing, Nothing),
            Function(P) Form_Edit_ControlV5.Show(P, Nothing, "", Nothing, Nothing)}
        For Each Open In Opens
            Dim Panel As Panel = Nothing, Button As Button = Nothing
            Using Screen = NewScreen(Panel, Button)
                ' Designer is typed Object, so DesignerCode and Close are bound at run time, which
                ' lets the one loop serve both designer types.
                Dim Designer As Object = Open(Panel)
                Try
                    DragWithTheSelectionFrame(Panel, Button)
                    Assert.Equal(New System.Drawing.Point(60, 48), Button.Location)
                    Assert.Contains("New System.Drawing.Point(60,48)", Designer.DesignerCode)
                Finally
                    Designer.Close()
                End Try
            End Using
        Next
    End Sub
#End Region

#Region "Property editors"
    ''' <summary>
    ''' Opens the button editor on a button and checks that its text box and check box start with
    ''' the button's text and enabled state, then that typing and unticking write straight through
    ''' to the button with no confirm step.
    ''' </summary>
    <Fact>
    Public Sub ButtonEditorWritesItsFieldsToTheButton()
        Dim Target As New Button With {.Text = "Alt", .Enabled = True}
        Using F As New Form
            Dim Editor As New Button_PropertyControl(Target) With {.Dock = DockStyle.Fill}
            F.Controls.Add(Editor)
            F.Show()
            Pump(100)
            ' Find searches all nested controls by name; indexing with (0) throws if the editor
            ' has no control of that name.
            Dim TextBox = CType(Editor.Controls.Find("TextTextBox", True)(0), TextBox)
            Dim Enabled = CType(Editor.Controls.Find("EnabledCheckBox", True)(0), CheckBox)
            Assert.Equal("Alt", TextBox.Text)
            Assert.True(Enabled.Checked)

            TextBox.Text = "Neu"
            Enabled.Checked = False
            Assert.Equal("Neu", Target.Text)
            Assert.False(Target.Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' The dialog is modal, so a timer captures the page title and the one Property_Control on it
    ''' and then closes the form. A close without a button gives Cancel, while the button style
    ''' stays OK and Cancel.
    ''' </summary>
    <Fact>
    Public Sub EditPropertyDialogShowsTheEditorOfTheObject()
        Dim Item As New Folder("Nord")
        Dim Editor As Property_Control = Nothing, Title As String = Nothing
        Using F As New Form_EditProperty
            Dim Timer As New Timer With {.Interval = 200}
            AddHandler Timer.Tick, Sub()
                                       Timer.Stop()
                                       Dim Page = F.Controls.Find("TabPage1", True)(0)
                                       Title = Page.Text
                                       ' Single also asserts that there is exactly one editor on
                                       ' the page.
                                       Editor = Page.Controls.OfType(Of Property_Control).Single
                                       F.Close()
                                   End Sub
            Timer.Start()
            Assert.Equal(DialogResult.Cancel, F.ShowDialog("Ordner", Item, "PanelName"))
            Assert.Equal(TS_Dialog_Form.ButtonStyles.OKCancel, F.ButtonsVisible)
        End Using
        ' Title and Editor are checked after the dialog is disposed, since the timer stored them
        ' in outer variables.
        Assert.Equal("Ordner", Title)
        Assert.Same(Item, Editor.SelectetObject)
    End Sub

    ''' <summary>The editor the form designer (Form_Edit_ControlV5) puts on its simple page for Target.</summary>
    Private Shared Function EditorOf(Target As Control) As Control
        ' Controls that provide their own editor return it through the interface; every other
        ' target is cast to GroupBox, so any other type fails the cast.
        If TypeOf Target Is ICtrl_PropertyControl Then Return CType(Target, ICtrl_PropertyControl).GetPropertyControl
        Return New GroupBox_PropertyControl(CType(Target, GroupBox))
    End Function

    ''' <summary>
    ''' For a GroupBox and a TS_Button, typing into the editor's text box must change the target's
    ''' Text. The value tile then shows its text in the editor, and the numeric field's maximum
    ''' equals the tile height of 80.
    ''' </summary>
    <Fact>
    Public Sub DesignerEditorsShowAndWriteTheirControlsFields()
        For Each Target As Control In {New GroupBox, New TS_Button}
            Using F As New Form
                F.Controls.Add(Target)
                Dim Editor = EditorOf(Target)
                F.Controls.Add(Editor)
                F.Show()
                CType(Editor.Controls.Find("TextTextBox", True)(0), TextBox).Text = "Kopf"
                Assert.Equal("Kopf", Target.Text)
            End Using
        Next
        Using F As New Form
            Dim Tile As New TS_ValueSplitPanel With {.ValueText_ToCalculate = "Anrufe: 3", .Height = 80}
            F.Controls.Add(Tile)
            Dim Editor = EditorOf(Tile)
            F.Controls.Add(Editor)
            F.Show()
            Assert.Equal("Anrufe: 3", Editor.Controls.Find("txt_valText", True)(0).Text)
            Assert.Equal(80D, CType(Editor.Controls.Find("NumericUpDown1", True)(0), NumericUpDown).Maximum)
        End Using
    End Sub

    ''' <summary>
    ''' The binding dialog must open on the column the text box is bound to and write the picked
    ''' column back: the box starts bound to Name and ends bound to Ort.
    ''' </summary>
    <Fact>
    Public Sub DataBindingDialogOpensOnTheColumnTheControlIsBoundToAndBindsThePickedOne()
        Dim Table As New System.Data.DataTable("Kunden")
        Table.Columns.Add("Ort")
        Table.Columns.Add("Name")
        Table.Rows.Add("Kiel", "Meier")
        Dim Source As New BindingSource With {.DataSource = Table}
        Dim Column As String = Nothing, Member As String = Nothing
        Using F As New Form
            Dim Box As New TextBox
            F.Controls.Add(Box)
            Box.DataBindings.Add("Text", Source, "Name")
            F.Show()
            Dim Timer As New Timer With {.Interval = 200}
            AddHandler Timer.Tick, Sub()
                                       ' The timer keeps ticking until the dialog is open, since
                                       ' Exit Sub leaves it running; only the first tick that
                                       ' finds the dialog stops it.
                                       Dim Dialog = Application.OpenForms.OfType(Of Form_DataBinding).FirstOrDefault
                                       If Dialog Is Nothing Then Exit Sub
                                       Timer.Stop()
                                       Dim Tree = CType(Dialog.Controls.Find("BS_TreeView", True)(0), TreeView)
                                       Column = Tree.SelectedNode?.Text
                                       Member = Dialog.Controls.Find("BS_ComboBox", True)(0).Text
                                       ' In this tree, the first child of the second top node is
                                       ' the Ort column, as the assert after the dialog checks.
                                       Tree.SelectedNode = Tree.Nodes(1).Nodes(0)
                                       CType(Dialog.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                                   End Sub
            Timer.Start()
            Dim Items As New Collection
            Items.Add(Source)
            ' ShowDialog blocks until the timer presses OK; the binding source is passed in a VB
            ' Collection.
            Form_DataBinding.ShowDialog(F, Box, Items)
            Assert.Equal("Ort", Box.DataBindings("Text").BindingMemberInfo.BindingField)
        End Using
        Assert.Equal("Name", Column)
        Assert.Equal("Text", Member)
    End Sub

    ''' <summary>
    ''' Picking another column and then pressing Cancel must return Cancel and leave the text box
    ''' bound to Name.
    ''' </summary>
    <Fact>
    Public Sub DataBindingDialogCancelledKeepsTheBindingItHad()
        Dim Table As New System.Data.DataTable("Kunden")
        Table.Columns.Add("Ort")
        Table.Columns.Add("Name")
        Dim Source As New BindingSource With {.DataSource = Table}
        Using F As New Form
            Dim Box As New TextBox
            F.Controls.Add(Box)
            Box.DataBindings.Add("Text", Source, "Name")
            F.Show()
            Dim Timer As New Timer With {.Interval = 200}
            AddHandler Timer.Tick, Sub()
                                       Dim Dialog = Application.OpenForms.OfType(Of Form_DataBinding).FirstOrDefault
                                       If Dialog Is Nothing Then Exit Sub
                                       Timer.Stop()
                                       Dim Tree = CType(Dialog.Controls.Find("BS_TreeView", True)(0), TreeView)
                                       Tree.SelectedNode = Tree.Nodes(1).Nodes(0)
                                       CType(Dialog.Controls.Find("Cancel_Button", True)(0), Button).PerformClick()
                                   End Sub
            Timer.Start()
            Dim Items As New Collection
            Items.Add(Source)
            Assert.Equal(DialogResult.Cancel, Form_DataBinding.ShowDialog(F, Box, Items))
            Assert.Equal("Name", Box.DataBindings("Text").BindingMemberInfo.BindingField)
        End Using
    End Sub

    ''' <summary>
    ''' In a 200-pixel-high top-down flow, five 30-pixel panels at a 32-pixel pitch would fit in one
    ''' column (six rows fit), yet the layout splits them three and two. That gives two columns 152
    ''' wide at x 0 and 154, with rows at 0, 32 and 64.
    ''' </summary>
    <Fact>
    Public Sub FlowPanelLaysItsItemsOutInBalancedColumns()
        Using F As New Form With {.ClientSize = New System.Drawing.Size(400, 300)}
            Dim Flow As New TS_FlowPanel With {.FlowDirection = FlowDirection.TopDown, .PreferredItemSize = New System.Drawing.Size(150, 30), .Bounds = New System.Drawing.Rectangle(0, 0, 310, 200)}
            For i = 1 To 5
                Flow.Controls.Add(New Panel With {.Height = 30})
            Next
            F.Controls.Add(Flow)
            F.Show()
            ' PerformLayout runs the layout now rather than on a later message, so the bounds are
            ' final when they are read.
            Flow.PerformLayout()
            Dim Places = Flow.Controls.Cast(Of Control).Select(Function(c) c.Bounds).ToArray
            Assert.Equal({New System.Drawing.Rectangle(0, 0, 152, 30), New System.Drawing.Rectangle(0, 32, 152, 30), New System.Drawing.Rectangle(0, 64, 152, 30),
                          New System.Drawing.Rectangle(154, 0, 152, 30), New System.Drawing.Rectangle(154, 32, 152, 30)}, Places)
        End Using
    End Sub

    ''' <summary>
    ''' With Top and Left set, a click on the right picture adds Right and keeps the other two
    ''' sides; a DockStyle that is set must read back unchanged.
    ''' </summary>
    <Fact>
    Public Sub DockAnchorControlTogglesTheAnchorSides()
        Using F As New Form
            Dim Editor As New DockAnchorStyleControl
            F.Controls.Add(Editor)
            F.Show()
            Editor.AnchorStyles = AnchorStyles.Top Or AnchorStyles.Left
            Dim Right = Editor.Controls.Find("PicRight", True)(0)
            ' OnClick is protected, so reflection raises the click the way a user's click on the
            ' picture would.
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Right, {EventArgs.Empty})
            Assert.Equal(AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right, Editor.AnchorStyles)
            Editor.DockStyle = DockStyle.Bottom
            Assert.Equal(DockStyle.Bottom, Editor.DockStyle)
        End Using
    End Sub
#End Region

#Region "Pop-ups, notices and help"
    ''' <summary>
    ''' The open event is shared, so the handler is added for this test and removed at its end. A
    ''' left click on the linked button must raise the event with the same PopupInfo and a visible
    ''' popup form.
    ''' </summary>
    <Fact>
    Public Sub ClickOnALinkedControlOpensItsPopup()
        Dim Opened As PopupForm_EventArgs = Nothing
        Dim Handler As PopUpManager.OpenEventHandler = Sub(s, e) Opened = e
        AddHandler PopUpManager.Open, Handler
        Using F As New Form
            Dim Target As New Button With {.Name = "Kunde"}
            F.Controls.Add(Target)
            F.Show()
            Dim Info As New PopupInfo("Kunde Meier", "Rückruf um 10 Uhr")
            PopUpManager.Add(Target, Info)
            Mouse(Target, "MouseClick", MouseButtons.Left, 5, 5)
            Pump(300)

            Assert.NotNull(Opened)
            Assert.Same(Info, Opened.PopupInfo)
            Assert.True(Opened.PopUpForm.Visible)
            ' Removing the link keeps the shared manager from holding a control of a form that is
            ' about to be disposed.
            PopUpManager.Remove(Target)
        End Using
        RemoveHandler PopUpManager.Open, Handler
    End Sub

    ''' <summary>
    ''' A text shows the tray notice with that text as the balloon text; an empty text hides the
    ''' notice at once.
    ''' </summary>
    <Fact>
    Public Sub NotifierShowsAndHidesItsTrayNotice()
        Notifier.Notify("Anruf", "Meier ruft an")
        Assert.True(Notifier.ErrorNotifiery.Visible)
        Assert.Equal("Meier ruft an", Notifier.ErrorNotifiery.BalloonTipText)
        Notifier.Notify("Anruf", "")
        Assert.False(Notifier.ErrorNotifiery.Visible)
        ' Or once the time given has passed.
        Notifier.Notify("Anruf", "Meier ruft an", ToolTipIcon.Info, 200)
        Assert.True(Notifier.ErrorNotifiery.Visible)
        ' 600 ms of pumping lets the 200 ms timeout pass well within the wait.
        Pump(600)
        Assert.False(Notifier.ErrorNotifiery.Visible)
    End Sub

    ''' <summary>Points the help files at a new folder two levels below a temporary one (Mapping.Save copies two levels up).</summary>
    Private Shared Sub NewHelpFolder()
        ' A new GUID on each call gives each test its own folder, so no mapping file from an
        ' earlier run is read.
        Dim Folder = Path.Combine(Path.GetTempPath(), "SyteTraHelp_" & Guid.NewGuid.ToString("N"), "a", "b")
        Directory.CreateDirectory(Folder)
        TS_Help.Helper.HelpFile_Name = Path.Combine(Folder, "Hilfe")
    End Sub

    ''' <summary>
    ''' Saves one entry for a panel, then a fresh Mapping reads it back. The id of a control inside
    ''' that panel finds the panel's entry through its dotted prefix, while an id under another form
    ''' finds nothing.
    ''' </summary>
    <Fact>
    Public Sub HelpMappingFindsTheEntryOfTheNearestParentControl()
        NewHelpFolder()
        Dim Mapping = TS_Help.Helper.Mapping
        Mapping.Add(New TS_Help.MapItem With {.ID = "Form_Main.Panel1", .Link = "kunden.htm"})
        Mapping.Save()

        Dim Loaded As New TS_Help.Mapping
        Dim Item = Loaded.FindMapItemById("Form_Main.Panel1.Button1")
        Assert.Equal("kunden.htm", Item.Link)
        Assert.Null(Loaded.FindMapItemById("Form_Other.Button1"))
    End Sub

    ''' <summary>
    ''' Opens the mapping editor on a control id over an empty file and presses its save button; a
    ''' fresh mapping must then hold an entry for that id.
    ''' </summary>
    <Fact>
    Public Sub HelpMappingEditorSavesAnEntryForTheControlItIsOpenedOn()
        NewHelpFolder()
        ' A mapping file that can't be read (here an empty one) leaves the editor an empty list.
        File.WriteAllText(TS_Help.Helper.DefaultHelpMapping, "")
        Using F As New Form_EditHelpMapping("Form_Main.Button1")
            F.Show()
            Pump(100)
            ' The save button may sit in a tool strip on the form or one level deeper, so both
            ' levels are searched and the strip holding that item is taken.
            Dim Bar = F.Controls.OfType(Of ToolStrip).Concat(F.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.OfType(Of ToolStrip))).First(Function(t) t.Items.ContainsKey("ToolStripButtonSave"))
            Bar.Items("ToolStripButtonSave").PerformClick()
        End Using
        Assert.NotNull(New TS_Help.Mapping().FindMapItemById("Form_Main.Button1"))
    End Sub

    ''' <summary>
    ''' In edit mode, F1 on a tree whose selected node has no Tag must open the mapping editor with
    ''' an id built from the form and tree names, Form_Main.Baum. That id is then saved and read
    ''' back.
    ''' </summary>
    <Fact>
    Public Sub F1OnATreeNodeWithoutTagOpensTheEditorForTheTreesPath()
        NewHelpFolder()
        ' EditMode is shared state, so it is reset in Finally to keep later tests out of edit
        ' mode.
        TS_Help.Helper.EditMode = True
        Try
            Using F As New Form With {.Name = "Form_Main"}
                Dim Tree As New TreeView With {.Name = "Baum"}
                Tree.Nodes.Add("Nord")
                F.Controls.Add(Tree)
                Dim HelpHandler As New TS_Help.Helper(F)
                F.Show()
                F.ActiveControl = Tree
                Tree.SelectedNode = Tree.Nodes(0)
                ' The F1 press is simulated by calling the form's protected OnKeyDown through
                ' reflection.
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, {New KeyEventArgs(Keys.F1)})
                Pump(100)
                ' Single asserts that exactly one editor opened; Using closes it after the save.
                Using Editor = Application.OpenForms.OfType(Of Form_EditHelpMapping).Single
                    Dim Bar = Editor.Controls.OfType(Of ToolStrip).Concat(Editor.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.OfType(Of ToolStrip))).First(Function(t) t.Items.ContainsKey("ToolStripButtonSave"))
                    Bar.Items("ToolStripButtonSave").PerformClick()
                End Using
            End Using
        Finally
            TS_Help.Helper.EditMode = False
        End Try
        Dim Loaded As New TS_Help.Mapping
        Loaded.Load()
        Assert.Contains("Form_Main.Baum", Loaded.Cast(Of TS_Help.MapItem).Select(Function(i) i.ID))
    End Sub
#End Region

#Region "Dialogs and controls"
    ''' <summary>A wizard of three pages as the program's dialogs derive it; the middle page is skipped.</summary>
    Private Class Wizard
        Inherits TS_Dialog_Form
        ''' <summary>
        ''' The tab control is built with the form and only handed to Wiz_Control by the test once
        ''' the form is shown.
        ''' </summary>
        Public Pages As New TabControl
        Public Sub New()
            For Each PageName As String In {"Verbindung", "Optional", "Fertig"}
                Pages.TabPages.Add(New TabPage(PageName))
            Next
            Controls.Add(Pages)
        End Sub
        ''' <summary>
        ''' Hides every page titled Optional, so the wizard steps from the first page straight to
        ''' the last one.
        ''' </summary>
        Public Overrides Function WIZ_HidePage(ByRef Page As TabPage) As Boolean
            Return Page.Text = "Optional"
        End Function
    End Class

    ''' <summary>
    ''' Start shows the first page with forward and cancel buttons. One step forward skips the
    ''' hidden middle page and shows the last page with finish buttons, and one step back returns to
    ''' the first page, not the hidden one.
    ''' </summary>
    <Fact>
    Public Sub WizardLeadsThroughItsPagesAndBack()
        Using F As New Wizard
            F.Show()
            F.Wiz_Control = F.Pages
            F.WIZ_Start()
            Assert.Equal("Verbindung", F.Caption)
            Assert.Equal(TS_Dialog_Form.ButtonStyles.ForwardCancel, F.ButtonsVisible)

            F.WIZ_NextPage_Click()
            Assert.Equal("Fertig", F.Caption)
            Assert.Equal(TS_Dialog_Form.ButtonStyles.Finished, F.ButtonsVisible)

            F.WIZ_PrePage_Click()
            Assert.Same(F.Pages.TabPages(0), F.Pages.SelectedTab)
        End Using
    End Sub

    ''' <summary>
    ''' Back on the first page stays there, and the step history is not spoiled: the next step still
    ''' skips to the last page.
    ''' </summary>
    <Fact>
    Public Sub WizardBackOnItsFirstPageStaysThereAndKeepsItsHistory()
        Using F As New Wizard
            F.Show()
            F.Wiz_Control = F.Pages
            F.WIZ_Start()
            F.WIZ_PrePage_Click()
            Assert.Same(F.Pages.TabPages(0), F.Pages.SelectedTab)

            F.WIZ_NextPage_Click()
            Assert.Equal(TS_Dialog_Form.ButtonStyles.Finished, F.ButtonsVisible)
        End Using
    End Sub

    ''' <summary>
    ''' With MaxValue 100 and each value at 25, each share takes a quarter of the 202-pixel width,
    ''' about 50 pixels. So x 25 lies in the green part, x 75 in the red one and x 150 past both, on
    ''' a colourless pixel. Setting "besetzt" in lower case reaches the "Besetzt" entry.
    ''' </summary>
    <Fact>
    Public Sub DiagramBarPaintsEachValueAsItsShareOfTheWidth()
        Dim Bar As New DiagramBar With {.MaxValue = 100, .Orientation = Orientation.Horizontal}
        Bar.Add("Frei", System.Drawing.Color.Green)
        Bar.Add("Besetzt", System.Drawing.Color.Red)
        Bar("Frei") = 25
        Bar("besetzt") = 25
        Using Image As New System.Drawing.Bitmap(202, 12)
            Using G = System.Drawing.Graphics.FromImage(Image)
                Bar.Paint(G, New System.Drawing.Rectangle(0, 0, 202, 12))
            End Using
            Dim Green = Image.GetPixel(25, 10), Red = Image.GetPixel(75, 10), Empty = Image.GetPixel(150, 10)
            Assert.True(Green.G > 100 AndAlso Green.R < 50, Green.ToString)
            Assert.True(Red.R > 200 AndAlso Red.G < 50, Red.ToString)
            Assert.True(Empty.R = Empty.G AndAlso Empty.G = Empty.B, Empty.ToString)
        End Using
    End Sub

    <Fact>
    Public Sub BgrColorPacksBlueHighest()
        ' Red 255 lands in the lowest byte (FF) and blue 16 in the third byte (10), with green 0
        ' between them; the constructor and the shared converter must agree.
        Assert.Equal(&H1000FF, New TS_BGRColor(255, 0, 16).BGR)
        Assert.Equal(&H1000FF, TS_BGRColor.BGRFromARGB(System.Drawing.Color.FromArgb(255, 0, 16)))
    End Sub
#End Region

#Region "Windows"
    ''' <summary>Settings of a bar docked at Edge, Width pixels wide.</summary>
    Private Shared Function DockedAt(Edge As TS_DockedForm.DockStyle, Width As Integer) As FormSettings
        ' Only edge and width matter to these tests, since the docked bars are expected to span
        ' the full screen height.
        Return New FormSettings With {.DockedSettings = New TS_AppBarSettings With {.abEdge = Edge, .szDockSize = New System.Drawing.Size(Width, 100)}}
    End Function

    ''' <summary>
    ''' Two bars docked left take strips side by side: the first at the screen's left edge, 150
    ''' wide, and the second right after it at Left + 150, 120 wide, both full height. Moving the
    ''' first bar to the right edge places it at Right − 150.
    ''' </summary>
    <Fact>
    Public Sub DockedFormsTakeTheirStripsSideBySideAndMoveToAnotherEdge()
        Dim Area = Screen.PrimaryScreen.Bounds
        Using First As New TS_DockedForm, Second As New TS_DockedForm
            First.Show()
            Second.Show()
            First.Settings = DockedAt(TS_DockedForm.DockStyle.LEFT, 150)
            Second.Settings = DockedAt(TS_DockedForm.DockStyle.LEFT, 120)
            Pump(100)
            Assert.Equal(New System.Drawing.Rectangle(Area.Left, Area.Top, 150, Area.Height), First.Bounds)
            Assert.Equal(New System.Drawing.Rectangle(Area.Left + 150, Area.Top, 120, Area.Height), Second.Bounds)
            First.Dock = TS_DockedForm.DockStyle.RIGHT
            Pump(200)
            Assert.Equal(New System.Drawing.Rectangle(Area.Right - 150, Area.Top, 150, Area.Height), First.Bounds)
            First.Close()
            Second.Close()
        End Using
    End Sub

    ''' <summary>
    ''' With the cursor far from the bar, auto-hide slides it out until 4 pixels remain, so Left
    ''' becomes Area.Left − 146 for a 150-pixel bar; with the cursor at the edge, the bar comes back
    ''' to its full bounds.
    ''' </summary>
    <Fact>
    Public Sub AutoHiddenBarLeavesAStripAtTheEdgeAndComesBackUnderTheCursor()
        Dim Area = Screen.PrimaryScreen.Bounds
        Using Bar As New TS_DockedForm
            Bar.Show()
            Bar.Settings = DockedAt(TS_DockedForm.DockStyle.LEFT, 150)
            Cursor.Position = New System.Drawing.Point(Area.Left + 600, 300)
            Bar.AutoHide = True
            ' Hiding and showing happen over time after the cursor moves, so the test waits in
            ' whole seconds.
            Pump(2500)
            Assert.Equal(Area.Left - 146, Bar.Left)
            Cursor.Position = New System.Drawing.Point(Area.Left + 1, 300)
            Pump(1500)
            Assert.Equal(New System.Drawing.Rectangle(Area.Left, Area.Top, 150, Area.Height), Bar.Bounds)
            Bar.Close()
        End Using
    End Sub

    ''' <summary>
    ''' A unique key per run stores the right-edge settings under the bar's name; a new bar given
    ''' the same name must dock at the right edge again, 140 pixels wide.
    ''' </summary>
    <Fact>
    Public Sub DockedFormDocksAgainAtTheEdgeSavedUnderItsName()
        Dim Key = "UITests_Bar_" & Guid.NewGuid.ToString("N")
        Dim Area = Screen.PrimaryScreen.Bounds
        Using Bar As New TS_DockedForm
            Bar.Show()
            Bar.Settings = DockedAt(TS_DockedForm.DockStyle.RIGHT, 140)
            Bar.FormSettingsName = Key
            Bar.Close()
        End Using
        Using Again As New TS_DockedForm
            Again.Show()
            Again.FormSettingsName = Key
            Assert.Equal(TS_DockedForm.DockStyle.RIGHT, Again.Dock)
            Assert.Equal(New System.Drawing.Rectangle(Area.Right - 140, Area.Top, 140, Area.Height), Again.Bounds)
            Again.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Dragging the handle from (10,10) to (30,25) moves the form by 20, 15, from (100,100) to
    ''' (120,115). Near the lower right corner of the 300 by 200 form, a left drag from (298,198) to
    ''' (318,208) then grows it by 20, 10 to 320 by 210.
    ''' </summary>
    <Fact>
    Public Sub FormMoverDragsTheWindowByItsHandleAndSizesItAtTheCorner()
        Using F As New Form With {.FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.Manual, .Bounds = New System.Drawing.Rectangle(100, 100, 300, 200)}
            Dim Grip As New Panel With {.Dock = DockStyle.Top, .Height = 30}
            F.Controls.Add(Grip)
            F.Show()
            Dim Mover As New FormMover(F, Grip)
            Mouse(Grip, "MouseMove", MouseButtons.Left, 10, 10)
            Mouse(Grip, "MouseMove", MouseButtons.Left, 30, 25)
            Assert.Equal(New System.Drawing.Point(120, 115), F.Location)

            ' The move with no button comes first, as a pointer arriving at the corner before the
            ' button is held.
            Mouse(F, "MouseMove", MouseButtons.None, 298, 198)
            Mouse(F, "MouseMove", MouseButtons.Left, 298, 198)
            Mouse(F, "MouseMove", MouseButtons.Left, 318, 208)
            Assert.Equal(New System.Drawing.Size(320, 210), F.Size)
        End Using
    End Sub

    ''' <summary>
    ''' Sends message number &amp;H312 with wParam 7 to the protected WndProc through reflection;
    ''' KeyPressed must report 7 as the id.
    ''' </summary>
    <Fact>
    Public Sub HotKeyMessageRaisesKeyPressedWithItsId()
        Using Keys As New HotKeys
            Dim Pressed As Integer = -1
            AddHandler Keys.KeyPressed, Sub(s, e) Pressed = e.ID
            Dim HotKey = Message.Create(Keys.Handle, &H312, New IntPtr(7), IntPtr.Zero)
            GetType(HotKeys).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Keys, {HotKey})
            Assert.Equal(7, Pressed)
        End Using
    End Sub

    ''' <summary>
    ''' The first form's changed bounds are saved under a unique key when it closes. A second form
    ''' given the same key already has a Manual start and those bounds after the saver's
    ''' constructor, before it is shown.
    ''' </summary>
    <Fact>
    Public Sub FormSettingSaverRestoresTheWindowPosition()
        Dim Key = "UITests_" & Guid.NewGuid.ToString("N")
        Using First As New Form With {.StartPosition = FormStartPosition.Manual, .Bounds = New System.Drawing.Rectangle(100, 120, 400, 300)}
            Dim Saver As New FormSettingSaver(First, Key)
            First.Show()
            First.Bounds = New System.Drawing.Rectangle(140, 160, 420, 310)
            Pump(100)
            First.Close()
        End Using
        Using Second As New Form With {.StartPosition = FormStartPosition.CenterScreen, .Size = New System.Drawing.Size(200, 200)}
            Dim Saver As New FormSettingSaver(Second, Key)
            Assert.Equal(FormStartPosition.Manual, Second.StartPosition)
            Assert.Equal(New System.Drawing.Rectangle(140, 160, 420, 310), Second.Bounds)
        End Using
    End Sub
#End Region

    ''' <summary>
    ''' The formatter, with an indent of 4, indents the body line of the Sub by four spaces and
    ''' gives keyword, comment and identifier three different colours.
    ''' </summary>
    <Fact>
    Public Sub VBSourceFormatIndentsAndColoursCode()
        ' The lines are joined with vbLf only; Lines(1) is the Dim line.
        Dim Box As New RichTextBox With {.Text = "Sub Test()" & vbLf & "Dim x As Integer ' Zähler" & vbLf & "End Sub" & vbLf}
        Dim Format As New VBSourceformat(Box, 4)
        Format.DoFormatNow()

        Assert.Equal("    Dim x As Integer ' Zähler", Box.Lines(1))
        Box.Select(Box.Text.IndexOf("Dim"), 3)
        Dim Keyword = Box.SelectionColor
        Box.Select(Box.Text.IndexOf("Zähler"), 6)
        Dim Comment = Box.SelectionColor
        ' The selection covers only the x between the two spaces.
        Box.Select(Box.Text.IndexOf(" x ") + 1, 1)
        Dim Name = Box.SelectionColor
        Assert.NotEqual(Name, Keyword)
        Assert.NotEqual(Name, Comment)
        Assert.NotEqual(Keyword, Comment)
    End Sub

#Region "Runtime code and RTF"
    ''' <summary>
    ''' GetText turns the box's RTF back into its text, with TrimEnd dropping a trailing line end; a
    ''' string that is not RTF comes back unchanged.
    ''' </summary>
    <Fact>
    Public Sub RtfIsConvertedToPlainText()
        Dim Box As New RichTextBox With {.Text = "Rückruf bei Meier"}
        Assert.Equal("Rückruf bei Meier", RTF_Converter.GetText(Box.Rtf).TrimEnd())
        Assert.Equal("kein RTF", RTF_Converter.GetText("kein RTF"))
    End Sub

    ''' <summary>
    ''' Text made bold in the editor's box is read by the text manager as plain "Notiz", while its
    ''' RTF keeps the bold \b control word; setting Value replaces the text.
    ''' </summary>
    <Fact>
    Public Sub RtfEditorShowsTheTextItIsGiven()
        Using F As New Form_RTFEditor
            F.Show()
            Pump(100)
            F.rtf.Text = "Notiz"
            F.rtf.SelectAll()
            F.rtf.SelectionFont = New System.Drawing.Font(F.rtf.Font, System.Drawing.FontStyle.Bold)
            Dim Manager As New TS_RTF_Textmanager_old With {.RTF = F.rtf.Rtf}
            Assert.Equal("Notiz", Manager.Text.TrimEnd())
            Assert.Contains("\b", Manager.RTF)
            Manager.Value = "Ärger"
            Assert.Equal("Ärger", Manager.Text.TrimEnd())
        End Using
    End Sub
#End Region

End Class
