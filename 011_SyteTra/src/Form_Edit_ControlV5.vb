' Hosts a floating editor window that changes the child controls of a host control at runtime and
' produces serialized designer code plus user VB code for them. Show creates or reuses the single
' shared Form instance. It then assigns ParentControl, which rebuilds the ControlSelector and the
' control combo box, and CollecionOfItems, which rebuilds the data-source tree. A toolbox click or
' a press on a data-source node creates a named control that is not yet placed, keeps it in
' CreatingControl and hands it to the ControlSelector; on mouse release over a container it is
' added at a position snapped to a 4-pixel grid. ComboBox1, PropertyGrid1 and the ControlSelector
' keep the same selection, and the Selecting flag stops their change handlers from triggering each
' other. Save and Test both serialize the host through Control_Serializer: Save raises the Save
' event, and Test rebuilds the result into a new maximized form.
Imports System.Reflection
Imports System.ComponentModel

Public Class Form_Edit_ControlV5
    Inherits System.Windows.Forms.Form

#Region "Closes &  Event"
    ''' <summary>
    ''' Raised only by the Save toolbar button, and only when the serialized designer code is not
    ''' empty. Handlers receive the host control, that code and the current user code.
    ''' </summary>
    Public Event Save(ByVal Sender As Object, ByVal ParentControl As System.Windows.Forms.Control, ByVal DesingerCode As String, ByVal UserCode As String)
    ''' <summary>
    ''' NewObject is passed ByRef, and a handler supplies a control by setting it. Toolbox entries
    ''' that are not built in ask with the entry text, and data-source nodes ask with "FIELDCONTROL"
    ''' or "TEXTBOX". If NewObject stays Nothing, a toolbox pick is cancelled and a column node
    ''' falls back to a plain TextBox.
    ''' </summary>
    Public Event CreateNewControl(ByVal Sender As Object, ByVal ControlTypName As String, ByRef NewObject As Object)
#End Region

#Region "Properties & Controls"

    ''' <summary>
    ''' Declared WithEvents so that the host's Disposed and KeyDown events are handled here;
    ''' disposing the host closes this editor.
    ''' </summary>
    Private WithEvents _ParentControl As Control

    ''' <summary>
    ''' Re-entrancy guard shared by the ComboBox1, PropertyGrid1 and TextBox1 handlers. While it is
    ''' True each of them returns at once, so setting one selection from another cannot loop back.
    ''' </summary>
    Dim Selecting As Boolean = False

    ''' <summary>
    ''' The shared editor instance. Show reuses it while it is not Nothing, and FormClosing resets
    ''' it so that the next Show builds a fresh window.
    ''' </summary>
    Public Shared Form As Form_Edit_ControlV5

#Region "CodeEditor FormLoad"
    ''' <summary>
    ''' Both code windows are created on demand by the toolbar buttons and set back to Nothing in
    ''' their FormClosing handlers, so Nothing means the window is not open.
    ''' </summary>
    Private WithEvents Form_UserCodeEditor As Form_RTFEditor
    Private WithEvents Form_DesingerCodeEditor As Form_RTFEditor
#End Region

    ''' <summary>
    ''' Rebuilt by RefreshControls whenever the control tree may have changed. Its events bring
    ''' selection changes, context-menu requests and control-list changes back to this form.
    ''' </summary>
    Private WithEvents ControlSelector As SyteTra.Desiner.ControlSelector


#End Region

#Region "Properties ListOfReference"
    Dim _ListOfReference As List(Of String)
    ''' <summary>
    ''' On first read the list is seeded with SyteTra.dll and this application's .exe name. Show
    ''' appends the caller's entries, and Test passes the whole list to
    ''' Control_Serializer.CreateControls. Assigning a new list replaces these defaults as well.
    ''' </summary>
    Public Property ListOfReference() As List(Of String)
        Get
            If _ListOfReference Is Nothing Then
                _ListOfReference = New List(Of String)  ' Für die Übersetzung des Codes notwendich referenzen
                _ListOfReference.Add("SyteTra.dll")
                _ListOfReference.Add(My.Application.Info.AssemblyName + ".exe")
            End If
            Return _ListOfReference
        End Get
        Set(value As List(Of String))
            _ListOfReference = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Stored by Show and passed unchanged to CreateControls when testing.
    ''' </summary>
    Dim e_Object As Object
    Dim _Code_User As String
    Public Property Code_User() As String
        Get
            ' While the user code window is open, its text takes priority and overwrites the
            ' cached value on every read.
            If Form_UserCodeEditor IsNot Nothing Then
                _Code_User = Form_UserCodeEditor.rtf.Text
            End If
            ' An empty value, either from the window or because nothing was stored, is replaced by
            ' the serializer's default user code template.
            If _Code_User = "" Then
                _Code_User = Control_Serializer.Default_VBCode_User
            End If
            Return _Code_User
        End Get
        Set(value As String)
            _Code_User = value
        End Set
    End Property
    Public ReadOnly Property DesignerCode() As String
        Get
            ' Serialized on every read rather than cached, so the result matches the current
            ' layout. As a side effect, the read-only designer code window is refreshed if it is
            ' open.
            Dim Serializer As New Control_Serializer
            Dim _DesignerCode As String = Serializer.Serialize(ParentControl, CollecionOfItems)
            If Form_DesingerCodeEditor IsNot Nothing Then
                Form_DesingerCodeEditor.rtf.Text = _DesignerCode
            End If
            Return _DesignerCode
        End Get
    End Property

    Dim _DataSet As DataSet
    Public Property DataSet() As DataSet
        Get
            Return _DataSet
        End Get
        Set(value As DataSet)
            _DataSet = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the items passed to Show, such as BindingSources. Setting it rebuilds DS_TreeView, and
    ''' Test and the data binding dialog also receive it.
    ''' </summary>
    Dim _CollecionOfItems As Collection
    Public Property CollecionOfItems() As Collection
        Get
            Return _CollecionOfItems
        End Get
        Set(value As Collection)
            _CollecionOfItems = value
            RefreshBindgSourceTree()
        End Set
    End Property

    Public Property ParentControl() As Control
        Get
            Return _ParentControl
        End Get
        Set(value As Control)

            ' The setter expects a control that is not Nothing and already sits on a form, because
            ' FindForm is dereferenced immediately.
            _ParentControl = value
            ' KeyPreview lets the host's form see key presses before its child controls do.
            _ParentControl.FindForm.KeyPreview = True
            Dim _ListOfControls As New List(Of KeyValuePair(Of String, Control))

            ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
            ' Selecting is raised around RefreshControls so that selection events fired by
            ' rebinding ComboBox1 are ignored by ComboBox1_SelectedIndexChanged.
            Selecting = True
            RefreshControls()

            ' The list items are the KeyValuePairs built by GetControlList: the "Name  (Type)"
            ' text is displayed and the control itself is the value.
            ComboBox1.DisplayMember = "Key"
            ComboBox1.ValueMember = "Value"
            Selecting = False

        End Set
    End Property

