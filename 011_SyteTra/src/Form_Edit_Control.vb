' Turns a live control tree into something the user can edit at runtime, through one shared
' toolbox window. Setting ParentControl hooks mouse and ControlAdded handlers onto that control
' and every named descendant. A click selects a control into PropertyGrid1 and ComboBox1, and a
' left drag moves it on a 4-pixel grid. A toolbox or data-column pick stages a new control in
' CreatingControl, which the next mouse-up on a container places. Control_Serializer turns the
' tree into designer text for the Save event, the code viewer or a test build. The Selecting flag
' stops the three selection widgets from re-triggering each other.
Imports System.Windows.Forms


Public Class Form_Edit_Control
    'Designer And FIELDS --------------------------------------------------------------------------------------------
    Event Save(ByVal Sender As Object, ByVal ParentControl As Control, ByVal DesingerCode As String, ByVal UserCode As String)
    ''' <summary>
    ''' Handlers fill NewObject ByRef with a control for a toolbox name this class does not build
    ''' itself, or for "FIELDCONTROL" on a data-column drag. Leaving it Nothing means no control was
    ''' supplied.
    ''' </summary>
    Event CreateNewControl(ByVal Sender As Object, ByVal ControlTypName As String, ByRef NewObject As Object)
    ''' <summary>
    ''' WithEvents so that the Escape handler in _ParentControl_KeyDown follows whichever control is
    ''' currently assigned.
    ''' </summary>
    WithEvents _ParentControl As Control
    ''' <summary>
    ''' Reentrancy flag shared by the ComboBox, PropertyGrid and TextBox handlers. Each of them sets
    ''' the others' selection, which would otherwise raise their change events again.
    ''' </summary>
    Dim Selecting As Boolean = False
    ''' <summary>
    ''' The single instance that Show creates and reuses. FormClosing sets it back to Nothing, so
    ''' the next Show builds a new window.
    ''' </summary>
    Private Shared Form As Form_Edit_Control
    ''' <summary>
    ''' Nothing while the user code editor is closed. Code_User reads from it while it is open, and
    ''' its FormClosing handler clears it.
    ''' </summary>
    WithEvents Form_UserCodeEditor As Form_RTFEditor
    ''' <summary>
    ''' Nothing while the designer code viewer is closed. DesignerCode pushes each new serialization
    ''' into it when it is open.
    ''' </summary>
    WithEvents Form_DesingerCodeEditor As Form_RTFEditor
    Private _ListOfReference As List(Of String)

    'Must FIeld
    Private e_Object As Object
    Private _Code_User As String
    Private _DataSet As DataSet
    Private _CollecionOfItems As Collection
    ''' <summary>
    ''' Rubber-band panel drawn while the user drags out a new control. It is created on mouse-down
    ''' in placement mode, resized on mouse-move, and disposed when the mouse moves with no button
    ''' held.
    ''' </summary>
    Dim SizeLabel As Panel
    ''' <summary>
    ''' Stored in the client coordinates of the control that got the mouse-down. It is used as the
    ''' move offset, as the origin of a new control and as the paste location.
    ''' </summary>
    Dim MouseDownLocation As Point 'Speichert beim Linke-Maus drücken die Position Für die evtl Spätere Verrechnung der Relativen verrückung
    ''' <summary>
    ''' Declared as Object so that Name, Text, Location and DataBindings are set late-bound. Any
    ''' non-Nothing value means the next mouse-up on a container places this control.
    ''' </summary>
    Dim CreatingControl As Object
    Dim assy As System.Reflection.Assembly
    ''' <summary>
    ''' Holds a control detached by Cut until Paste adds it to another parent.
    ''' </summary>
    Dim CuttedControl As Control
    ''' <summary>
    ''' Set on mouse-down over a data-column node and cleared on the tree's mouse-up. While it is
    ''' set, mouse-up places the control at the release point without sizing it from the drag.
    ''' </summary>
    Dim _DragFromDSTree As Boolean
#Region "Properties"
    ''' <summary>
    ''' Created lazily with two default entries, SyteTra.dll and the running executable. Show
    ''' appends caller entries, and the Test button hands the list to CreateControls.
    ''' </summary>
    Public Property ListOfReference() As List(Of String)
        Get
            If _ListOfReference Is Nothing Then ' If we haven't created the list yet,
                _ListOfReference = New List(Of String)()
                'Füge Standard Hinzu
                _ListOfReference.Add("SyteTra.dll")
                _ListOfReference.Add(My.Application.Info.AssemblyName & ".exe")
            End If

            Return _ListOfReference
        End Get
        Set(ByVal value As List(Of String))
            _ListOfReference = value
        End Set
    End Property


    Public Property Code_User() As String
        Get
            ' While the user code editor is open its text wins, so unsaved edits there are picked
            ' up by Save and Test.
            If Form_UserCodeEditor IsNot Nothing Then _Code_User = Form_UserCodeEditor.rtf.Text
            ' An empty value is replaced by Control_Serializer.Default_VBCode_User.
            If _Code_User = "" Then _Code_User = Control_Serializer.Default_VBCode_User
            Return _Code_User

        End Get
        Set(ByVal value As String)
            _Code_User = value
        End Set
    End Property
    ''' <summary>
    ''' Serializes ParentControl and the item collection again on every read. As a side effect it
    ''' also refreshes the text of an open designer viewer.
    ''' </summary>
    Public ReadOnly Property DesignerCode() As String
        Get
            Dim Serializer As New Control_Serializer
            Dim Text As String = Serializer.Serialize(ParentControl, CollecionOfItems)
            If Me.Form_DesingerCodeEditor IsNot Nothing Then
                Me.Form_DesingerCodeEditor.rtf.Text = Text
            End If
            Return Text
        End Get



    End Property
    Public Property DataSet() As DataSet
        Get

            Return _DataSet
        End Get
        Set(ByVal value As DataSet)
            _DataSet = value
        End Set
    End Property
    Public Property CollecionOfItems() As Collection
        Get
            Return _CollecionOfItems
        End Get
        Set(ByVal value As Collection)
            _CollecionOfItems = value
            ' Any change of the collection rebuilds the data-source tree from it.
            RefreshBindgSourceTree()

        End Set
    End Property
#End Region
    ''' <summary>
    ''' Precondition: the value must be non-Nothing and sit on a form, because FindForm is used at
    ''' once. The setter adds handlers without removing old ones, so a caller switching parents
    ''' calls RemoveHandlers first, as Show does.
    ''' </summary>
    Public Property ParentControl() As Control
        Get
            Return _ParentControl

        End Get
        Set(ByVal value As Control)
            _ParentControl = value
            _ParentControl.FindForm.KeyPreview = True
            'Controls hinzufügen
            AddHandlers()
            Dim List As New List(Of KeyValuePair(Of String, Control))
            Me.ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
            ' Binds the combo to the named controls, without the inside of UserControls. It
            ' displays "Name  (Type)" and its value is the control itself.
            Me.ComboBox1.DataSource = GetControlList(Me._ParentControl, False, Nothing)
            Me.ComboBox1.DisplayMember = "Key"
            Me.ComboBox1.ValueMember = "Value"
        End Set
    End Property

    ''' <summary>
    ''' Returns the shared editor for ParentControl. A new editor is filled from the arguments. The
    ''' same parent is just brought forward. A different parent gets its old handlers removed before
    ''' the new data is assigned. On an exception the error is logged and Nothing is returned.
    ''' </summary>
    Public Overloads Shared Function Show(ByVal ParentControl As Control, ByVal CollecionOfItems As Collection, ByVal VBCode_User As String, ByVal e_Object As Object, ByVal AddTOListOfReference As List(Of String)) As Form_Edit_Control
        Try
            If Form Is Nothing Then
                'Neue Instanz Erstellen
                Form = New Form_Edit_Control

                'erstellt einen automatischen SettingsSaver
                'jede Form verwendet einen eigene automatischen SettingsSaver
                Dim x As New FormSettingSaver(Form, "Toolbox")

                Form.Show()
                Form.ParentControl = ParentControl
                Form.CollecionOfItems = CollecionOfItems
                ' When data sources were passed in, the second tab is selected and the first table
                ' node is expanded.
                If CollecionOfItems IsNot Nothing AndAlso CollecionOfItems.Count > 0 Then
                    Form.TabControl1.SelectedTab = Form.TabPage2
                    If Form.DS_TreeView.Nodes.Count > 0 Then Form.DS_TreeView.Nodes(0).Expand()
                End If
                Form.Code_User = VBCode_User
                Form.e_Object = e_Object
                Form.TopMost = True 'Topmost
                If AddTOListOfReference IsNot Nothing Then
                    ' The getter has already created the list with its two defaults, so these
                    ' entries are added after them.
                    Form.ListOfReference.AddRange(AddTOListOfReference)
                End If
                Return Form
            Else
                'Form schon vorhanden
                If ParentControl Is Form.ParentControl Then
                    'Form besitzt den Selben container
                    Form.Show()
                    Form.Activate()
                    Form.TopMost = True
                    Return Form
                Else
                    'Formstate reseten'Andere Control wird zur Editierung übergeben
                    Form.Show()
                    Form.TopMost = True

                    ' Must run while Form.ParentControl still points at the old tree. Otherwise
                    ' the old controls keep reacting to the mouse after the switch.
                    Form.RemoveHandlers()
                    'Die neuen Daten zur Verfügung stellen
                    Form.ParentControl = ParentControl
                    Form.CollecionOfItems = CollecionOfItems
                    Form.Code_User = VBCode_User
                    Form.e_Object = e_Object
                    'HAndler neu erstellen
                    Return Form
                End If
            End If

        Catch ex As Exception
            LOGGING.TraceError(ex)

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Depth-first, parent before children, accumulating into List through the ByRef recursion.
    ''' Unnamed controls are skipped together with their subtrees. Example: Panel1 holding TextBox1
    ''' yields "Panel1  (System.Windows.Forms.Panel)" and then the TextBox1 entry.
    ''' </summary>
    Public Function GetControlList(ByVal ParentControl As Control, ByVal IncludeUserControl As Boolean, ByRef List As List(Of KeyValuePair(Of String, Control))) As List(Of KeyValuePair(Of String, Control))

        If List Is Nothing Then
            List = New List(Of KeyValuePair(Of String, Control))
        End If
        For Each item As Control In ParentControl.Controls
            If item.Name IsNot Nothing AndAlso item.Name <> "" Then
                List.Add(New KeyValuePair(Of String, Control)(item.Name & "  (" & item.GetType.ToString & ")", item))
                ' Children of a control are visited when IncludeUserControl is True or when the
                ' control's direct base type is not UserControl. A type derived further down from
                ' UserControl is therefore descended into.
                If IncludeUserControl Or item.GetType.BaseType.Equals(GetType(UserControl)) = False Then 'Userkontrols nicht enthalten
                    If item.HasChildren Then
                        If item.Name <> "" Then GetControlList(item, IncludeUserControl, List) 'Untercontrols
                    End If
                End If
            End If
        Next
        Return List
    End Function

