' Implements a single-instance tool window that edits a live control tree at run time. It lists
' the named controls under ParentControl, shows the selection in a PropertyGrid, places new
' controls from a toolbox list or from data-source tree nodes, and serializes the tree into
' designer code that the Save event passes on together with user code. The shared Show function
' creates the one Form instance or reuses it. Setting ParentControl rebuilds the ControlSelector
' and the control list, and setting CollecionOfItems rebuilds the binding-source tree. Placing a
' control takes two steps: a toolbox click or a tree press stores the new control in
' CreatingControl, and _MouseUp over a container adds it. The Selecting flag stops the ComboBox,
' PropertyGrid and name TextBox handlers from re-entering each other while one of them updates the
' others.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Public Class Form_Edit_Control2
    ''' <summary>
    ''' Raised only by the Save toolbar handler, and only when the serialized designer code is not
    ''' empty; handlers receive the edited root control and both code strings.
    ''' </summary>
    Public Event Save(Sender As Object, ParentControl As Control, DesingerCode As String, UserCode As String)
    ''' <summary>
    ''' Lets the host supply the control for a toolbox entry or a data field by setting NewObject
    ''' ByRef; a Nothing result means the toolbox path creates nothing and the column path falls
    ''' back to a plain TextBox.
    ''' </summary>
    Public Event CreateNewControl(Sender As Object, ControlTypName As String, ByRef NewObject As Object)
    ''' <summary>
    ''' Root of the edited tree; WithEvents lets this window close when the root is disposed and
    ''' clear the pending control on Escape.
    ''' </summary>
    Dim WithEvents _ParentControl As Control
    ''' <summary>
    ''' Re-entrancy guard: it is set while one selection handler updates the other controls, so
    ''' their change events return at once instead of bouncing back and forth.
    ''' </summary>
    Dim Selecting As Boolean = False
    ''' <summary>
    ''' The one editor instance that Show hands out; FormClosing sets it to Nothing so the next Show
    ''' builds a fresh window.
    ''' </summary>
    Shared Form As Form_Edit_Control2


#Region "Editors"
    ''' <summary>
    ''' Code viewers are created on first use, and each is set to Nothing in its own FormClosing
    ''' handler so the toolbar buttons create it again the next time.
    ''' </summary>
    Private WithEvents Form_UserCodeEditor As Form_RTFEditor
    Private WithEvents Form_DesingerCodeEditor As Form_RTFEditor
#End Region 'Editors


    ''' <summary>
    ''' Replaced by RefreshControls for the current root, which disposes the previous instance
    ''' first; its events drive the selection, the context menu and list rebuilds.
    ''' </summary>
    Private WithEvents ControlSelector As SyteTra.Desiner.ControlSelector

    Private _ListOfReference As List(Of String)

    Public Property ListOfReference() As List(Of String)
        Get
            ' Built on first read with two entries, SyteTra.dll and the running executable's name;
            ' Show appends to this list and Test hands it to the serializer.
            If _ListOfReference Is Nothing Then
                _ListOfReference = New List(Of String)
                _ListOfReference.Add("SyteTra.dll")
                _ListOfReference.Add(My.Application.Info.AssemblyName & ".exe")
            End If
            Return _ListOfReference
        End Get
        Set(ByVal value As List(Of String))
            _ListOfReference = value
        End Set
    End Property

    ''' <summary>
    ''' Passed from Show straight through to Control_Serializer.CreateControls on Test; this class
    ''' never inspects it.
    ''' </summary>
    Dim e_Object As Object

    Dim _Code_User As String

    ''' <summary>
    ''' While the user-code editor is open, its text replaces the stored value on each read; an
    ''' empty result falls back to Control_Serializer.Default_VBCode_User.
    ''' </summary>
    Public Property Code_User() As String
        Get
            If Not Form_UserCodeEditor Is Nothing Then
                _Code_User = Form_UserCodeEditor.rtf.Text
            End If
            If _Code_User = "" Then
                _Code_User = Control_Serializer.Default_VBCode_User
            End If
            Return _Code_User
        End Get
        Set(ByVal value As String)
            _Code_User = value
        End Set
    End Property
    ''' <summary>
    ''' Serializes ParentControl and CollecionOfItems again on every read and, as a side effect,
    ''' writes the result into the designer-code viewer if it is open, so any read keeps that viewer
    ''' current.
    ''' </summary>
    Public ReadOnly Property DesignerCode() As String
        Get
            Dim Serializer As New Control_Serializer
            Dim Rem_String As String = Serializer.Serialize(Me.ParentControl, Me.CollecionOfItems)
            If Not Form_DesingerCodeEditor Is Nothing Then
                Form_DesingerCodeEditor.rtf.Text = Rem_String
            End If
            Return Rem_String
        End Get
    End Property
    Dim _DataSet As System.Data.DataSet
    Public Property DataSet() As System.Data.DataSet
        Get
            Return _DataSet
        End Get
        Set(ByVal value As System.Data.DataSet)
            _DataSet = value
        End Set
    End Property

    Dim _CollecionOfItems As Collection
    ''' <summary>
    ''' The setter rebuilds the data-source tree from the BindingSource items in the new collection.
    ''' </summary>
    Public Property CollecionOfItems() As Collection
        Get
            Return _CollecionOfItems
        End Get
        Set(ByVal value As Collection)
            _CollecionOfItems = value
            RefreshBindgSourceTree()
        End Set
    End Property
    ''' <summary>
    ''' The value must not be Nothing and must already sit on a form, because FindForm is
    ''' dereferenced at once. KeyPreview lets the host form see key events first.
    ''' </summary>
    Public Property ParentControl() As Control
        Get
            Return _ParentControl
        End Get
        Set(ByVal value As Control)
            _ParentControl = value
            _ParentControl.FindForm().KeyPreview = True
            Dim Liste As New List(Of KeyValuePair(Of String, Control))
            ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
            ' RefreshControls rebinds the ComboBox, which can raise SelectedIndexChanged;
            ' Selecting keeps that from pushing the first list entry into the PropertyGrid.
            Selecting = True
            RefreshControls()
            ' Key is the "Name  (Type)" label built by GetControlList, and Value is the control
            ' itself.
            ComboBox1.DisplayMember = "Key"
            ComboBox1.ValueMember = "Value"

            Selecting = False
        End Set
    End Property



    ''' <summary>
    ''' Returns the one editor window. On the first call it creates the window, attaches a
    ''' FormSettingSaver under the key Toolbox, shows it, assigns the root and collection, and opens
    ''' TabPage2 with the first source expanded when the collection has items. Later calls either
    ''' bring the window to the front for the same root or retarget it to a new root. Any exception
    ''' is logged and Nothing is returned.
    ''' </summary>
    Public Shared Overloads Function Show(ParentControl As Control, CollecionOfItems As Collection, VBCode_User As String, e_Object As Object, AddTOListOfReference As List(Of String)) As Form_Edit_Control2
        Try
            If Form Is Nothing Then
                Form = New Form_Edit_Control2()
                Dim fss As New FormSettingSaver(Form, "Toolbox")
                ParentControl.FindForm().KeyPreview = True
                Form.Show()
                Form.ParentControl = ParentControl
                Form.CollecionOfItems = CollecionOfItems
                If CollecionOfItems IsNot Nothing Then
                    If CollecionOfItems.Count > 0 Then
                        Form.TabControl1.SelectedTab = Form.TabPage2
                        If Form.DS_TreeView.Nodes.Count > 0 Then
                            Form.DS_TreeView.Nodes(0).Expand()
                        End If
                    End If
                End If

                Form.Code_User = VBCode_User
                Form.e_Object = e_Object
                Form.TopMost = True
                ' The additions go after the two default entries that the ListOfReference getter
                ' creates on first read.
                If Not AddTOListOfReference Is Nothing Then
                    Form.ListOfReference.AddRange(AddTOListOfReference)
                End If

                Return Form
            Else
                ' Same root: nothing is reset, so selection and any pending control stay as they
                ' were.
                If ParentControl Is Form.ParentControl Then
                    Form.Show()
                    Form.Activate()
                    Form.TopMost = True
                    Return Form
                Else
                    ' Different root: the old selector is disposed before the ParentControl setter
                    ' builds a new one. AddTOListOfReference is applied only on the new-window
                    ' path above.
                    Form.Show()
                    Form.TopMost = True
                    Form.ControlSelector.Dispose()
                    Form.ParentControl = ParentControl
                    Form.CollecionOfItems = CollecionOfItems
                    Form.Code_User = VBCode_User
                    Form.e_Object = e_Object
                    Return Form
                End If

            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Depth-first walk that adds every named descendant as ("Name  (FullTypeName)", control), each
    ''' parent before its children. An unnamed control is skipped together with its whole subtree.
    ''' The List argument is filled in place and also returned; pass Nothing to start a new list.
    ''' Example: Panel1 holding Button1 gives "Panel1  (System.Windows.Forms.Panel)" followed by
    ''' "Button1  (System.Windows.Forms.Button)". The root itself is never added.
    ''' </summary>
    Function GetControlList(ParentControl As Control, IncludeUserControl As Boolean, ByRef List As List(Of KeyValuePair(Of String, Control))) As List(Of KeyValuePair(Of String, Control))

        If List Is Nothing Then
            List = New List(Of KeyValuePair(Of String, Control))
        End If

        For Each item As Control In ParentControl.Controls
            If item.Name IsNot Nothing Then
                If item.Name <> "" Then
                    List.Add(New KeyValuePair(Of String, Control)(item.Name & "  (" & item.GetType.ToString & ")", item))
                    ' Only the immediate base type is tested, so the children of a control whose
                    ' direct base is UserControl are walked only when IncludeUserControl is True;
                    ' deeper UserControl subclasses are always walked.
                    If IncludeUserControl Or Not item.GetType().BaseType.Equals(GetType(UserControl)) Then
                        If item.HasChildren Then
                            If item.Name <> "" Then
                                GetControlList(item, IncludeUserControl, List)
                            End If
                        End If
                    End If
                End If
            End If
        Next

        Return List

    End Function

    Private Sub _MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    End Sub
    ''' <summary>
    ''' Press point in the sender's client coordinates; the move, rubber-band and drop calculations
    ''' measure from it.
    ''' </summary>
    Dim MouseDownLocation As Point

    ''' <summary>
    ''' Late-bound holder of the control waiting to be placed, with Nothing meaning plain
    ''' select-and-move mode. Late binding lets Name, Location and DataBindings be set on whatever
    ''' object CreateNewControl returns.
    ''' </summary>
    Dim CreatingControl

    ''' <summary>
    ''' Assembly returned by the last Test run.
    ''' </summary>
    Dim assy As System.Reflection.Assembly

    ''' <summary>
    ''' With nothing pending, a left drag moves the selected control by the offset from the press
    ''' point, snapped to the grid. ParentControl itself is never moved. Hovering without a button
    ''' only sets the cursor hint: containers get Default, other controls get SizeWE within 5 px of
    ''' the right edge and SizeAll elsewhere.
    ''' </summary>
    Private Sub _MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If Me.CreatingControl Is Nothing Then
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                Dim A_Control As Control = Me.PropertyGrid1.SelectedObject
                If A_Control Is Nothing Then
                    Exit Sub
                End If
                If A_Control Is Me.ParentControl Then
                Else
                    ParentControl.FindForm.Cursor = Cursors.SizeAll
                    ' Example: a control at Left 40 dragged from press X 10 to X 17 gives 47,
                    ' which GetRastertLoaction snaps to 48. Since e is relative to the sender,
                    ' each move adds the offset from the original press.
                    A_Control.Location = GetRastertLoaction(New Point(A_Control.Left + e.X - Me.MouseDownLocation.X, A_Control.Top + e.Y - Me.MouseDownLocation.Y))
                End If
            ElseIf e.Button = System.Windows.Forms.MouseButtons.None Then
                Dim obj As Control = sender

                If e.X > obj.Width - 5 Then
                    If TypeOf obj Is TabPage Or TypeOf obj Is Panel Or TypeOf obj Is Form Or TypeOf obj Is GroupBox Then
                        ParentControl.FindForm.Cursor = Cursors.Default
                    Else
                        ParentControl.FindForm().Cursor = Cursors.SizeWE
                    End If
                    ' A hover with no button pressed discards any leftover rubber-band panel.
                    If SizeLabel IsNot Nothing Then
                        SizeLabel.Dispose()
                        SizeLabel = Nothing
                    End If
                Else
                    If TypeOf obj Is TabPage Or TypeOf obj Is Panel Or TypeOf obj Is Form Or TypeOf obj Is GroupBox Then
                        ParentControl.FindForm.Cursor = Cursors.Default
                    Else
                        ParentControl.FindForm.Cursor = Cursors.SizeAll
                    End If

                    If SizeLabel IsNot Nothing Then
                        SizeLabel.Dispose()
                        SizeLabel = Nothing
                    End If
                End If
            End If
        Else
            ' While a control is pending, a left drag resizes the rubber-band panel to the snapped
            ' extent. Example: a drag from (10,10) to (55,31) gives 45 by 21, which snaps to 44 by
            ' 20.
            If e.Button = Windows.Forms.MouseButtons.Left And Not _DragFromDSTree Then
                If SizeLabel IsNot Nothing Then
                    SizeLabel.Size = GetRastertLoaction(New Point(e.X - MouseDownLocation.X, e.Y - MouseDownLocation.Y))
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' If the sender is among the named descendants of the root, it goes into the PropertyGrid and
    ''' Nothing is returned. Otherwise the sender's Parent is returned, and it is also selected when
    ''' SetAsSelectetItem is True. The root is not in that list, so a click on the root resolves to
    ''' the root's Parent. Errors are logged and give Nothing.
    ''' </summary>
    Private Function GetClickedControl(Sender As Object, SetAsSelectetItem As Boolean) As Control
        Try
            Dim obj As Control = Sender
            For Each item As KeyValuePair(Of String, Control) In GetControlList(ParentControl, False, Nothing)
                If item.Value Is obj Then
                    PropertyGrid1.SelectedObject = obj
                    Return Nothing
                End If
            Next
            If SetAsSelectetItem Then
                PropertyGrid1.SelectedObject = obj.Parent
            End If
            Return obj.Parent
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Rubber-band panel that shows the size of the pending control; _MouseDown creates it and the
    ''' hover branch of _MouseMove disposes it.
    ''' </summary>
    Dim SizeLabel As Panel
    ''' <summary>
    ''' Records the press point. When a control is pending, it adds one 10 by 10 bordered,
    ''' transparent panel to the pressed control at the press point; otherwise it selects what was
    ''' pressed.
    ''' </summary>
    Private Sub _MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        MouseDownLocation = e.Location

        If Not Me.CreatingControl Is Nothing Then

            If SizeLabel Is Nothing Then
                SizeLabel = New Panel
                SizeLabel.BorderStyle = BorderStyle.FixedSingle
                SizeLabel.BackColor = Color.Transparent
                SizeLabel.Location = e.Location
                SizeLabel.Name = "Sizer"
                SizeLabel.Size = New Point(10, 10)
                ' sender is late bound here, so the pressed object must have a Controls
                ' collection.
                sender.Controls.Add(SizeLabel)
                SizeLabel.BringToFront()

            End If
        Else
            If Me.CreatingControl Is Nothing Then
                Dim Container = GetClickedControl(sender, True)
            Else
            End If
        End If


    End Sub
    ''' <summary>
    ''' Drops the pending control only on release over a TabPage, Panel, Form or GroupBox; over any
    ''' other control it stays pending. When _DragFromDSTree is False, the control goes to the
    ''' snapped press point and takes the snapped drag size only if both sides exceed 10. Example:
    ''' press (8,8) and release (69,35) give location (8,8) and size 60 by 28.
    ''' </summary>
    Private Sub _MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If Not Me.CreatingControl Is Nothing Then
            Dim obj As Control = sender
            If TypeOf obj Is TabPage Or TypeOf obj Is Panel Or TypeOf obj Is Form Or TypeOf obj Is GroupBox Then
                If _DragFromDSTree Then
                    CreatingControl.Location = GetRastertLoaction(e.Location)
                Else
                    CreatingControl.Location = GetRastertLoaction(MouseDownLocation)
                    Dim w = GetRastertSize(e.Location.X - MouseDownLocation.X, e.Location.Y - MouseDownLocation.Y)
                    If w.Width > 10 And w.Height > 10 Then
                        CreatingControl.Size = w
                    End If
                End If

                obj.Controls.Add(Me.CreatingControl)
                Me.CreatingControl.BringToFront()
                ' The selector and ComboBox list are rebuilt before the PropertyGrid selection, so
                ' the selection sync can find the new control's list entry.
                RefreshControls()
                PropertyGrid1.SelectedObject = Me.CreatingControl
                ParentControl.FindForm.Cursor = Cursors.Default
                Me.Cursor = Cursors.Default
                CreatingControl = Nothing
            End If
        Else
            ' With no control pending, a right release selects what was clicked and opens the
            ' control context menu at the cursor.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim Container = GetClickedControl(sender, True)
                Me.Control_ContextMenuStrip.Show(Control.MousePosition)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Gives any control added without a name a unique one from its short type name, then rebuilds
    ''' the lists so the control shows up in them.
    ''' </summary>
    Private Sub _ControlAdded(sender As Object, e As System.Windows.Forms.ControlEventArgs)

        If e.Control.Name = "" Then
            e.Control.Name = FindFreeName(e.Control.GetType.ToString())
        End If

        RefreshControls()
    End Sub

    ''' <summary>
    ''' Pushes the chosen list entry into the PropertyGrid, the name box and the ControlSelector.
    ''' Exceptions, such as those caused by having no selected item, are swallowed, and Selecting is
    ''' reset either way.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If Selecting Then
            Exit Sub
        End If
        Selecting = True
        Try
            Me.PropertyGrid1.SelectedObject = Me.ComboBox1.SelectedItem.value
            Me.TextBox1.Text = Me.PropertyGrid1.SelectedObject.Name
            ControlSelector.SelectControl(Me.ComboBox1.SelectedItem.value)
        Catch ex As Exception
        End Try
        Selecting = False
    End Sub

    ''' <summary>
    ''' Mirrors a PropertyGrid selection into the name box and the ComboBox by finding the entry
    ''' whose Value is the same object; with no match the ComboBox keeps its previous item. A
    ''' Nothing entry becomes an empty pair so that the comparison still runs.
    ''' </summary>
    Private Sub PropertyGrid1_SelectedObjectsChanged(sender As System.Object, e As System.EventArgs) Handles PropertyGrid1.SelectedObjectsChanged
        If Selecting Then
            Exit Sub
        End If
        Selecting = True
        Try
            If PropertyGrid1.SelectedObject IsNot Nothing Then
                Me.TextBox1.Text = PropertyGrid1.SelectedObject.Name
                For Each item In ComboBox1.DataSource

                    Dim Item2 As KeyValuePair(Of String, Control)
                    If item Is Nothing Then
                        Item2 = New KeyValuePair(Of String, Control)
                    Else
                        Item2 = item
                    End If
                    If Item2.Value Is PropertyGrid1.SelectedObject Then
                        ComboBox1.SelectedItem = Item2
                        Exit For
                    End If
                Next
            Else
                TextBox1.Text = ""
                ComboBox1.SelectedItem = Nothing

            End If
        Catch ex As Exception
        End Try
        Selecting = False
    End Sub

    ''' <summary>
    ''' Closes both code viewers, disposes the selector, restores the cursors and clears the shared
    ''' instance so Show creates a new window next time.
    ''' </summary>
    Private Sub Form_Edit_Control_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not Form_DesingerCodeEditor Is Nothing Then

            Form_DesingerCodeEditor.Close()
        End If
        If Not Form_UserCodeEditor Is Nothing Then
            Form_UserCodeEditor.Close()
        End If
        If Not Me.ControlSelector Is Nothing Then
            Me.ControlSelector.Dispose()
            ControlSelector = Nothing
        End If
        Me.Cursor = Cursors.Default
        Try
            If Not Me.ParentControl Is Nothing Then
                Me.ParentControl.Cursor = Cursors.Default
            End If

        Catch ex As Exception

        End Try
        Form = Nothing
    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        ' Enter forces validation, which commits the typed name through TextBox1_Validating.
        If e.KeyCode = Keys.Enter Then
            Me.Validate()
        End If
    End Sub

    ''' <summary>
    ''' Renames the selected object to the typed text, rebinds the ComboBox so the entry label shows
    ''' the new name, and then reselects that entry by value.
    ''' </summary>
    Private Sub TextBox1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBox1.Validating
        If Selecting Then
            Exit Sub
        End If
        Selecting = True

        Try
            Me.PropertyGrid1.SelectedObject.Name = TextBox1.Text
            Me.ComboBox1.DataSource = GetControlList(_ParentControl, False, Nothing)
            Me.ComboBox1.SelectedValue = Me.PropertyGrid1.SelectedObject
        Catch ex As Exception

        End Try
        Selecting = False
    End Sub
    ''' <summary>
    ''' Compares case-insensitively against every named descendant of the root; the root's own name
    ''' is not part of that list.
    ''' </summary>
    Function ControlNameIsUnique(ByVal TestName As String) As Boolean
        ControlNameIsUnique = True
        For Each item As KeyValuePair(Of String, Control) In GetControlList(_ParentControl, False, Nothing)
            If item.Value.Name.ToUpper = TestName.ToUpper Then
                ControlNameIsUnique = False
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Removes any namespace prefix, then appends the lowest counter from 1 that gives a unique
    ''' name. Example: "System.Windows.Forms.Button" with Button1 and Button2 present returns
    ''' "Button3". A leading dot at index 0 is kept, because the test is &gt; 0.
    ''' </summary>
    Public Function FindFreeName(ByVal SuggestName As String) As String

        If SuggestName.LastIndexOf(".") > 0 Then
            SuggestName = SuggestName.Substring(SuggestName.LastIndexOf(".") + 1)
        End If

        Dim i As Integer = 1
        Do Until ControlNameIsUnique(SuggestName & i.ToString)
            i += 1
        Loop
        Return SuggestName & i.ToString
    End Function
    ''' <summary>
    ''' Snaps to a 4-pixel grid. The / operator yields a Double, and the Integer assignment rounds
    ''' to nearest with ties to even, so 6 becomes 1.5, then 2, then 8, and 10 becomes 2.5, then 2,
    ''' then 8.
    ''' </summary>
    Function GetRastertLoaction(Location As Point) As Point
        Dim tt_X As Integer = Location.X / 4
        Dim tt_Y As Integer = Location.Y / 4
        Return New Point(tt_X * 4, tt_Y * 4)
    End Function
    ''' <summary>
    ''' Applies the same 4-pixel rounding to each dimension as GetRastertLoaction; for example, 45
    ''' by 21 becomes 44 by 20.
    ''' </summary>
    Function GetRastertSize(Width As Integer, Height As Integer) As Size
        Dim tt_Y As Integer = Height / 4
        Dim tt_X As Integer = Width / 4
        Return New Size(tt_X * 4, tt_Y * 4)
    End Function
    ''' <summary>
    ''' Replaces the ControlSelector with a new one for the current root and rebinds the ComboBox to
    ''' a fresh control list. It then clears the toolbox and data-tree selections; CreatingControl
    ''' is left as it is.
    ''' </summary>
    Sub RefreshControls()
        If ControlSelector IsNot Nothing Then
            ControlSelector.Dispose()
        End If

        ControlSelector = New SyteTra.Desiner.ControlSelector(ParentControl)
        ' Rebinding can raise SelectedIndexChanged; callers that must not push that event into the
        ' PropertyGrid set Selecting first, as the ParentControl setter does.
        ComboBox1.DataSource = GetControlList(_ParentControl, False, Nothing)

        For Each item As ListViewItem In Toolbox_ListView.Items
            item.Selected = False
        Next
        DS_TreeView.SelectedNode = Nothing
    End Sub

    ''' <summary>
    ''' Maps the clicked toolbox entry's text to a new control and stores it as pending, with a
    ''' unique name. Label, GroupBox, GroupPanel, CheckBox and ComboBox also take that name as their
    ''' text, and TabControl starts with one TabPage. FieldControl and any unlisted entry are
    ''' requested from the host through CreateNewControl. A click that leaves nothing selected
    ''' cancels placement.
    ''' </summary>
    Private Sub Toolbox_ListView_MouseClick(sender As Object, e As MouseEventArgs) Handles Toolbox_ListView.MouseClick
        If Toolbox_ListView.SelectedItems.Count > 0 Then
            Dim sel As ListViewItem = Toolbox_ListView.SelectedItems(0)
            Select Case sel.Text
                Case "Browser"
                    Me.CreatingControl = New TS_Browser
                    CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                Case "Button"
                    Me.CreatingControl = New Button
                    CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                Case "Textbox"
                    Me.CreatingControl = New TS_TextBox
                    CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                Case "Label"
                    Dim con As New Label
                    con.Name = FindFreeName(con.GetType.ToString)
                    con.Text = con.Name()
                    con.AutoSize = True
                    Me.CreatingControl = con
                Case "TabControl"
                    Me.CreatingControl = New TabControl
                    CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                    Dim tp As New TabPage
                    tp.Name = FindFreeName(tp.GetType.ToString)
                    tp.Text = "Seite 1"
                    tp.UseVisualStyleBackColor = True
                    CreatingControl.Controls.Add(tp)
                Case "Panel"
                    Dim con As New Panel
                    con.Name = FindFreeName(con.GetType.ToString)
                    con.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                    Me.CreatingControl = con
                Case "Splitter"
                    Me.CreatingControl = New Splitter
                    CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                Case "GroupBox"
                    Me.CreatingControl = New GroupBox
                    CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                    CreatingControl.Text = CreatingControl.Name()
                Case "GroupPanel"
                    Me.CreatingControl = New TS_GroupPanel
                    CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                    CreatingControl.Text = CreatingControl.Name()
                Case "CheckBox"
                    Me.CreatingControl = New TS_CheckBox
                    CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                    CreatingControl.Text = CreatingControl.Name()
                Case "ComboBox"
                    Me.CreatingControl = New TS_ComboBox
                    CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                    CreatingControl.Text = CreatingControl.Name()
                Case "DateTimePicker"
                    Me.CreatingControl = New DateTimePicker
                    CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                Case "FieldControl"
                    Dim NewObject As Object = Nothing
                    ' If the host leaves NewObject as Nothing, CreatingControl becomes Nothing and
                    ' no placement starts.
                    RaiseEvent CreateNewControl(Me, "FIELDCONTROL", NewObject)
                    Me.CreatingControl = NewObject
                    If CreatingControl IsNot Nothing Then
                        CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                    End If
                Case Else
                    Dim NewObject As Object = Nothing
                    RaiseEvent CreateNewControl(Me, sel.Text, NewObject)
                    If Not NewObject Is Nothing Then
                        Me.CreatingControl = NewObject
                        CreatingControl.Name = FindFreeName(Me.CreatingControl.GetType.ToString)
                    Else
                        CreatingControl = Nothing
                        ParentControl.FindForm.Cursor = Cursors.Default
                    End If
            End Select
            If CreatingControl IsNot Nothing Then
                If ParentControl IsNot Nothing Then
                    Try
                        ' The selector is told about the pending control and the root shows a
                        ' cross cursor; an exception here is swallowed and CreatingControl stays
                        ' set.
                        ControlSelector.CreatingControl = CreatingControl
                        ParentControl.Cursor = Cursors.Cross
                    Catch ex As Exception
                    End Try
                End If
            End If
        Else
            ControlSelector.CreatingControl = Nothing
            Me.CreatingControl = Nothing
            ParentControl.FindForm.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Unless the primary selection is the root, this moves focus on with SelectNextControl,
    ''' disposes every selected object, rebuilds the lists and selects the control that now has
    ''' focus on the host form. Exceptions are swallowed.
    ''' </summary>
    Private Sub LöschenToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles LöschenToolStripMenuItem.Click
        Try
            Dim ctr As Control = Me.PropertyGrid1.SelectedObject
            If Not ctr Is Nothing Then
                If ctr Is Me.ParentControl Then
                Else

                    ' Focus moves before disposal so that the host form's ActiveControl, used
                    ' below as the new selection, is a surviving control.
                    ParentControl.SelectNextControl(ctr, True, True, False, True)
                    If ControlSelector IsNot Nothing Then
                        For Each item As Control In Me.PropertyGrid1.SelectedObjects
                            item.Dispose()
                        Next
                    End If

                    ' The primary selection is also in SelectedObjects, so this is a repeat
                    ' Dispose, which has no further effect on a component.
                    ctr.Dispose()
                    RefreshControls()
                    PropertyGrid1.SelectedObject = ParentControl.FindForm.ActiveControl
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sends each selected control to the back of its parent's z-order, then refreshes the
    ''' selector.
    ''' </summary>
    Private Sub NachHintenToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles NachHintenToolStripMenuItem.Click
        Try
            If ControlSelector IsNot Nothing Then
                For Each item As Control In Me.PropertyGrid1.SelectedObjects
                    item.SendToBack()
                Next
                ControlSelector.Refresh()

            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Brings each selected control to the front of its parent's z-order, then refreshes the
    ''' selector.
    ''' </summary>
    Private Sub NachVorneToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles NachVorneToolStripMenuItem.Click
        Try
            If ControlSelector IsNot Nothing Then
                For Each item As Control In Me.PropertyGrid1.SelectedObjects
                    item.BringToFront()
                Next
                ControlSelector.Refresh()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the data tree with one root node for each BindingSource in CollecionOfItems that
    ''' has a DataSource. A DataSet uses the table named by DataMember, or table 0 when DataMember
    ''' is empty; a DataTable is used directly. If DataMember names no table, DT stays Nothing and
    ''' the public properties of the DataSet type are listed instead.
    ''' </summary>
    Private Sub RefreshBindgSourceTree()
        DS_TreeView.Nodes.Clear()
        If _CollecionOfItems Is Nothing Then
            Exit Sub
        End If
        For Each item As Object In _CollecionOfItems
            If TypeOf item Is BindingSource Then
                Dim bs As BindingSource = item
                If bs.DataSource IsNot Nothing Then
                    Dim DT As DataTable = Nothing
                    If TypeOf bs.DataSource Is DataSet Then
                        Dim DS As DataSet = bs.DataSource
                        If bs.DataMember <> "" Then
                            DT = DS.Tables(bs.DataMember)
                        Else
                            DT = DS.Tables(0)
                        End If
                    ElseIf TypeOf bs.DataSource Is DataTable Then
                        DT = bs.DataSource
                    Else

                    End If
                    If DT IsNot Nothing Then
                        ' Image index 1 marks source nodes and index 2 marks field nodes, in both
                        ' normal and selected state.
                        Dim tn As New System.Windows.Forms.TreeNode(DT.TableName, 1, 1)
                        For Each column As DataColumn In DT.Columns
                            ' Column nodes read "Caption    [ColumnName]" and carry the DataColumn
                            ' in Tag, which DS_TreeView_MouseDown uses to bind.
                            Dim tnc As New System.Windows.Forms.TreeNode(column.Caption & "    [" & column.ColumnName & "]", 2, 2)
                            tnc.Tag = column

                            tn.Nodes.Add(tnc)
                        Next
                        ' The root node's Tag holds the BindingSource, which DS_TreeView_MouseDown
                        ' reads back through nd.Parent.
                        tn.Tag = bs
                        DS_TreeView.Nodes.Add(tn)
                    Else
                        Dim tn As New System.Windows.Forms.TreeNode(bs.DataSource.ToString(), 1, 1)
                        ' For a source that is not a table, the public properties of its runtime
                        ' type become field nodes with a PropertyInfo in Tag.
                        Dim infos = bs.DataSource.GetType.GetProperties

                        For Each item2 As System.Reflection.PropertyInfo In infos
                            Dim tnc As New System.Windows.Forms.TreeNode(item2.Name, 2, 2)
                            tnc.Tag = item2
                            tn.Nodes.Add(tnc)
                        Next
                        tn.Tag = bs
                        DS_TreeView.Nodes.Add(tn)
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub DS_TreeView_Click(sender As Object, e As System.EventArgs) Handles DS_TreeView.Click

    End Sub

    Private Sub DS_TreeView_NodeMouseClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles DS_TreeView.NodeMouseClick


    End Sub
    ''' <summary>
    ''' Closes this window when the root is disposed; FormClosing then clears the shared instance.
    ''' </summary>
    Private Sub _ParentControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ParentControl.Disposed
        Me.Close()
    End Sub
    ''' <summary>
    ''' Escape here clears only CreatingControl; the form's KeyUp handler also resets the selector
    ''' and both cursors.
    ''' </summary>
    Private Sub _ParentControl_KeyDown(sender As Object, e As KeyEventArgs) Handles _ParentControl.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.CreatingControl = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' Scrolls the root and every named descendant that has AutoScrollPosition back to the origin
    ''' before serializing, because WinForms offsets child Locations by the current scroll. Late
    ''' binding sets the property on any type that has it. Save is raised only when DesignerCode is
    ''' not empty.
    ''' </summary>
    Private Sub Save_ToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles Save_ToolStripButton.Click
        If Not ParentControl.GetType.GetProperty("AutoScrollPosition") Is Nothing Then
            Dim ScrollTarget As Object = ParentControl
            ScrollTarget.AutoScrollPosition = New Point(0, 0)
        End If



        For Each item As Object In GetControlList(ParentControl, False, Nothing)
            If Not item.Value.GetType().GetProperty("AutoScrollPosition") Is Nothing Then
                item.Value.AutoScrollPosition = New Point(0, 0)
            End If

        Next
        Dim tt As String = DesignerCode
        If tt <> "" Then
            RaiseEvent Save(Me, _ParentControl, tt, Code_User)
        End If
    End Sub

    ''' <summary>
    ''' Builds a throwaway maximized Form from the current designer code, user code, item
    ''' collection, e_Object and reference list. The form is shown when the serializer returns an
    ''' assembly and disposed otherwise; exceptions are logged.
    ''' </summary>
    Private Sub Test_ToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles Test_ToolStripButton.Click
        Dim Serializer As New Control_Serializer
        Try
            Dim Form As New Form
            Form.WindowState = FormWindowState.Maximized
            assy = Serializer.CreateControls(Form, Me.DesignerCode, Code_User, Me.CollecionOfItems, e_Object, Me.ListOfReference, "")
            If Not assy Is Nothing Then
                Form.Show()
            Else
                Form.Dispose()
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Each click serializes the tree again through DesignerCode, so the viewer shows the current
    ''' state; the viewer is made read-only when first created.
    ''' </summary>
    Private Sub ViewCode_Click(sender As System.Object, e As System.EventArgs) Handles ViewCode_ToolStripButton.Click
        If Form_DesingerCodeEditor Is Nothing Then
            Me.Form_DesingerCodeEditor = New Form_RTFEditor

            Form_DesingerCodeEditor.rtf.Text = Me.DesignerCode
            Form_DesingerCodeEditor.rtf.ReadOnly = True
            Form_DesingerCodeEditor.Show()
        Else
            Form_DesingerCodeEditor.rtf.Text = Me.DesignerCode
            Form_DesingerCodeEditor.Show()
            Form_DesingerCodeEditor.Activate()
        End If
    End Sub

    ''' <summary>
    ''' The user-code editor is filled from Code_User only when it is created; reopening keeps its
    ''' edited text, which Code_User reads live while the editor is open.
    ''' </summary>
    Private Sub UserCode_ToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles UserCode_ToolStripButton.Click
        If Form_UserCodeEditor Is Nothing Then
            Dim UserCodeText As Object = Code_User
            Form_UserCodeEditor = New Form_RTFEditor
            Form_UserCodeEditor.rtf.Text = UserCodeText
            Form_UserCodeEditor.Show()
        Else

            Form_UserCodeEditor.Show()
            Form_UserCodeEditor.Activate()
        End If

    End Sub

    ''' <summary>
    ''' Escape cancels placement completely: it clears both the selector's and this form's pending
    ''' control and resets both cursors.
    ''' </summary>
    Private Sub Form_Edit_Control2_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Select Case e.KeyCode
            Case Keys.Escape
                ControlSelector.CreatingControl = Nothing
                CreatingControl = Nothing
                ParentControl.Cursor = Cursors.Default
                Me.Cursor = Cursors.Default

        End Select
    End Sub

    Private Sub Form_Edit_Control_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub Binding_Button_Click(sender As Object, e As EventArgs) Handles Binding_Button.Click
        ' Opens the binding dialog modally for the primary selected object and the current item
        ' collection.
        Form_DataBinding.ShowDialog(Me, Me.PropertyGrid1.SelectedObject, CollecionOfItems)
    End Sub

    Private Sub Form_UserCodeEditor_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Form_UserCodeEditor.FormClosing
        ' Reading Code_User while the editor still exists copies its text into the stored field,
        ' so the edits survive once the editor reference is cleared.
        Code_User = Code_User
        Form_UserCodeEditor = Nothing
    End Sub
    Private Sub Form_DesingerCodeEditor_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Form_DesingerCodeEditor.FormClosing
        Form_DesingerCodeEditor = Nothing
    End Sub

    Private Sub DS_TreeView_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles DS_TreeView.AfterSelect

    End Sub

    ''' <summary>
    ''' Control that was cut and waits to be pasted; it stays alive but detached, and the paste item
    ''' is enabled while it is set.
    ''' </summary>
    Dim CuttedControl As Control

    ''' <summary>
    ''' Detaches the selected control from its parent without disposing it; the root is never cut.
    ''' </summary>
    Private Sub AusschneidenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AusschneidenToolStripMenuItem.Click
        Dim itm = Me.PropertyGrid1.SelectedObject
        If Not itm Is Nothing Then
            If Not itm Is Me.ParentControl Then
                Me.CuttedControl = itm
                Me.CuttedControl.Parent = Nothing
            End If

        End If
    End Sub

    Private Sub Control_ContextMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Control_ContextMenuStrip.Opening


        ' The paste item is enabled only while a cut control is held.
        If Not Me.CuttedControl Is Nothing Then
            Me.EinfügenToolStripMenuItem.Enabled = True
        Else
            Me.EinfügenToolStripMenuItem.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The local ParentControl hides the property: it is the selected object that receives the
    ''' paste, not the root. The control goes to the snapped point of the selector's last press; if
    ''' Add throws, the cut control is kept for another paste.
    ''' </summary>
    Private Sub EinfügenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EinfügenToolStripMenuItem.Click
        Dim ParentControl As Control = Me.PropertyGrid1.SelectedObject
        Me.CuttedControl.Location = GetRastertLoaction(Me.ControlSelector.MouseDownLocation)
        Try
            ParentControl.Controls.Add(Me.CuttedControl)
            Me.CuttedControl = Nothing
        Catch ex As Exception

        End Try

    End Sub

    Private Sub DS_TreeView_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles DS_TreeView.DragDrop

    End Sub

    Private Sub DS_TreeView_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles DS_TreeView.DragEnter

    End Sub

    Private Sub DS_TreeView_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles DS_TreeView.DragOver

    End Sub

    Private Sub DS_TreeView_DrawNode(sender As Object, e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles DS_TreeView.DrawNode

    End Sub
    Private _DragFromDSTree As Boolean
    ''' <summary>
    ''' Used only to measure Tag text in NodeBounds.
    ''' </summary>
    Dim tagFont As New Font("Helvetica", 8, FontStyle.Bold)
    ''' <summary>
    ''' A press inside a node's widened bounds selects that node and prepares a bound control. A
    ''' column node gives the host's FIELDCONTROL bound on Value, with BindFieldName set to the
    ''' upper-case column name, or a TextBox bound on Text when the host returns Nothing. A property
    ''' node gives the host's TEXTBOX bound on Text. Names are the field name plus _Feld, numbered.
    ''' A press on a source node cancels placement.
    ''' </summary>
    Private Sub DS_TreeView_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DS_TreeView.MouseDown
        Dim nd As TreeNode = DS_TreeView.GetNodeAt(e.X, e.Y)
        ' NodeBounds returns an empty rectangle for Nothing, so a press below the last node fails
        ' Contains and is ignored.
        If NodeBounds(nd).Contains(e.X, e.Y) Then
            Me.DS_TreeView.SelectedNode = nd
            ControlSelector._DragFromDSTree = True
            If nd IsNot Nothing Then
                If TypeOf nd.Tag Is DataColumn Then
                    Dim NewObject As Object = Nothing
                    RaiseEvent CreateNewControl(Me, "FIELDCONTROL", NewObject)
                    If Not NewObject Is Nothing Then
                        Dim column As DataColumn = nd.Tag
                        ' Set through late binding, so the host's object must have a BindFieldName
                        ' member.
                        NewObject.BindFieldName = column.ColumnName.ToUpper

                        Dim bs As BindingSource = nd.Parent.Tag
                        Me.CreatingControl = NewObject
                        CreatingControl.DataBindings.Add("Value", bs, column.ColumnName)
                        CreatingControl.Name = FindFreeName(column.ColumnName & "_Feld")
                    Else
                        Dim column As DataColumn = nd.Tag
                        Dim bs As BindingSource = nd.Parent.Tag
                        Me.CreatingControl = New TextBox
                        CreatingControl.DataBindings.Add("Text", bs, column.ColumnName)
                        CreatingControl.Name = FindFreeName(column.ColumnName & "_Feld")
                    End If

                    ControlSelector.CreatingControl = CreatingControl
                    ' The Hand cursor marks a press from the tree; DS_TreeView_MouseUp turns it
                    ' into Cross for placement.
                    Me.ParentControl.Cursor = Cursors.Hand
                    Me.Cursor = Cursors.Hand
                ElseIf TypeOf nd.Tag Is System.Reflection.PropertyInfo Then
                    ' NewObject starts as a TextBox, so a handler that leaves it unchanged still
                    ' yields one; a handler may replace it, or set it to Nothing to cancel.
                    Dim NewObject As Object = New TextBox
                    RaiseEvent CreateNewControl(Me, "TEXTBOX", NewObject)
                    If Not NewObject Is Nothing Then
                        Dim PropertyInfo As System.Reflection.PropertyInfo = nd.Tag
                        Dim bs As BindingSource = nd.Parent.Tag
                        Me.CreatingControl = NewObject
                        CreatingControl.DataBindings.Add("Text", bs, PropertyInfo.Name)
                        CreatingControl.Name = FindFreeName(PropertyInfo.Name & "_Feld")

                        ControlSelector.CreatingControl = CreatingControl
                        Me.ParentControl.Cursor = Cursors.Hand
                        Me.Cursor = Cursors.Hand
                    End If
                Else
                    ControlSelector.CreatingControl = Nothing
                    Me.CreatingControl = Nothing
                    Me.ParentControl.Cursor = Cursors.Default
                    Me.Cursor = Cursors.Default
                End If

            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns the hit box for a node: its Bounds, widened when Tag is set by the measured Tag text
    ''' width plus 6. Example: Bounds X 20, width 80, text width 40 gives 46, offset 23 gives X 43,
    ''' and inflating by 23 gives X 20, width 126. So the left edge stays put and the right edge
    ''' grows by the whole 46. Nothing returns an empty rectangle.
    ''' </summary>
    Private Function NodeBounds( _
    ByVal node As TreeNode) As Rectangle
        If node Is Nothing Then
            Return Nothing
        End If
        ' Get the node's bounds.
        Dim bounds As Rectangle = node.Bounds

        ' Make sure there is a Tag value to display.
        If node.Tag IsNot Nothing Then
            Dim measureGraphics As Graphics

            ' Make a Graphics object to measure the text.
            measureGraphics = DS_TreeView.CreateGraphics()

            ' Get the node's text width.
            Dim text_wid As Integer = measureGraphics.MeasureString(node.Tag.ToString(), tagFont).Width
            text_wid += 6

            ' Only move the bounds over by half the total
            ' text width. This makes the bounds get just a
            ' little wider to the right and left.
            bounds.Offset(text_wid \ 2, 0)

            ' Inflate the rectangle to include the additional
            ' space for the text.
            bounds = Rectangle.Inflate(bounds, text_wid \ 2, 0)

            ' Free resources.
            measureGraphics.Dispose()
        End If

        Return bounds
    End Function

    ''' <summary>
    ''' After a tree press that produced a pending control (Hand cursor), the release switches both
    ''' cursors to Cross; the selector's drag flag is cleared on every release.
    ''' </summary>
    Private Sub DS_TreeView_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DS_TreeView.MouseUp
        If Me.Cursor = Cursors.Hand Then
            Me.Cursor = Cursors.Cross
            Me.ParentControl.Cursor = Cursors.Cross
        End If
        ControlSelector._DragFromDSTree = False
    End Sub

    ''' <summary>
    ''' The selector asks for the menu, which opens at the screen cursor position.
    ''' </summary>
    Private Sub ControlSelector_ContextMenuNeeded(ClickedControl As Object) Handles ControlSelector.ContextMenuNeeded
        Me.Control_ContextMenuStrip.Show(Control.MousePosition)
    End Sub

    ''' <summary>
    ''' When the selector reports a changed tree, the cursors are reset and the lists rebuilt.
    ''' Because RefreshControls replaces the selector, the reselect call goes to the new instance.
    ''' </summary>
    Private Sub ControlSelector_ControlListChanged(SelectedControl As Object) Handles ControlSelector.ControlListChanged
        ParentControl.Cursor = Cursors.Default
        Me.Cursor = Cursors.Default
        RefreshControls()
        If SelectedControl IsNot Nothing Then
            ControlSelector.SelectControl(SelectedControl)
        End If

    End Sub
    ''' <summary>
    ''' Removes the root from the selector's list in place, walking backward so that RemoveAt skips
    ''' no items. It then shows what remains in the PropertyGrid, or clears the grid when nothing is
    ''' left.
    ''' </summary>
    Private Sub ControlSelector_SelectionChanged(SelectedList As System.Collections.Generic.List(Of System.Windows.Forms.Control)) Handles ControlSelector.SelectionChanged
        Try

            Dim i As Integer = SelectedList.Count - 1
            For j As Integer = i To 0 Step -1
                If SelectedList.Item(j) Is Me.ParentControl Then
                    SelectedList.RemoveAt(j)
                End If
            Next
            If Not SelectedList Is Nothing Then
                If SelectedList.Count > 0 Then
                    PropertyGrid1.SelectedObjects = SelectedList.ToArray
                Else
                    PropertyGrid1.SelectedObjects = Nothing

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub


    Private Sub Toolbox_ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Toolbox_ListView.SelectedIndexChanged

    End Sub
End Class