#Region "Designer Mouse Events"
    Private Sub Form_Edit_Control_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Escape cancels a pending creation in both this form and the ControlSelector and restores
        ' the default cursors.
        If e.KeyCode = Keys.Escape Then
            Me.ControlSelector.CreatingControl = Nothing

            Me.CreatingControl = Nothing

            Me.ParentControl.Cursor = Cursors.Default
            Cursor = Cursors.Default

        End If
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first and returns pairs of "Name  (full type name)" and the control. A
    ''' control with an empty or missing Name is skipped together with all its children. With
    ''' IncludeUserControl False, a control whose direct base type is UserControl is listed, but its
    ''' children are not. Pass Nothing as List to start a new list; the recursive calls append to
    ''' that same ByRef list. Example: a Panel p1 holding a Button b1 gives "p1
    ''' (System.Windows.Forms.Panel)" followed by "b1  (System.Windows.Forms.Button)".
    ''' </summary>
    Function GetControlList(ByVal ParentControl As Control, ByVal IncludeUserControl As Boolean, ByRef List As List(Of KeyValuePair(Of String, Control))) As List(Of KeyValuePair(Of String, Control))
        If List Is Nothing Then List = New List(Of KeyValuePair(Of String, Control))
        For Each ctrl As Control In ParentControl.Controls
            If ctrl.Name IsNot Nothing Then
                If ctrl.Name <> "" Then
                    List.Add(New KeyValuePair(Of String, Control)(ctrl.Name + "  (" + ctrl.GetType.ToString + ")", ctrl))
                    If IncludeUserControl Or Not ctrl.GetType.BaseType.Equals(GetType(UserControl)) Then
                        If ctrl.HasChildren Then
                            If ctrl.Name <> "" Then GetControlList(ctrl, IncludeUserControl, List)
                        End If
                    End If
                End If
            End If
        Next
        Return List
    End Function

    ''' <summary>
    ''' Declared as Object so that Name, Text, Location and DataBindings can be set late-bound on
    ''' any supplied control. While it is not Nothing, the next mouse release on a container places
    ''' it.
    ''' </summary>
    Private CreatingControl
    ''' <summary>
    ''' Bordered panel shown during a creation drag to display the rectangle being pulled out.
    ''' </summary>
    Private SizeLabel As Panel
    ''' <summary>
    ''' Client coordinates of the last press on the design surface; move and size calculations are
    ''' measured from this point.
    ''' </summary>
    Private MouseDownLocation As Point

    ''' <summary>
    ''' With nothing pending, a left drag moves the selected control by the offset from the press
    ''' point, snapped to the grid; the host itself never moves. With no button pressed, only the
    ''' cursor changes: within 5 pixels of the right edge it shows horizontal sizing, and containers
    ''' keep the default cursor. With a control pending, the rubber-band panel follows the drag.
    ''' </summary>
    Private Sub _MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

        If CreatingControl Is Nothing Then
            If e.Button = Windows.Forms.MouseButtons.Left Then  ' Moving a Control
                'Control verschieben
                Dim ctl As Control = PropertyGrid1.SelectedObject
                If ctl Is Nothing OrElse ctl Is ParentControl Then Exit Sub
                ParentControl.FindForm.Cursor = Cursors.SizeAll
                ' The drag offset is added to the control's position and the result snapped to the
                ' grid. Example: Left 40, pressed at X 10, pointer now at X 17 gives 47, and
                ' CInt(47/4)*4 = 48.
                ctl.Location = GetRastertLoaction(New Point((ctl.Left + e.X - MouseDownLocation.X), (ctl.Top + e.Y - MouseDownLocation.Y)))
            Else
                If e.Button = Windows.Forms.MouseButtons.None Then
                    'get moving cursor
                    Dim ctrl As Control = CType(sender, Control)
                    If e.X > (ctrl.Width - 5) Then
                        ' Größe anpassung
                        If TypeOf ctrl Is TabPage Or TypeOf ctrl Is Panel Or TypeOf ctrl Is Form Or TypeOf ctrl Is GroupBox Then
                            ParentControl.FindForm.Cursor = Cursors.Default
                        Else
                            ParentControl.FindForm.Cursor = Cursors.SizeWE
                        End If
                        ' With no button held there is no creation drag in progress, so any
                        ' leftover rubber-band panel is removed.
                        If SizeLabel IsNot Nothing Then
                            SizeLabel.Dispose()
                            SizeLabel = Nothing
                        End If
                    Else
                        If TypeOf ctrl Is TabPage Or TypeOf ctrl Is Panel Or TypeOf ctrl Is Form Or TypeOf ctrl Is GroupBox Then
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
            End If
        Else
            If e.Button = Windows.Forms.MouseButtons.Left And Not _DragFromDSTree Then
                ' The panel's size is the distance from the press point, snapped to the grid; the
                ' Point result is converted to a Size.
                If SizeLabel IsNot Nothing Then SizeLabel.Size = GetRastertLoaction(New Point((e.X - MouseDownLocation.X), (e.Y - MouseDownLocation.Y)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' If the sender is one of the controls GetControlList reaches, it becomes the grid selection
    ''' and Nothing is returned. Otherwise the sender is the host itself or sits inside a listed
    ''' UserControl; with SetAsSelectetItem the selection then moves up to its parent, and that
    ''' parent is returned. An exception is logged and the function returns Nothing.
    ''' </summary>
    Private Function GetClickedControl(ByVal Sender As Object, ByVal SetAsSelectetItem As Boolean) As Control
        Try
            Dim ctrl As Control = CType(Sender, Control)
            ' Klickte auf das Fenster raus? es kann nur eins über der Landzone sein.
            For Each i As KeyValuePair(Of String, Control) In GetControlList(ParentControl, False, Nothing)
                If i.Value Is ctrl Then
                    ' Control War in der LandZone. (1. Ebene) = das gehclickte
                    PropertyGrid1.SelectedObject = ctrl
                    SetSimplePropertyControl(ctrl)
                    Return Nothing
                End If
            Next
            If SetAsSelectetItem Then
                '# Control war nicht in der Landzone (Ebene 1) - Muss sich also
                'in einem Fenster befunden haben. Nimmt also von der akutell gehigten Etbene alles
                'einen punkt hoch :)
                PropertyGrid1.SelectedObject = ctrl.Parent
            End If
            ' The simple-properties tab is rebuilt for the control that was actually clicked, even
            ' when the selection moved up to its parent.
            SetSimplePropertyControl(ctrl)
            Return ctrl.Parent
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Function

    Private Sub _MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

        ' Stored before branching so that both the move offset in _MouseMove and the creation
        ' rectangle in _MouseUp use this press.
        MouseDownLocation = e.Location
        If CreatingControl IsNot Nothing Then
            ' Only one rubber-band panel exists at a time. It is added to the control that was
            ' pressed, so its coordinates match e.Location, and it starts at 10 by 10.
            If SizeLabel Is Nothing Then
                SizeLabel = New System.Windows.Forms.Panel
                SizeLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                SizeLabel.BackColor = Color.Transparent
                SizeLabel.Location = e.Location
                SizeLabel.Name = "Sizer"
                SizeLabel.Size = New Point(10, 10)
                sender.Controls.Add(SizeLabel)
                SizeLabel.BringToFront()
            End If
        Else    ' Beim Erstellen eines neuem Controls keine Selektion des clickedcontrols!!
            If CreatingControl Is Nothing Then
                ' Neues Kontrol aus toolbox darf not selektiert werden
                GetClickedControl(sender, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Control detached by cut and kept until paste gives it a new parent. While it is Nothing, the
    ''' paste menu item is disabled.
    ''' </summary>
    Dim CuttedControl As Control

    ''' <summary>
    ''' Result of the last test run. When CreateControls returns Nothing, the test form is disposed
    ''' instead of shown.
    ''' </summary>
    Private assy As Assembly

    Private Sub _MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If CreatingControl IsNot Nothing Then
            Dim ctrl As Control = CType(sender, Control)

            ' Only a TabPage, Panel, Form or GroupBox accepts the drop. Releasing over any other
            ' control leaves CreatingControl pending.
            If TypeOf ctrl Is TabPage Or TypeOf ctrl Is Panel Or TypeOf ctrl Is Form Or TypeOf ctrl Is GroupBox Then

                Dim LabelSize As Size
                ' A drop from the data-source tree is placed at the release point with no size. A
                ' toolbox drag is placed at the press point and takes the dragged rectangle as its
                ' size.
                If _DragFromDSTree Then
                    CreatingControl.Location = GetRastertLoaction(e.Location)
                Else
                    ' Größe abnehmn
                    CreatingControl.Location = GetRastertLoaction(MouseDownLocation)
                    LabelSize = GetRastertSize(e.Location.X - MouseDownLocation.X, e.Location.Y - MouseDownLocation.Y)
                End If
                ' Falls er ne Größe bestimmt hat. übernehmn :)
                If LabelSize.Width > 10 And LabelSize.Height > 10 Then CreatingControl.Size = LabelSize
                ctrl.Controls.Add(CreatingControl)
                CreatingControl.BringToFront()
                ' Rebuilding the selector and combo list makes the new control selectable.
                ' Clearing CreatingControl afterwards ends creation mode.
                RefreshControls()
                PropertyGrid1.SelectedObject = CreatingControl
                ParentControl.FindForm.Cursor = Cursors.Default
                Cursor = Cursors.Default
                CreatingControl = Nothing

            End If
        Else
            ' Outside creation mode, a right-click selects the control under the pointer and then
            ' opens the context menu at the screen cursor.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                GetClickedControl(sender, True)
                Control_ContextMenuStrip.Show(MousePosition)
            End If
        End If

    End Sub
    Private Sub _ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs)
        ' A control added without a name gets a unique one based on its type, so GetControlList,
        ' which skips unnamed controls, includes it in the refresh.
        If e.Control.Name = "" Then e.Control.Name = FindFreeName(e.Control.GetType.ToString)
        RefreshControls()
    End Sub
#End Region

#Region "Form Events"

#Region "selected objects"
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If Selecting = True Then Exit Sub
        Selecting = True
        Try
            ' SelectedItem is a KeyValuePair read late-bound. Any failure, such as an empty
            ' selection, is swallowed, and Selecting is still reset.
            PropertyGrid1.SelectedObject = ComboBox1.SelectedItem.value
            TextBox1.Text = PropertyGrid1.SelectedObject.Name
            ' The ControlSelector also marks the control, so the design surface matches the grid.
            ControlSelector.SelectControl(ComboBox1.SelectedItem.value)
        Catch ex As Exception
        End Try
        Selecting = False
    End Sub
    Private Sub PropertyGrid1_SelectedObjectsChanged(sender As Object, e As System.EventArgs) Handles PropertyGrid1.SelectedObjectsChanged
        If Selecting = True Then Exit Sub
        Selecting = True
        Try
            If PropertyGrid1.SelectedObject IsNot Nothing Then
                TextBox1.Text = PropertyGrid1.SelectedObject.Name
                If ComboBox1 IsNot Nothing Then
                    If ComboBox1.DataSource IsNot Nothing Then
                        ' Finds the entry holding the same control instance, compared by
                        ' reference. A control that is not in the list, such as the host, leaves
                        ' the combo box unchanged.
                        For Each i As KeyValuePair(Of String, Control) In ComboBox1.DataSource
                            If i.Value Is PropertyGrid1.SelectedObject Then
                                ComboBox1.SelectedItem = i
                                Exit For
                            End If
                        Next
                    End If
                End If
            Else
                TextBox1.Text = ""
                ComboBox1.SelectedItem = Nothing
            End If
        Catch ex As Exception
        End Try
        Selecting = False
    End Sub
#End Region

#Region "closing"
    Private Sub Form_Edit_Control_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closes both code windows and disposes the selector. Resetting the shared Form at the end
        ' lets the next Show create a new window.
        If Me.Form_DesingerCodeEditor IsNot Nothing Then Me.Form_DesingerCodeEditor.Close()
        If Me.Form_UserCodeEditor IsNot Nothing Then Form_UserCodeEditor.Close()
        If ControlSelector IsNot Nothing Then
            ControlSelector.Dispose()
            ControlSelector = Nothing
        End If
        Me.Cursor = Cursors.Default
        ' Wrapped so that a failure while resetting the host cursor does not stop Form from being
        ' reset.
        Try
            If ParentControl IsNot Nothing Then ParentControl.Cursor = Cursors.Default
        Catch ex As Exception
        End Try

        Form = Nothing
    End Sub
#End Region

#Region "NameChanged"
    Private Sub TextBox1_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter forces validation, so the typed name is applied without leaving the box.
            Me.Validate()
        End If
    End Sub
    Private Sub TextBox1_Validating(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles TextBox1.Validating
        If Selecting = True Then Exit Sub
        Selecting = True
        Try
            ' Renames the selected object late-bound. The combo list is rebuilt because each
            ' entry's text contains the name, and the same control is then reselected by value.
            PropertyGrid1.SelectedObject.Name = TextBox1.Text
            ComboBox1.DataSource = GetControlList(Me._ParentControl, False, Nothing)
            ComboBox1.SelectedValue = PropertyGrid1.SelectedObject
        Catch ex As Exception
        End Try
        Selecting = False
    End Sub

#End Region

#End Region

#Region "MouseEvents"

    ''' <summary>
    ''' The comparison ignores case and covers only the controls GetControlList reaches, so the host
    ''' and controls inside UserControls are not checked. The function result starts as True and
    ''' stays True when no name matches.
    ''' </summary>
    Public Function ControlNameIsUnique(ByVal TestName As String) As Boolean
        ControlNameIsUnique = True
        For Each i As KeyValuePair(Of String, Control) In GetControlList(_ParentControl, False, Nothing)
            If i.Value.Name.ToUpper = TestName.ToUpper Then
                Return False
            End If
        Next
    End Function

    Public Function FindFreeName(ByVal SuggestName As String) As String
        ' A type name is cut to the part after its last dot, so "System.Windows.Forms.Button"
        ' suggests "Button". Numbering starts at 1 and the first unused suffix wins: with Button1
        ' and Button2 present, the result is Button3. A suggestion always gets a number, even if
        ' the bare name is free.
        If SuggestName.LastIndexOf(".") > 0 Then SuggestName = SuggestName.Substring(SuggestName.LastIndexOf(".") + 1)
        Dim i As Integer = 1
        Do While ControlNameIsUnique(SuggestName & i.ToString) = False
            i += 1
        Loop
        Return SuggestName & i.ToString
    End Function

    Public Function GetRastertLoaction(ByVal Location As Point) As Point
        ' Rounds each coordinate to the nearest multiple of 4. CInt rounds halves to even, so 6
        ' gives 1.5, then 2, then 8, and 10 gives 2.5, then 2, then 8 as well.
        Dim newX As Integer = CInt(Location.X / 4) * 4
        Dim newY As Integer = CInt(Location.Y / 4) * 4
        Return New Point(newX, newY)
    End Function

    Public Function GetRastertSize(ByVal Width As Integer, ByVal Height As Integer) As Size
        ' Uses the same half-to-even grid rounding as GetRastertLoaction, applied to width and
        ' height.
        Height = CInt(Height / 4) * 4
        Width = CInt(Width / 4) * 4
        Return New Size(Width, Height)
    End Function

#End Region

#Region "Public Controls"

    ''' <summary>
    ''' Called after any change to the control tree. The old selector is disposed before a new one
    ''' is built for the current host, the combo list is rebound, and any toolbox or data-source
    ''' pick is no longer shown as selected.
    ''' </summary>
    Public Sub RefreshControls()
        ' refreshes the Controls list
        If ControlSelector IsNot Nothing Then ControlSelector.Dispose()
        ControlSelector = New SyteTra.Desiner.ControlSelector(Me.ParentControl)
        ComboBox1.DataSource = GetControlList(Me._ParentControl, False, Nothing)
        For Each i As ListViewItem In Toolbox_ListView.Items
            i.Selected = False
        Next
        DS_TreeView.SelectedNode = Nothing
    End Sub

    ''' <summary>
    ''' Handles three cases. With no instance, it builds the window, saves its layout under
    ''' "Toolbox", shows it, and assigns the host, items, user code, e_Object and extra references;
    ''' when there are items, it opens TabPage2 and expands the first data-source node. For the same
    ''' host, it only brings the window to the front and keeps its state. For a different host, it
    ''' disposes the old selector and reassigns the host, items, user code and e_Object, while
    ''' ListOfReference keeps its entries. Errors are logged and Nothing is returned.
    ''' </summary>
    Public Shared Overloads Function Show(ParentControl As Control, CollecionOfItems As Collection, VBCode_User As String, e_Object As Object, AddTOListOfReference As List(Of String)) As Form_Edit_ControlV5
        Try
            If Form Is Nothing Then
                ' Wenn noch keine Form besteht, dann neu erstellen!
                Form = New Form_Edit_ControlV5
                Dim FormSaver As New FormSettingSaver(Form, "Toolbox")

                ParentControl.FindForm.KeyPreview = True
                Form.Show()
                Form.ParentControl = ParentControl
                Form.CollecionOfItems = CollecionOfItems
                If CollecionOfItems IsNot Nothing Then
                    If CollecionOfItems.Count > 0 Then
                        Form.TabControl1.SelectedTab = Form.TabPage2
                        If Form.DS_TreeView.Nodes.Count > 0 Then Form.DS_TreeView.Nodes(0).Expand()
                    End If
                End If

                Form.Code_User = VBCode_User
                Form.e_Object = e_Object 'e_Object speichern ...
                Form.TopMost = True
                ' Extra references are appended only when the window is first created.
                If AddTOListOfReference IsNot Nothing Then Form.ListOfReference.AddRange(AddTOListOfReference)
                Return Form
            ElseIf ParentControl Is Form.ParentControl Then
                ' Selbes Fenster - > Control nicht ändern
                Form.Show()
                Form.Activate()
                Form.TopMost = True
                Return Form
            Else
                Form.Show()
                Form.TopMost = True
                Form.ControlSelector.Dispose()
                Form.ParentControl = ParentControl
                Form.CollecionOfItems = CollecionOfItems
                Form.Code_User = VBCode_User
                Form.e_Object = e_Object 'e_Object speichern ...
                Return Form
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds the simple-properties tab for c. Old GroupBox_PropertyControl and
    ''' Button_PropertyControl instances are disposed; any other removed control is only detached.
    ''' </summary>
    Private Sub SetSimplePropertyControl(ByVal c As Control)
        Dim OldControls(tp_Simple.Controls.Count - 1) As Control
        tp_Simple.Controls.CopyTo(OldControls, 0)
        tp_Simple.Controls.Clear()
        For Each OldControl As Control In OldControls
            If TypeOf OldControl Is GroupBox_PropertyControl OrElse TypeOf OldControl Is Button_PropertyControl Then OldControl.Dispose()
        Next

        Dim PropertyControl As Control
        ' Select Case True takes the first type test that matches, so ICtrl_PropertyControl wins
        ' over GroupBox and Button. Nothing and every other type remove tp_Simple, which leaves
        ' only tp_Expert.
        Select Case True
            Case TypeOf c Is ICtrl_PropertyControl
                PropertyControl = CType(c, ICtrl_PropertyControl).GetPropertyControl
            Case TypeOf c Is GroupBox
                PropertyControl = New GroupBox_PropertyControl(CType(c, GroupBox))
            Case TypeOf c Is Button
                PropertyControl = New Button_PropertyControl(CType(c, Button))

            Case Else
                TabControl2.TabPages.Remove(tp_Simple)
                Exit Sub
        End Select


        ' All pages are cleared and added again in a fixed order, so tp_Simple comes first and is
        ' selected.
        TabControl2.TabPages.Clear()
        PropertyControl.Dock = DockStyle.Fill
        tp_Simple.Controls.Add(PropertyControl)

        TabControl2.TabPages.Add(tp_Simple)
        TabControl2.TabPages.Add(tp_Expert)
        TabControl2.SelectTab(tp_Simple)
    End Sub

    ' Statuc mit Item
    Public Shared ActionItemList As New TS_IconComboBox.IconComboItemCollection

    ''' <summary>
    ''' Bestimmt den Fond und style der bei den Controls auf der eingenen Form angezeigt w Wert
    ''' </summary>
    ''' <remarks></remarks>
    Dim tagFont As System.Drawing.Font = New System.Drawing.Font("Helvetica", 8, System.Drawing.FontStyle.Bold)


    ''' <summary>
    ''' Each built-in entry creates a new control named through FindFreeName. A Label and
    ''' GroupBox-like controls also show their name as text, and a TabControl starts with one page.
    ''' Any other entry text goes to CreateNewControl handlers. A pending control is then handed to
    ''' the ControlSelector, and the host shows a cross cursor.
    ''' </summary>
    Private Sub Toolbox_ListView_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Toolbox_ListView.MouseClick
        If Toolbox_ListView.SelectedItems.Count > 0 Then
            With Toolbox_ListView.SelectedItems(0)

                Select Case .Text
                    Case "Browser"
                        CreatingControl = New SyteTra.TS_Browser
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)

                    Case "Button"
                        CreatingControl = New Button
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)

                    Case "TS_Button"
                        CreatingControl = New SyteTra.TS_Button
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)

                    Case "Textbox"
                        CreatingControl = New SyteTra.TS_TextBox
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)

                    Case "Label"
                        Dim c As New Label
                        c.Name = FindFreeName(c.GetType.ToString)
                        c.Text = c.Name
                        c.AutoSize = True
                        CreatingControl = c

                    Case "TabControl"
                        CreatingControl = New TabControl
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                        Dim Tabp As New TabPage
                        ' The page is named separately from its TabControl; FindFreeName checks
                        ' only controls already on the host, and neither of the two is there yet.
                        Tabp.Name = FindFreeName(Tabp.GetType.ToString)
                        Tabp.Text = "Seite 1"
                        Tabp.UseVisualStyleBackColor = True
                        CreatingControl.Controls.Add(Tabp)

                    Case "Panel"
                        Dim c As New Panel
                        c.Name = FindFreeName(c.GetType.ToString)
                        c.BorderStyle = BorderStyle.FixedSingle
                        CreatingControl = c

                    Case "Splitter"
                        CreatingControl = New Splitter
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)

                    Case "GroupBox"
                        CreatingControl = New GroupBox
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                        CreatingControl.Text = CreatingControl.Name

                    Case "GroupPanel"
                        CreatingControl = New SyteTra.TS_GroupPanel
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                        CreatingControl.Text = CreatingControl.Name

                    Case "CheckBox"
                        CreatingControl = New SyteTra.TS_CheckBox
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                        CreatingControl.Text = CreatingControl.Name

                    Case "ComboBox"
                        CreatingControl = New SyteTra.TS_ComboBox
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                        CreatingControl.Text = CreatingControl.Name

                    Case "DateTimePicker"
                        CreatingControl = New System.Windows.Forms.DateTimePicker
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)

                    Case "FieldControl"
                        CreatingControl = New System.Windows.Forms.Splitter
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)

                    Case "TS_ValueSplitPanel"
                        CreatingControl = New SyteTra.TS_ValueSplitPanel
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                    Case Else

                        'Wurde aus der Toolbox ein eigenes Control ausgewählt?
                        Dim ControlOfUser As Object = Nothing
                        ' Handlers supply the control through the ByRef argument. If none does,
                        ' the pick is cancelled and the cursor reset.
                        RaiseEvent CreateNewControl(Me, .Text, ControlOfUser)
                        If ControlOfUser IsNot Nothing Then
                            CreatingControl = ControlOfUser
                            CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                        Else
                            CreatingControl = Nothing
                            ParentControl.FindForm.Cursor = Cursors.Default
                        End If
                End Select
                If CreatingControl IsNot Nothing AndAlso ParentControl IsNot Nothing Then
                    Try
                        ' Failures here are ignored, so the pending control still stays in
                        ' CreatingControl.
                        ControlSelector.CreatingControl = CreatingControl
                        ParentControl.Cursor = Cursors.Cross

                    Catch ex As Exception
                    End Try
                End If
            End With
        Else
            ' A click on an empty area of the list cancels any pending creation.
            ControlSelector.CreatingControl = Nothing
            CreatingControl = Nothing
            ParentControl.FindForm.Cursor = Cursors.Default
        End If
    End Sub