#Region "MouseEvents für Elemente"
    Private Sub _MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)


    End Sub
    ''' <summary>
    ''' Has two modes. Without a pending control it moves the selected control or sets the cursor.
    ''' With a pending control it grows the rubber band.
    ''' </summary>
    Private Sub _MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If CreatingControl Is Nothing Then
            If e.Button = Windows.Forms.MouseButtons.Left Then

                'Größe verändern?
                'hier muss eine Instanz der Steuerung existieren
                Dim Container As Control = CType(PropertyGrid1.SelectedObject, Control)
                If Container Is Nothing Then Exit Sub
                ' The root being edited is never moved.
                If Container Is ParentControl Then Exit Sub

                'Sizing
                ParentControl.FindForm.Cursor = Cursors.SizeAll
                Container.Location = GetRastertLoaction(New Point(Container.Left + e.X - Me.MouseDownLocation.X, Container.Top + e.Y - MouseDownLocation.Y))
            ElseIf e.Button = Windows.Forms.MouseButtons.None Then

                Dim ActualControl As Control = CType(sender, Control)
                ' Within 5 pixels of the right edge, non-container controls show a
                ' horizontal-resize cursor. Only the cursor changes here.
                If e.X > (ActualControl.Width - 5) Then
                    If TypeOf (ActualControl) Is TabPage Or TypeOf (ActualControl) Is Panel Or TypeOf (ActualControl) Is Form Or TypeOf (ActualControl) Is GroupBox Then
                        ParentControl.FindForm.Cursor = Cursors.Default
                    Else
                        ParentControl.FindForm.Cursor = Cursors.SizeWE
                    End If
                    If Me.SizeLabel IsNot Nothing Then
                        Me.SizeLabel.Dispose()
                        Me.SizeLabel = Nothing
                    End If
                Else
                    If TypeOf (ActualControl) Is TabPage Or TypeOf (ActualControl) Is Panel Or TypeOf (ActualControl) Is Form Or TypeOf (ActualControl) Is GroupBox Then
                        ParentControl.FindForm.Cursor = Cursors.Default
                    Else
                        ParentControl.FindForm.Cursor = Cursors.SizeAll
                    End If

                    If Me.SizeLabel IsNot Nothing Then
                        Me.SizeLabel.Dispose()
                        Me.SizeLabel = Nothing
                    End If

                End If

            End If
        Else
            ' While a control is pending, the rubber band tracks the drag distance, snapped to 4
            ' pixels.
            If e.Button = Windows.Forms.MouseButtons.Left And _DragFromDSTree = False Then
                If SizeLabel IsNot Nothing Then

                    SizeLabel.Size = GetRastertLoaction(New Point(e.X - MouseDownLocation.X, e.Y - MouseDownLocation.Y))

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' If the sender is one of the listed named controls, it is selected and Nothing is returned.
    ''' Otherwise its parent is returned and, if requested, selected; this covers the root itself
    ''' and the inside of UserControls. The callers here ignore the return value.
    ''' </summary>
    Private Function GetClickedControl(ByVal Sender As Object, ByVal SetAsSelectetItem As Boolean) As Control
        Try


            Dim ctrll As Control = CType(Sender, Control)


            For Each kvp As KeyValuePair(Of String, Control) In GetControlList(Me.ParentControl, False, Nothing)
                If kvp.Value Is ctrll Then
                    'On the Way Parent control erkannt!
                    Me.PropertyGrid1.SelectedObject = ctrll
                    Return Nothing
                End If
            Next
            If SetAsSelectetItem = True Then
                Me.PropertyGrid1.SelectedObject = ctrll.Parent
            End If
            Return ctrll.Parent
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Always records the press point first, because mouse-move, mouse-up and paste all read it.
    ''' </summary>
    Private Sub _MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MouseDownLocation = e.Location
        If CreatingControl IsNot Nothing Then

            If SizeLabel Is Nothing Then
                SizeLabel = New Panel
                SizeLabel.BorderStyle = BorderStyle.FixedSingle
                SizeLabel.BackColor = Color.Transparent
                SizeLabel.Location = e.Location
                SizeLabel.Name = "Sizer"
                SizeLabel.Size = New Point(10, 10)
                ' Late-bound, so the rubber band is added to whichever control was pressed.
                sender.controls.add(SizeLabel)
                SizeLabel.BringToFront()
            End If

        ElseIf CreatingControl Is Nothing Then
            'SELECT CONTROL
            GetClickedControl(sender, True)
        Else

        End If
    End Sub
    ''' <summary>
    ''' With a pending control, it is placed only when released on a TabPage, Panel, Form or
    ''' GroupBox. Releasing on anything else leaves it pending. Without a pending control, a
    ''' right-click selects and opens the context menu.
    ''' </summary>
    Private Sub _MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If CreatingControl IsNot Nothing Then
            Dim ActualControl As Control = CType(sender, Control)
            '(verschallerung von containern)
            If TypeOf (ActualControl) Is TabPage Or TypeOf (ActualControl) Is Panel Or TypeOf (ActualControl) Is Form Or TypeOf (ActualControl) Is GroupBox Then
                If _DragFromDSTree = True Then
                    ' The control keeps its default size and lands at the release point.
                    CreatingControl.Location = GetRastertLoaction(e.Location)
                Else
                    CreatingControl.Location = GetRastertLoaction(Me.MouseDownLocation)
                    ' Example: down at (10,10) and up at (90,35) give 80 by 25, which snaps to 80
                    ' by 24. A drag of 10 pixels or less in either direction keeps the default
                    ' size.
                    Dim size As Size = GetRastertSize(e.Location.X - Me.MouseDownLocation.X, e.Location.Y - Me.MouseDownLocation.Y)
                    If size.Width > 10 And size.Height > 10 Then
                        CreatingControl.Size = size
                    End If
                End If
                ' Adding raises ControlAdded on the container, which names the control if needed
                ' and rehooks the handlers.
                ActualControl.Controls.Add(CreatingControl)
                CreatingControl.BringToFront()
                Me.RefreshControls()
                Me.PropertyGrid1.SelectedObject = CreatingControl

                Me.ParentControl.FindForm.Cursor = Cursors.Default
                Me.Cursor = Cursors.Default

                ' Ends placement mode, so each toolbox pick places one control.
                Me.CreatingControl = Nothing

            End If
        Else

            ' Selects the clicked control so that the context menu commands act on it, then opens
            ' the menu at the screen mouse position.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                'SELECT CONTROL
                GetClickedControl(sender, True)
                Me.Control_ContextMenuStrip.Show(MousePosition)
            End If

        End If

    End Sub
#End Region
    ''' <summary>
    ''' Gives unnamed additions a free name built from their type. It then rehooks everything, so
    ''' the new control and its children receive the mouse handlers too.
    ''' </summary>
    Private Sub _ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        If e.Control.Name = "" Then e.Control.Name = Me.FindFreeName(e.Control.GetType.ToString)
        Me.RefreshControls()
    End Sub
    ''' <summary>
    ''' Shows the chosen control in the grid and its name in the text box. Errors, such as an empty
    ''' selection, are ignored.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If Selecting Then Exit Sub
        Selecting = True
        Try

            Me.PropertyGrid1.SelectedObject = Me.ComboBox1.SelectedItem.value
            Me.TextBox1.Text = Me.PropertyGrid1.SelectedObject.Name
        Catch ex As Exception

        End Try

        Selecting = False
    End Sub

    ''' <summary>
    ''' Mirrors a grid selection into the text box and the combo by a linear search over the combo's
    ''' data source by reference.
    ''' </summary>
    Private Sub PropertyGrid1_SelectedObjectsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PropertyGrid1.SelectedObjectsChanged
        If Selecting Then Exit Sub
        Selecting = True
        Try

            Me.TextBox1.Text = Me.PropertyGrid1.SelectedObject.Name
            For Each value As Object In CType(Me.ComboBox1.DataSource, IEnumerable)
                Dim kvp As KeyValuePair(Of String, Control) = CType(value, KeyValuePair(Of String, Control))
                If kvp.Value Is Me.PropertyGrid1.SelectedObject Then
                    Me.ComboBox1.SelectedItem = kvp
                    Exit For
                End If
            Next

        Catch ex As Exception

        End Try
        Selecting = False
    End Sub