#End Region

#Region "ContextMenue Loeschen nach hinten nach vorne"

#Region "Löschen"
    Private Sub LöschenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LöschenToolStripMenuItem.Click
        Try
            Dim sender2 As Control = CType(PropertyGrid1.SelectedObject, Control)

            If sender2 Is Nothing Then Exit Sub
            If sender2 Is ParentControl Then Exit Sub

            ParentControl.SelectNextControl(sender2, True, True, False, True) ' Control mit dem foccus ggf Löschen vorher!!
            If ControlSelector IsNot Nothing Then
                ' Every selected control is disposed, then the primary selection. After the
                ' refresh, the host form's active control becomes the new grid selection.
                For Each ctrl As Control In PropertyGrid1.SelectedObjects
                    ctrl.Dispose()
                Next
            End If
            sender2.Dispose()

            '' Control Entfernen
            RefreshControls()
            PropertyGrid1.SelectedObject = ParentControl.FindForm.ActiveControl
        Catch ex As Exception
        End Try

    End Sub
#End Region

    Private Sub NachHintenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NachHintenToolStripMenuItem.Click
        Try
            If ControlSelector IsNot Nothing Then
                For Each ctrl As Control In PropertyGrid1.SelectedObjects
                    ' Z-order changes within each control's own parent; the selector is refreshed
                    ' afterwards so its display matches.
                    ctrl.SendToBack()
                Next
                ControlSelector.Refresh()

            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub NachVorneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NachVorneToolStripMenuItem.Click
        Try

            If ControlSelector IsNot Nothing Then
                For Each ctrl As Control In PropertyGrid1.SelectedObjects
                    ctrl.BringToFront()
                Next
                ControlSelector.Refresh()
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub Control_ContextMenuStrip_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Control_ContextMenuStrip.Opening
        ' The copy item is always hidden, and paste is enabled only while a cut control is held.
        KopierenToolStripMenuItem.Visible = False
        If CuttedControl IsNot Nothing Then
            EinfügenToolStripMenuItem.Enabled = True
        Else
            EinfügenToolStripMenuItem.Enabled = False
        End If
    End Sub

    Private Sub AusschneidenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AusschneidenToolStripMenuItem.Click
        Dim CuttedCtrl As Object = PropertyGrid1.SelectedObject
        If CuttedCtrl IsNot Nothing AndAlso CuttedCtrl IsNot ParentControl Then
            CuttedControl = CType(CuttedCtrl, Control)
            ' Clearing Parent removes the control from the tree without disposing it, so it can be
            ' pasted later.
            CuttedControl.Parent = Nothing
        End If
    End Sub

    Private Sub EinfügenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EinfügenToolStripMenuItem.Click
        Dim SelectetCtrl As Control = PropertyGrid1.SelectedObject

        If SelectetCtrl Is Nothing Then Exit Sub

        If CuttedControl IsNot Nothing Then
            ' The paste target is the currently selected control, and the position comes from the
            ' selector's last press point snapped to the grid. If Controls.Add throws,
            ' CuttedControl stays set.
            CuttedControl.Location = GetRastertLoaction(ControlSelector.MouseDownLocation)
            Try
                SelectetCtrl.Controls.Add(CuttedControl)
                CuttedControl = Nothing
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

#Region "Tst & Save Button"

    Private Sub Save_ToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles Save_ToolStripButton.Click
        ' Scroll positions of the host and every listed child are reset to 0,0 before serializing,
        ' so stored locations do not include a scroll offset. The assignment is late-bound because
        ' Control itself has no AutoScrollPosition.
        If ParentControl.GetType.GetProperty("AutoScrollPosition") IsNot Nothing Then
            Dim ParentObject As Object = ParentControl
            ParentObject.AutoScrollPosition = New Point(0, 0)
        End If

        For Each i As KeyValuePair(Of String, Control) In GetControlList(Me.ParentControl, False, Nothing)
            Dim ChildObject As Object = i.Value
            If ChildObject.GetType.GetProperty("AutoScrollPosition") IsNot Nothing Then
                ChildObject.AutoScrollPosition = New Point(0, 0)
            End If
        Next

        ' An empty serialization raises no event.
        Dim d As String = DesignerCode
        If d <> "" Then
            RaiseEvent Save(Me, _ParentControl, d, Code_User)
        End If
    End Sub

    Private Sub Test_ToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles Test_ToolStripButton.Click

        Dim Serializer As New Control_Serializer
        Try
            Dim NewForm As New Form
            NewForm.WindowState = FormWindowState.Maximized
            ' Rebuilds the serialized layout and user code into a throwaway maximized form, using
            ' the same items, e_Object and references as the editor.
            assy = Serializer.CreateControls(NewForm, Me.DesignerCode, Me.Code_User, Me.CollecionOfItems, Me.e_Object, Me.ListOfReference, "")
            If assy IsNot Nothing Then
                NewForm.Show()
            Else
                NewForm.Dispose()
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
#End Region