#Region " Close"
    ''' <summary>
    ''' Closes both editors, unhooks the edited tree and clears the shared instance, so the edited
    ''' controls stop reacting once the toolbox is gone.
    ''' </summary>
    Private Sub Form_Edit_Control_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Form_DesingerCodeEditor IsNot Nothing Then
            Form_DesingerCodeEditor.Close()
        End If
        If Form_UserCodeEditor IsNot Nothing Then
            Form_UserCodeEditor.Close()
        End If
        RemoveHandlers()
        Me.Cursor = Cursors.Default
        Try

            Me.ParentControl.Cursor = Cursors.Default
        Catch ex As Exception

        End Try

        Form = Nothing

    End Sub
#End Region

    ''' <summary>
    ''' Enter triggers validation, which commits the rename in TextBox1_Validating.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.Validate()
        End If
    End Sub

    ''' <summary>
    ''' Renames the selected control. The combo is rebuilt because its display keys contain the
    ''' names, and the same control is then reselected.
    ''' </summary>
    Private Sub TextBox1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBox1.Validating
        If Selecting Then Exit Sub
        Selecting = True
        Try
            Me.PropertyGrid1.SelectedObject.Name = Me.TextBox1.Text
            ComboBox1.DataSource = Me.GetControlList(Me._ParentControl, False, Nothing)
            Me.ComboBox1.SelectedValue = Me.PropertyGrid1.SelectedObject
        Catch ex As Exception

        End Try
        Selecting = False
    End Sub
    ''' <summary>
    ''' Compares names case-insensitively against the named controls, without the inside of
    ''' UserControls. An empty tree returns True.
    ''' </summary>
    Public Function ControlNameIsUnique(ByVal TestName As String) As Boolean
        ControlNameIsUnique = True
        For Each kvp As KeyValuePair(Of String, Control) In GetControlList(_ParentControl, False, Nothing)
            If kvp.Value.Name.ToUpper = TestName.ToUpper Then
                ControlNameIsUnique = False
                Exit For
            End If
        Next

    End Function
    ''' <summary>
    ''' Strips a namespace prefix and appends the first number from 1 upward that no existing
    ''' control uses. Example: "System.Windows.Forms.Button" becomes "Button1", or "Button2" if
    ''' Button1 exists. A name with no dot is used whole, as in "Name_Feld1".
    ''' </summary>
    Public Function FindFreeName(ByVal SuggestName As String) As String
        If SuggestName.LastIndexOf(".") > 0 Then SuggestName = SuggestName.Substring(SuggestName.LastIndexOf(".") + 1)
        Dim NameIndex As Integer = 1
        Do Until ControlNameIsUnique(SuggestName & NameIndex.ToString) = True
            NameIndex += 1
        Loop
        Return SuggestName & NameIndex.ToString
    End Function
    ''' <summary>
    ''' Snaps to a multiple of 4 using CInt, which rounds halves to even. Example: 6 gives
    ''' CInt(1.5)=2, so 8, and 10 gives CInt(2.5)=2, so 8 as well.
    ''' </summary>
    Function GetRastertLoaction(ByVal Location As Point) As Point


        Dim newx As Integer = CInt(Location.X / 4) * 4
        Dim newy As Integer = CInt(Location.Y / 4) * 4
        Dim neu As Point = New Point(newx, newy)
        GetRastertLoaction = neu
    End Function
    ''' <summary>
    ''' Same 4-pixel snap and rounding as GetRastertLoaction, applied to a width and a height.
    ''' </summary>
    Function GetRastertSize(ByVal Width As Integer, ByVal Height As Integer) As System.Drawing.Size
        Height = CInt(Height / 4) * 4
        Width = CInt(Width / 4) * 4
        Dim neu As Size = New Size(Width, Height)
        GetRastertSize = neu

    End Function
    ''' <summary>
    ''' Walks the tree with UserControl interiors included, matching AddHandlers. Removing a handler
    ''' that is not attached does nothing in .NET.
    ''' </summary>
    Public Sub RemoveHandlers()
        'Entferne Handler

        For Each item As KeyValuePair(Of String, Control) In GetControlList(_ParentControl, True, Nothing)
            RemoveHandler item.Value.MouseClick, AddressOf _MouseClick
            RemoveHandler item.Value.MouseDown, AddressOf _MouseDown
            RemoveHandler item.Value.MouseMove, AddressOf _MouseMove
            RemoveHandler item.Value.MouseUp, AddressOf _MouseUp
            RemoveHandler item.Value.ControlAdded, AddressOf _ControlAdded
        Next
        RemoveHandler ParentControl.MouseClick, AddressOf _MouseClick
        RemoveHandler _ParentControl.MouseDown, AddressOf _MouseDown
        RemoveHandler _ParentControl.MouseMove, AddressOf _MouseMove
        RemoveHandler _ParentControl.MouseUp, AddressOf _MouseUp

        RemoveHandler ParentControl.ControlAdded, AddressOf _ControlAdded

    End Sub

    ''' <summary>
    ''' Adds without checking for existing subscriptions. Calling it twice would make every event
    ''' fire twice, which is why RefreshControls removes first.
    ''' </summary>
    Public Sub AddHandlers()
        AddHandler _ParentControl.MouseClick, AddressOf _MouseClick
        AddHandler _ParentControl.MouseDown, AddressOf _MouseDown
        AddHandler _ParentControl.MouseMove, AddressOf _MouseMove
        AddHandler _ParentControl.MouseUp, AddressOf _MouseUp

        'Add ControlCollectionChangedHandler
        AddHandler _ParentControl.ControlAdded, AddressOf _ControlAdded

        'Höher und tiefer?
        For Each item As KeyValuePair(Of String, Control) In GetControlList(_ParentControl, True, Nothing)
            AddHandler item.Value.MouseClick, AddressOf _MouseClick
            AddHandler item.Value.MouseDown, AddressOf _MouseDown
            AddHandler item.Value.MouseMove, AddressOf _MouseMove
            AddHandler item.Value.MouseUp, AddressOf _MouseUp
            AddHandler item.Value.ControlAdded, AddressOf _ControlAdded
        Next
    End Sub

    ''' <summary>
    ''' Removing and then adding keeps one subscription per control after the tree changes. Clearing
    ''' the toolbox selection matters because the next toolbox click reads SelectedItems to choose a
    ''' control.
    ''' </summary>
    Public Sub RefreshControls()
        RemoveHandlers()


        Me.ComboBox1.DataSource = Me.GetControlList(Me._ParentControl, False, Nothing)
        AddHandlers()
        'Listview entapieren
        For Each lvi As ListViewItem In Me.Toolbox_ListView.Items
            lvi.Selected = False
        Next
        Me.DS_TreeView.SelectedNode = Nothing

    End Sub
    ''' <summary>
    ''' Stages a control for the clicked toolbox item by its text and switches to the cross cursor.
    ''' A click with nothing selected cancels placement.
    ''' </summary>
    Private Sub Toolbox_ListView_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Toolbox_ListView.MouseClick
        If Me.Toolbox_ListView.SelectedItems.Count > 0 Then
            Dim lvi As ListViewItem = Me.Toolbox_ListView.SelectedItems(0)

            'SystemkomponentTemplate?
            Dim key As String = lvi.Text
            Select Case key
                Case "Button"
                    CreatingControl = New Button
                    CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                Case "Textbox"
                    ' TS_TextBox, TS_CheckBox and TS_ComboBox are used for these entries instead
                    ' of the plain WinForms controls.
                    CreatingControl = New TS_TextBox
                    CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)

                Case "Label"
                    Dim Label As New Label
                    Label.Name = FindFreeName(Label.GetType.ToString)
                    Label.Text = Label.Name
                    ' AutoSize lets the label size itself to its text.
                    Label.AutoSize = True
                    CreatingControl = Label
                Case "TabControl"
                    CreatingControl = New TabControl
                    CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                    ' The TabControl comes with one page already in it, so there is a container to
                    ' drop further controls on.
                    Dim tb As New TabPage
                    tb.Name = FindFreeName(tb.GetType.ToString)
                    tb.Text = "Seite 1"
                    tb.UseVisualStyleBackColor = True
                    CreatingControl.Controls.Add(tb)
                Case "Panel"
                    Dim panel As New Panel
                    panel.Name = FindFreeName(panel.GetType.ToString)
                    panel.BorderStyle = BorderStyle.FixedSingle
                    CreatingControl = panel
                Case "Splitter"
                    CreatingControl = New Splitter
                    CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                Case "GroupBox"
                    CreatingControl = New GroupBox
                    CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                    CreatingControl.Text = CreatingControl.Name
                Case "CheckBox"
                    CreatingControl = New TS_CheckBox
                    CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                    CreatingControl.Text = CreatingControl.Name
                Case "ComboBox"
                    CreatingControl = New TS_ComboBox
                    CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                    CreatingControl.Text = CreatingControl.Name
                Case "DateTimePicker"
                    CreatingControl = New DateTimePicker
                    CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)

                Case "FieldControl"
                    CreatingControl = New Splitter
                    CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                Case Else
                    'Erfrage Userdefinierte Controls
                    'zurückzugeben ist neu Erzeugt Control

                    Dim ControlObject As Object = Nothing
                    ' Names not handled above go to CreateNewControl handlers. A control they
                    ' return is staged like a built-in one.
                    RaiseEvent CreateNewControl(Me, lvi.Text, ControlObject)
                    If ControlObject IsNot Nothing Then
                        CreatingControl = ControlObject
                        CreatingControl.Name = FindFreeName(CreatingControl.GetType.ToString)
                    Else
                        'Unknown item!
                        CreatingControl = Nothing
                        Me.ParentControl.FindForm.Cursor = Cursors.Default
                    End If
            End Select
            ' The cross cursor on the edited form signals that the next mouse-up on a container
            ' places the control.
            If CreatingControl IsNot Nothing Then
                If Me.ParentControl IsNot Nothing Then
                    Try
                        ParentControl.FindForm.Cursor = Cursors.Cross
                    Catch ex As Exception

                    End Try

                    Exit Sub
                End If
            End If
        Else
            Me.CreatingControl = Nothing
            Me.ParentControl.FindForm.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Moves focus to another control before disposing the selected one, which also removes it from
    ''' its parent. The root cannot be deleted this way.
    ''' </summary>
    Private Sub LöschenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LöschenToolStripMenuItem.Click
        Try


            Dim control As Control = CType(PropertyGrid1.SelectedObject, Control)
            If control Is Nothing Then Exit Sub
            If Not control Is ParentControl Then
                ParentControl.SelectNextControl(control, True, True, False, True)
                control.Dispose()

                RefreshControls()
                ' The grid then shows the form's active control.
                PropertyGrid1.SelectedObject = ParentControl.FindForm.ActiveControl
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Changes z-order within the parent. With nothing selected the exception is swallowed.
    ''' </summary>
    Private Sub NachHintenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NachHintenToolStripMenuItem.Click
        Try


            Dim control As Control = CType(PropertyGrid1.SelectedObject, Control)

            control.SendToBack()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub NachVorneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NachVorneToolStripMenuItem.Click
        Try


            Dim control As Control = CType(PropertyGrid1.SelectedObject, Control)

            control.BringToFront()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds one root per BindingSource whose DataSource is set. For a DataSet, DataMember picks
    ''' the table by name, else the first table; a DataTable is used directly. The root's tag is the
    ''' BindingSource and each child's tag is a DataColumn, which DS_TreeView_MouseDown relies on. A
    ''' table that cannot be found gets an untagged error node.
    ''' </summary>
    Private Sub RefreshBindgSourceTree()
        DS_TreeView.Nodes.Clear()
        If _CollecionOfItems Is Nothing Then Exit Sub
        For Each obj As Object In _CollecionOfItems
            If TypeOf (obj) Is BindingSource Then
                Dim bs As BindingSource = CType(obj, BindingSource)
                If bs.DataSource IsNot Nothing Then

                    Dim tb As DataTable = Nothing
                    If TypeOf (bs.DataSource) Is DataSet Then
                        Dim AssyDS As DataSet = CType(bs.DataSource, DataSet)
                        If bs.DataMember <> "" Then
                            tb = AssyDS.Tables(bs.DataMember)
                        Else
                            tb = AssyDS.Tables(0)
                        End If
                    ElseIf TypeOf (bs.DataSource) Is DataTable Then
                        tb = CType(bs.DataSource, DataTable)
                    Else
                        MsgBox("UNKNOWN")
                    End If
                    If tb IsNot Nothing Then
                        Dim Root As New TreeNode(tb.TableName, 1, 1)

                        For Each col As DataColumn In tb.Columns
                            Dim tn As New TreeNode(col.Caption & "    [" & col.ColumnName & "]", 2, 2)
                            tn.Tag = col
                            Root.Nodes.Add(tn)
                        Next
                        Root.Tag = bs
                        DS_TreeView.Nodes.Add(Root)
                    Else
                        Dim Root As New TreeNode("FEHLERHAFT: " & bs.DataMember)
                        DS_TreeView.Nodes.Add(Root)
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub DS_TreeView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DS_TreeView.Click
    End Sub

    Private Sub DS_TreeView_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles DS_TreeView.NodeMouseClick
    End Sub
    ''' <summary>
    ''' Escape drops the pending control. The cursor is not reset here.
    ''' </summary>
    Private Sub _ParentControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _ParentControl.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                'Cancel creating

                Me.CreatingControl = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' DesignerCode serializes the current tree. Nothing is raised when it comes back empty.
    ''' </summary>
    Private Sub Save_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Save_ToolStripButton.Click
        Dim DC As String = Me.DesignerCode
        If Not DC = "" Then

            RaiseEvent Save(Me, _ParentControl, DC, Code_User)
        End If
    End Sub

    ''' <summary>
    ''' Builds the designer text and user code into a new maximized form, using the references and
    ''' e_Object. When no assembly comes back, the form is disposed instead of shown.
    ''' </summary>
    Private Sub Test_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Test_ToolStripButton.Click
        Dim Serializer As New Control_Serializer
        Try


            Dim TestForm As New Form


            TestForm.WindowState = FormWindowState.Maximized

            assy = Serializer.CreateControls(TestForm, DesignerCode, Code_User, CollecionOfItems, Me.e_Object, ListOfReference, "")

            If assy IsNot Nothing Then
                TestForm.Show()

            Else
                TestForm.Dispose()
            End If
        Catch ex As Exception
            Logging.TraceError(ex)

        End Try

    End Sub

    ''' <summary>
    ''' A read-only viewer whose text is regenerated from the live tree on every click.
    ''' </summary>
    Private Sub ViewCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewCode_ToolStripButton.Click
        If Form_DesingerCodeEditor Is Nothing Then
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

    ''' <summary>
    ''' Opens an editable editor seeded from Code_User. Reopening an open editor keeps its current
    ''' text.
    ''' </summary>
    Private Sub UserCode_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserCode_ToolStripButton.Click
        If Form_UserCodeEditor Is Nothing Then

            Dim sr = Code_User
            Form_UserCodeEditor = New Form_RTFEditor
            Form_UserCodeEditor.rtf.Text = sr
            Form_UserCodeEditor.Show()

        Else
            Form_UserCodeEditor.Show()
            Form_UserCodeEditor.Activate()
        End If


    End Sub


    Private Sub Binding_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Binding_Button.Click
        Form_DataBinding.ShowDialog(Me, PropertyGrid1.SelectedObject, CollecionOfItems)

    End Sub
    ''' <summary>
    ''' Reading Code_User while Form_UserCodeEditor is still set copies the editor text into
    ''' _Code_User. Clearing the reference first would drop the edits.
    ''' </summary>
    Private Sub Form_UserCodeEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Form_UserCodeEditor.FormClosing
        'Editor bescheid geben
        Me.Code_User = Me.Code_User
        Me.Form_UserCodeEditor = Nothing
    End Sub
    Private Sub Form_DesingerCodeEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Form_DesingerCodeEditor.FormClosing
        Me.Form_DesingerCodeEditor = Nothing
    End Sub

    Private Sub DS_TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles DS_TreeView.AfterSelect
    End Sub

    ''' <summary>
    ''' Detaching removes the control from the tree. It stays held in CuttedControl until it is
    ''' pasted.
    ''' </summary>
    Private Sub AusschneidenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AusschneidenToolStripMenuItem.Click
        Dim ControlToCut As Object = Me.PropertyGrid1.SelectedObject
        If ControlToCut Is Nothing Then Exit Sub
        If ControlToCut Is ParentControl Then Exit Sub
        CuttedControl = CType(ControlToCut, Control)
        'Vom Parent lösen
        CuttedControl.Parent = Nothing
    End Sub

    ''' <summary>
    ''' Paste is available only while a cut control is waiting.
    ''' </summary>
    Private Sub Control_ContextMenuStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Control_ContextMenuStrip.Opening
        If CuttedControl IsNot Nothing Then
            Me.EinfügenToolStripMenuItem.Enabled = True
        Else
            Me.EinfügenToolStripMenuItem.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Pastes into the right-clicked control at the last mouse-down point, snapped to the grid.
    ''' ControlAdded then names and hooks the control. CuttedControl is cleared only when the add
    ''' succeeds.
    ''' </summary>
    Private Sub EinfügenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EinfügenToolStripMenuItem.Click
        Dim NewParentControl As Control = CType(Me.PropertyGrid1.SelectedObject, Control)
        CuttedControl.Location = GetRastertLoaction(Me.MouseDownLocation)
        Try
            NewParentControl.Controls.Add(CuttedControl)
            CuttedControl = Nothing
        Catch ex As Exception

        End Try


    End Sub

    Private Sub DS_TreeView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DS_TreeView.DragDrop

    End Sub

    Private Sub DS_TreeView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DS_TreeView.DragEnter
    End Sub

    Private Sub DS_TreeView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DS_TreeView.DragOver
    End Sub

    Private Sub DS_TreeView_DrawNode(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles DS_TreeView.DrawNode


    End Sub

    ''' <summary>
    ''' A press on a column node stages a bound control. The CreateNewControl handler may supply one
    ''' for "FIELDCONTROL", bound on "Value"; otherwise a TextBox is bound on "Text". The binding
    ''' uses the parent node's BindingSource and the column name, and the hand cursor shows the
    ''' drag.
    ''' </summary>
    Private Sub DS_TreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DS_TreeView.MouseDown

        'Ist der Mauszeiger über einen Node?
        Dim node As TreeNode = DS_TreeView.GetNodeAt(e.X, e.Y)


        'VORERST NUR DATACOLUMNS WERDEN UNTERSTÜTZT!
        If node IsNot Nothing AndAlso NodeBounds(node).Contains(e.X, e.Y) Then 'Wenn node weder übergebene Koordinaten beinhaltet


            'Node zum selektiert stellen
            DS_TreeView.SelectedNode = node
            _DragFromDSTree = True

            If node IsNot Nothing Then
                If TypeOf (node.Tag) Is DataColumn Then
                    Dim ControlObject As Object = Nothing
                    RaiseEvent CreateNewControl(Me, "FIELDCONTROL", ControlObject)
                    If ControlObject IsNot Nothing Then

                        Dim Col As DataColumn = CType(node.Tag, DataColumn)
                        ' Late-bound: the supplied control needs a BindFieldName member and a
                        ' bindable Value property, or these lines throw.
                        ControlObject.BindFieldName = Col.ColumnName.ToUpper
                        Dim source As BindingSource = CType(node.Parent.Tag, BindingSource)
                        CreatingControl = ControlObject
                        With CreatingControl
                            .DataBindings.Add("Value", source, Col.ColumnName)
                            .Name = FindFreeName(Col.ColumnName & "_Feld")
                        End With


                    Else
                        Dim Col As DataColumn = CType(node.Tag, DataColumn)
                        Dim source As BindingSource = CType(node.Parent.Tag, BindingSource)
                        CreatingControl = New TextBox
                        With CreatingControl 'TEXTBOX
                            .DataBindings.Add("Text", source, Col.ColumnName)
                            .Name = FindFreeName(Col.ColumnName & "_Feld")
                        End With

                    End If

                    ParentControl.Cursor = Cursors.Hand
                    Me.Cursor = Cursors.Hand

                Else
                    CreatingControl = Nothing

                    ParentControl.Cursor = Cursors.Default
                    Me.Cursor = Cursors.Default

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Used only to measure tag text in NodeBounds.
    ''' </summary>
    Private tagFont As Font = New Font("Helvetica", 8, FontStyle.Bold)

    ''' <summary>
    ''' Keeps the node's left edge and extends it to the right by the tag text width plus 6.
    ''' Example: bounds (20,0,60,16) with a tag width of 40 become (20,0,100,16).
    ''' </summary>
    Private Function NodeBounds(node As TreeNode) As Rectangle
        ' Wrap a rectangle around the
        ' Note and Tag area of a TreeNode.
        Dim bounds As Rectangle = node.Bounds
        If node.Tag IsNot Nothing Then
            Dim g As Graphics = DS_TreeView.CreateGraphics()
            Dim tagWidth As Integer = _
                CInt(g.MeasureString( _
                    node.Tag.ToString(), _
                    Me.tagFont).Width) + 6
            bounds.Offset(tagWidth \ 2, 0)

            bounds = Rectangle.Inflate(bounds, tagWidth \ 2, 0)
            g.Dispose()
        End If

        Return bounds
    End Function
    ''' <summary>
    ''' After a column drag, switches from the hand cursor to the cross for placing the control on
    ''' the surface, and clears the drag flag.
    ''' </summary>
    Private Sub DS_TreeView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DS_TreeView.MouseUp
        If Me.Cursor = Cursors.Hand Then
            Me.Cursor = Cursors.Cross
            ParentControl.Cursor = Cursors.Cross
        End If
        _DragFromDSTree = False

    End Sub


End Class