#Region "ToolStrip"
#Region "Codefensterchen oeffnen"

    ''' <summary>
    ''' The designer code window is read-only, and reopening it refills its text from a fresh
    ''' serialization.
    ''' </summary>
    Private Sub ViewCode_Click(sender As System.Object, e As System.EventArgs) Handles ViewCode_ToolStripButton.Click
        If Me.Form_DesingerCodeEditor Is Nothing Then
            Form_DesingerCodeEditor = New Form_RTFEditor
            Form_DesingerCodeEditor.rtf.Text = DesignerCode
            Form_DesingerCodeEditor.rtf.ReadOnly = True

            Form_DesingerCodeEditor.Show()
        Else
            Form_DesingerCodeEditor.rtf.Text = DesignerCode
            Form_DesingerCodeEditor.Show()
            Form_DesingerCodeEditor.Activate()
        End If
    End Sub

    Private Sub UserCode_ToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles UserCode_ToolStripButton.Click
        If Form_UserCodeEditor Is Nothing Then
            ' Code_User is read before the window reference is set, so the text comes from the
            ' stored value or the default. Reopening an existing window keeps its edits.
            Dim ast = Code_User
            Form_UserCodeEditor = New Form_RTFEditor
            Form_UserCodeEditor.rtf.Text = ast
            Form_UserCodeEditor.Show()
        Else
            Form_UserCodeEditor.Show()
            Form_UserCodeEditor.Activate()
        End If
    End Sub
#End Region
#End Region

#Region "DataSources"
    ''' <summary>
    ''' For each BindingSource with a DataSource, finds a table: from a DataSet, the table named by
    ''' DataMember or the first table, or a DataTable used directly. Each column becomes a child
    ''' node tagged with its DataColumn and shown as "Caption    [ColumnName]". Any other source
    ''' lists its public properties instead, tagged with PropertyInfo. The parent node is tagged
    ''' with the BindingSource, which the drag code reads through selNode.Parent.Tag. Items that are
    ''' not BindingSources are ignored.
    ''' </summary>
    Private Sub RefreshBindgSourceTree()
        DS_TreeView.Nodes.Clear()
        If _CollecionOfItems Is Nothing Then Exit Sub

        For Each i As Object In _CollecionOfItems
            If TypeOf (i) Is BindingSource Then
                Dim BS As BindingSource = i
                If BS.DataSource Is Nothing Then Continue For
                Dim DT As DataTable = Nothing
                If TypeOf (BS.DataSource) Is DataSet Then
                    Dim DS As DataSet = CType(BS.DataSource, DataSet)
                    If BS.DataMember <> "" Then
                        DT = DS.Tables(BS.DataMember)
                    Else
                        DT = DS.Tables(0)
                    End If
                ElseIf TypeOf (BS.DataSource) Is DataTable Then
                    DT = CType(BS.DataSource, DataTable)
                Else
                    ' nicht bekannte Routine!!
                End If
                If DT IsNot Nothing Then
                    Dim node As New TreeNode(DT.TableName, 1, 1)
                    ' Felder eintragen
                    For Each f As DataColumn In DT.Columns
                        Dim n2 As New TreeNode(f.Caption & "    [" & f.ColumnName & "]", 2, 2)
                        n2.Tag = f
                        node.Nodes.Add(n2)
                    Next
                    node.Tag = BS 'Was mit drag & drop  -> notwendich wenn Controls auf das Control gezogen wird.
                    DS_TreeView.Nodes.Add(node)
                Else
                    ' For a data source that is neither a DataTable nor a DataSet, add a node for each public property
                    Dim node As New TreeNode(BS.DataSource.ToString, 1, 1)
                    Dim properties() As PropertyInfo = BS.DataSource.GetType().GetProperties()
                    For Each p As PropertyInfo In properties
                        Dim n2 As New TreeNode(p.Name, 2, 2)
                        n2.Tag = p
                        node.Nodes.Add(n2)
                    Next
                    node.Tag = BS
                    DS_TreeView.Nodes.Add(node)
                End If
            End If
        Next
    End Sub

    Private Sub _ParentControl_Disposed(sender As Object, e As System.EventArgs) Handles _ParentControl.Disposed
        ' Closing runs the FormClosing cleanup, including resetting the shared instance.
        Me.Close()
    End Sub

    Private Sub _ParentControl_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles _ParentControl.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                ' Escape pressed on the host drops the control pending in this form.
                CreatingControl = Nothing
        End Select

    End Sub
#End Region

#Region "EDIT (User) Code`"

#Region "databinding"
    Private Sub Binding_Button_Click(sender As Object, e As System.EventArgs) Handles Binding_Button.Click
        ' Opens the data binding dialog for the current selection, with the editor's items
        ' available as sources.
        Form_DataBinding.ShowDialog(Me, PropertyGrid1.SelectedObject, Me.CollecionOfItems)
    End Sub
#End Region

#Region "FocusEvents"

    Private Sub Form_UserCodeEditor_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Form_UserCodeEditor.FormClosing
        ' The self-assignment reads the window's text through the getter while the window is still
        ' set and stores it, so the edits survive clearing the reference.
        Code_User = Code_User
        Form_UserCodeEditor = Nothing
    End Sub

    Private Sub Form_DesingerCodeEditor_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Form_DesingerCodeEditor.FormClosing
        Form_DesingerCodeEditor = Nothing
    End Sub


#End Region

#End Region

#Region "Treeview Drag & Drop"

    ''' <summary>
    ''' Read by _MouseMove and _MouseUp to choose between placing a data-source drop and handling a
    ''' toolbox drag.
    ''' </summary>
    Private _DragFromDSTree As Boolean 'Sollte als Bollean Such irgendwo übergeben werden (Datenmodell oder so)


    Private Sub DS_TreeView_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DS_TreeView.MouseDown
        Dim selNode As TreeNode = Me.DS_TreeView.GetNodeAt(e.X, e.Y)
        ' Presses outside the widened node bounds are ignored; for empty tree space NodeBounds
        ' returns an empty rectangle.
        If Not NodeBounds(selNode).Contains(e.X, e.Y) Then Exit Sub
        Me.DS_TreeView.SelectedNode = selNode
        ' Marks the drag as coming from the tree until DS_TreeView_MouseUp clears it.
        ControlSelector._DragFromDSTree = 1

        If selNode IsNot Nothing Then
            If TypeOf selNode.Tag Is DataColumn Then


                Dim RetVAl As Object = Nothing
                ' For a column node, handlers are asked for a field control. A returned object
                ' gets the column name in upper case as BindFieldName and binds Value to the
                ' column of the parent node's BindingSource. Otherwise a TextBox binds Text.
                ' Example: column City gets the name City_Feld1.
                RaiseEvent CreateNewControl(Me, "FIELDCONTROL", RetVAl)
                If RetVAl IsNot Nothing Then
                    '' Zugriff auf Zusatzeigenschaften via Objekt
                    Dim X As DataColumn = CType(selNode.Tag, DataColumn)
                    RetVAl.BindFieldName = X.ColumnName.ToUpper
                    Dim BS As BindingSource = CType(selNode.Parent.Tag, BindingSource)

                    CreatingControl = RetVAl
                    With CreatingControl
                        .DataBindings.Add("Value", BS, X.ColumnName)
                        .Name = FindFreeName(X.ColumnName & "_Feld")
                    End With
                Else
                    Dim X As DataColumn = CType(selNode.Tag, DataColumn)

                    Dim BS As BindingSource = CType(selNode.Parent.Tag, BindingSource)
                    CreatingControl = New TextBox
                    With CreatingControl
                        .DataBindings.Add("Text", BS, X.ColumnName)
                        .Name = FindFreeName(X.ColumnName & "_Feld")
                    End With
                End If
                ControlSelector.CreatingControl = CreatingControl
                ' The hand cursor marks the drag; releasing the mouse in the tree switches it to
                ' the cross cursor for placing.
                ParentControl.Cursor = Cursors.Hand
                Cursor = Cursors.Hand

            ElseIf TypeOf selNode.Tag Is Reflection.PropertyInfo Then
                ' RetValControl starts as a TextBox, so a handler that leaves it alone still
                ' yields a TextBox bound on Text to the property.
                Dim RetValControl As Object = New TextBox
                RaiseEvent CreateNewControl(Me, "TEXTBOX", RetValControl)
                If RetValControl IsNot Nothing Then
                    Dim X As Reflection.PropertyInfo = CType(selNode.Tag, Reflection.PropertyInfo)

                    Dim BS As BindingSource = CType(selNode.Parent.Tag, BindingSource)
                    CreatingControl = RetValControl
                    With CreatingControl
                        .DataBindings.Add("Text", BS, X.Name)
                        .Name = FindFreeName(X.Name & "_Feld")
                    End With
                    ControlSelector.CreatingControl = CreatingControl
                    ParentControl.Cursor = Cursors.Hand
                    Cursor = Cursors.Hand
                End If
            Else
                ' Table nodes and untagged nodes cancel any pending creation.
                ControlSelector.CreatingControl = Nothing
                CreatingControl = Nothing
                ParentControl.Cursor = Cursors.Default
                Cursor = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' Widens the node rectangle by the width of its Tag text in tagFont plus 6 pixels, all added
    ''' on the right. Offsetting by half the width and inflating by half on both sides keeps the
    ''' left edge. Example: X 20, width 50 and tag width 30 give offset X 35, then inflate back to X
    ''' 20 with width 80. A Nothing node returns an empty rectangle.
    ''' </summary>
    Private Function NodeBounds(ByVal node As TreeNode) As Drawing.Rectangle
        If node Is Nothing Then Exit Function

        ' Set the height and the width of the Rectangle object.
        Dim bounds As Drawing.Rectangle = node.Bounds
        If (node.Tag IsNot Nothing) Then
            Dim g As Graphics = DS_TreeView.CreateGraphics()
            Dim width As Integer = CInt(g.MeasureString(node.Tag.ToString, tagFont).Width) + 6
            ' Change the boundaries of the Rectangle to include the Tag.
            bounds.Offset(width \ 2, 0)
            bounds = Drawing.Rectangle.Inflate(bounds, width \ 2, 0)
            g.Dispose()
        End If

        ' Return the node bounds.
        Return bounds
    End Function

    Private Sub DS_TreeView_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DS_TreeView.MouseUp
        ' Switches to the cross cursor only when a tree drag started one, so a plain click in the
        ' tree leaves the cursors alone.
        If Me.Cursor = Cursors.Hand Then
            Me.Cursor = Cursors.Cross
            ParentControl.Cursor = Cursors.Cross
        End If
        ControlSelector._DragFromDSTree = 0
    End Sub
#End Region

#Region "ControlSelector"

    Private Sub ControlSelector_ContextMenuNeeded(ClickedControl As Object) Handles ControlSelector.ContextMenuNeeded
        ' Shows the menu at the screen position of the cursor.
        Control_ContextMenuStrip.Show(MousePosition)
    End Sub

    Private Sub ControlSelector_ControlListChanged(SelectedControl As Object) Handles ControlSelector.ControlListChanged
        ' Rebuilding replaces the ControlSelector, so the reported control is selected on the new
        ' selector.
        ParentControl.Cursor = Cursors.Default
        Me.Cursor = Cursors.Default
        RefreshControls()
        If SelectedControl IsNot Nothing Then
            ControlSelector.SelectControl(CType(SelectedControl, Control))
        End If
    End Sub

    ''' <summary>
    ''' The host is removed from the list, iterating backwards so RemoveAt skips no element. If the
    ''' single remaining control is already the grid's only object, only the simple tab is rebuilt;
    ''' this avoids a combo box and grid update cycle. Otherwise the grid takes the list, and its
    ''' change handler syncs the combo box. The simple tab appears only for a single selection;
    ''' otherwise passing Nothing hides it.
    ''' </summary>
    Private Sub ControlSelector_SelectionChanged(ByVal SelectedList As List(Of Control)) Handles ControlSelector.SelectionChanged
        Try
            ' Falls sich ParentControl in Selectierte Liste befindet löschen (bei selectall)

            For i As Integer = SelectedList.Count - 1 To 0 Step -1
                If SelectedList(i) Is ParentControl Then SelectedList.RemoveAt(i)
            Next

            ' Wenn es bereits dasselbe ist dann nichts machen. (Da sonst in Folge der Combobox und der Propertigrid sich ggf hoch schukelt)
            If SelectedList.Count = 1 AndAlso PropertyGrid1.SelectedObjects.Count = 1 AndAlso SelectedList(0) Is PropertyGrid1.SelectedObjects(0) Then
                SetSimplePropertyControl(PropertyGrid1.SelectedObjects(0))
                Exit Sub
            End If

            '' Change Selected List
            If SelectedList IsNot Nothing AndAlso SelectedList.Count > 0 Then
                PropertyGrid1.SelectedObjects = SelectedList.ToArray
            Else
                PropertyGrid1.SelectedObjects = Nothing
            End If

            '' Set Simple properties if 1 control is seletected
            If SelectedList.Count = 1 Then
                SetSimplePropertyControl(PropertyGrid1.SelectedObjects(0))
            Else
                SetSimplePropertyControl(Nothing)
            End If

        Catch ex As Exception ''Fehler beim Setzen des MarkControls!
        End Try

    End Sub
#End Region


End Class
