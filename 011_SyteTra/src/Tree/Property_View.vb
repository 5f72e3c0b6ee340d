' Shows a property editor for the node selected in an attached TS_TreeView. On AfterSelect the
' node is stored in _SelectetNode and a 100 ms timer is restarted. The timer tick then reads that
' shared field and chooses either a custom I_TreeNodeView or PropertyGrid_Default. It also fills
' the header image and text and rebuilds the toolstrip from the bound object's sub-node classes. A
' custom view is created once per PropertyControlName and cached, and the toolstrip's add entries
' paste new children into the object held by the grid.
Namespace Tree
Public Class Property_View

  ''' <summary>
  ''' Assigning goes to a WithEvents field, so the AfterSelect and UnsavedModification handlers move
  ''' from the old tree to the new one.
  ''' </summary>
  Public Property TreeView As TS_TreeView
    Get
      Return _TreeView
    End Get
    Set(ByVal value As TS_TreeView)
      _TreeView = value
    End Set
  End Property

  ''' <summary>
  ''' Set by AfterSelect and read later by the timer tick; it is Nothing after a node that is not a
  ''' TS_TreeNode is selected.
  ''' </summary>
  Public ReadOnly Property SelectetNode As TS_TreeNode
    Get
      Return _SelectetNode
    End Get
  End Property

  Private WithEvents _TreeView As TS_TreeView
  Private _SelectetNode As TS_TreeNode

  Private WithEvents _ActivePropertyControl As Control

  ''' <summary>
  ''' Keyed by PropertyControlName, so every node whose bindable object reports the same name shares
  ''' one view instance.
  ''' </summary>
  Private _Custom_PropertyControls As New Dictionary(Of String, I_TreeNodeView)

  Private _ShowPropertyGrid As Boolean = True 'Abwärts kompatibel!

#Region "Public Property"


  Public Property ShowPropertyGrid As Boolean
    Get
      Return _ShowPropertyGrid
    End Get
    Set(ByVal value As Boolean)
      _ShowPropertyGrid = value

      ' When the grid is hidden, the panel is re-parented to this control and brought to front so
      ' it stays visible while the tab control is hidden.
      If _ShowPropertyGrid Then
        PanelPropertyControl.Parent = TabPage_PropertyControl
        TabControl1.Visible = True
      Else
        PanelPropertyControl.Parent = Me
        PanelPropertyControl.BringToFront()
        TabControl1.Visible = False
      End If
    End Set
  End Property


  Public Property ActivePropertyControl As Control
    Get
      Return _ActivePropertyControl
    End Get
    Set(ByVal value As Control)
      _ActivePropertyControl = value
      Application.DoEvents()

      If _ActivePropertyControl IsNot Nothing Then
        With _ActivePropertyControl
          ' Only a control without a parent is docked and added. One already placed is just
          ' raised, so views stack in the panel and are switched by z-order rather than added
          ' again.
          If _ActivePropertyControl.Parent Is Nothing Then
            .Dock = DockStyle.Fill

            Try
              PanelPropertyControl.Controls.Add(_ActivePropertyControl)
            Catch ex As Exception
              Logging.TraceError(ex)
            End Try

          End If
          .BringToFront()
        End With
      Else

      End If
    End Set
  End Property

  ''' <summary>
  ''' ConfigClass is used only when Name is not cached. Example: the first node named "A" creates
  ''' its view via CreatePropertyControl, and a later "A" node gets that same instance. A Nothing
  ''' result is not cached, so creation is tried again on the next selection.
  ''' </summary>
  Public ReadOnly Property Custom_PropertyControl(ByVal Name As String, ByVal ConfigClass As I_TreeNodeBindable) As I_TreeNodeView
    Get
      'Suchen ob die Liste schon einen Eintrag hat
      If (_Custom_PropertyControls.ContainsKey(Name)) Then
        Return _Custom_PropertyControls(Name)

      Else

        'Wenn der Eintrag nicht gefunden wurde, wird er erstellt 
        If ConfigClass IsNot Nothing Then
          Dim prop As I_TreeNodeView = ConfigClass.CreatePropertyControl()
          If prop IsNot Nothing Then
            ' The view receives the tree assigned at creation time.
            prop.TreeView = _TreeView
            _Custom_PropertyControls.Add(Name, prop)
            Return prop

          Else
            Return Nothing

          End If
        Else
          'Kein ConfigControl
          Return Nothing

        End If

      End If
    End Get
  End Property

#End Region

#Region "private Sub"

  Private Sub _TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles _TreeView.AfterSelect


    Try
      'Verzögertest, wenn andere Aktionen laufen
      If TypeOf (e.Node) Is TS_TreeNode Then
        _SelectetNode = e.Node

        ' Restarting the timer means selections arriving less than 100 ms apart collapse into one
        ' tick for the last node. Without a parent form the timer is not started.
        If Me.FindForm() IsNot Nothing Then
          TimerSelectNode.Stop()
          TimerSelectNode.Interval = 100
          TimerSelectNode.Start()
        End If
      Else
        PropertyGrid_Default.SelectedObject = Nothing
        _SelectetNode = Nothing
        NoPropertyControl_Label.BringToFront()
        CreateToolStrip(Nothing)
        Exit Sub
      End If

    Catch
    End Try


  End Sub

  Private Sub TimerSelectNode_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerSelectNode.Tick
    TimerSelectNode.Stop()

    ' Setting ActivePropertyControl to Nothing in the else branch does nothing beyond storing
    ' Nothing. The label brought to front then covers the panel's contents.
    If _SelectetNode IsNot Nothing AndAlso _SelectetNode.Tag IsNot Nothing AndAlso Me.Visible Then
      If Me.FindForm() IsNot Nothing Then Me.FindForm.Cursor = Cursors.WaitCursor

      Try
        If TypeOf (_SelectetNode.Tag) Is I_TreeNodeBindable Then

          Dim TreeNodeBindable As I_TreeNodeBindable = _SelectetNode.Tag

          ' An empty name sends the node to the default grid with no toolstrip.
          If TreeNodeBindable.PropertyControlName <> "" Then

            Dim PropertyControl As I_TreeNodeView = Custom_PropertyControl(TreeNodeBindable.PropertyControlName, TreeNodeBindable)

            If PropertyControl IsNot Nothing Then

              ActivePropertyControl = PropertyControl
              ' The grid also holds the Tag when a custom view is shown, because
              ' MenuItem_Add_Click takes the parent object from the grid's SelectedObject.
              PropertyGrid_Default.SelectedObject = _SelectetNode.Tag

              'Wenn abgeleitete Selector eines Objects eingetragen werden
              PropertyControl.SelectetObject = TreeNodeBindable

            Else
              PropertyGrid_Default.SelectedObject = _SelectetNode.Tag
              ActivePropertyControl = PropertyGrid_Default
              NoPropertyControl_Label.BringToFront()

            End If

            ' The toolstrip is built from the view's SelectetObject after the assignment above,
            ' not from the Tag directly.
            If PropertyControl IsNot Nothing Then CreateToolStrip(PropertyControl.SelectetObject) Else CreateToolStrip(Nothing)

          Else
            PropertyGrid_Default.SelectedObject = _SelectetNode.Tag
            ActivePropertyControl = PropertyGrid_Default
            NoPropertyControl_Label.BringToFront()
            CreateToolStrip(Nothing)

          End If

          Image1_PictureBox.Image = TreeNodeBindable.Image1
          NodeText_Label.Text = TreeNodeBindable.NodeText


        Else
          ' A Tag that is not I_TreeNodeBindable gets a plain grid and an empty toolstrip.
          ToolStrip1.Items.Clear()
          PropertyGrid_Default.SelectedObject = _SelectetNode.Tag
          ActivePropertyControl = PropertyGrid_Default
          NoPropertyControl_Label.BringToFront()

          Image1_PictureBox.Image = Nothing

          NodeText_Label.Text = "Kein konfigurierbarer Knoten"

        End If
      Catch ex As Exception
        'Wenn während der Bearbeitung eine änderung am Object vorgenommen wird, 
        'kann der durchgehende Zugriff auf das TS_TreeNode zu Fehlern führen. 
        'Dann wird die Eigenschaftsanzeige nicht mehr aktualisiert. 
        Logging.TraceError(ex)

      End Try

      ' The cursor is reset after the Try block, so it returns to default even when an exception
      ' was only logged.
      If Me.FindForm() IsNot Nothing Then Me.FindForm.Cursor = Cursors.Default

    Else
      ActivePropertyControl = Nothing
      PropertyGrid_Default.SelectedObject = Nothing
      NoPropertyControl_Label.BringToFront()
    End If

  End Sub


  Private Sub ConfigControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
  End Sub
  Private Sub _PropertyGrid_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles PropertyGrid_Default.Validated
    ' After grid edits are validated, the tree's current SelectedNode, not _SelectetNode, has
    ' CreateSubNodes and Refresh called on it.
    If TreeView IsNot Nothing AndAlso TreeView.SelectedNode IsNot Nothing Then

      If TypeOf (TreeView.SelectedNode) Is TS_TreeNode Then
        Dim Node As TS_TreeNode = TreeView.SelectedNode

        Node.CreateSubNodes(1)
        Node.Refresh(False)

      End If
    End If
  End Sub
#End Region


#Region "Draw GUI"
  Private Sub Panel_Head_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel_Head.Paint
    Dim grad1 As Rectangle = Panel_Head.Bounds
    Dim b As System.Drawing.Drawing2D.LinearGradientBrush
    b = New System.Drawing.Drawing2D.LinearGradientBrush(grad1, System.Drawing.Color.White, SystemColors.InactiveCaption, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
    e.Graphics.FillRectangle(b, grad1)
    b.Dispose()
  End Sub

  Private Sub ToolStrip_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ToolStrip1.Paint
    ' The brush spans the toolstrip's own client area from 0,0 and is disposed after the fill.
    Dim grad1 As New Rectangle(0, 0, ToolStrip1.Width, ToolStrip1.Height)
    Dim b As System.Drawing.Drawing2D.LinearGradientBrush
    b = New System.Drawing.Drawing2D.LinearGradientBrush(grad1, Color.FromArgb(100, SystemColors.InactiveCaption), Color.White, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
    e.Graphics.FillRectangle(b, 0, 0, ToolStrip1.Width, ToolStrip1.Height)
    b.Dispose()
  End Sub

#End Region


  ''' <summary>
  ''' Each non-Nothing entry becomes a menu item tagged with the entry. A generic ObjectList or a
  ''' Type in ObjectList wires MenuItem_Add_Click, while an entry without ObjectList uses its own
  ''' Handler. Passing Nothing clears and hides the strip.
  ''' </summary>
  Public Sub CreateToolStrip(ByVal SelectedObject As I_TreeNodeBindable)

    ' Layout is suspended while items are cleared and added, then resumed once at the end.
    ToolStrip1.SuspendLayout()
    ToolStrip1.Items.Clear()

    If SelectedObject IsNot Nothing Then
      Dim SubClasses As List(Of NodeBindable_ObjectList) = SelectedObject.GetSubNodeClasses()

      If SubClasses IsNot Nothing Then
        For Each El As NodeBindable_ObjectList In SubClasses

          If El IsNot Nothing Then
            If El.ObjectList IsNot Nothing Then
              ' An ObjectList that is neither generic nor a Type yields no item. Its Handler is
              ' not checked, because that ElseIf belongs to the outer ObjectList test.
              If El.ObjectList.GetType.IsGenericType Then
                'Übergebener Typ ist selber ein List
                'Ist eine integrierte Liste. Wird als Untermenü dargestellt.

                Dim T As New ToolStripMenuItem(El.Add_Text, El.Add_Image, AddressOf MenuItem_Add_Click)
                T.Tag = El
                T.ImageAlign = ContentAlignment.MiddleLeft
                ToolStrip1.Items.Add(T)

              ElseIf TypeOf (El.ObjectList) Is Type Then
                'Übergebener Typ
                'Ist eine neue Klasse die Instanziert werden kann

                Dim T As New ToolStripMenuItem(El.Add_Text, El.Add_Image, AddressOf MenuItem_Add_Click)
                T.Tag = El
                T.ImageAlign = ContentAlignment.MiddleLeft
                ToolStrip1.Items.Add(T)

              End If

            ElseIf El.Handler IsNot Nothing Then
              'keine Liste

              Dim T As New ToolStripMenuItem(El.Add_Text, El.Add_Image, El.Handler)
              T.Tag = El
              T.ImageAlign = ContentAlignment.MiddleLeft
              ToolStrip1.Items.Add(T)

            End If
          End If

        Next
      End If

    End If


    ' The strip is visible only when at least one item was added.
    If ToolStrip1.Items.Count > 0 Then
      ToolStrip1.Visible = True
    Else
      ToolStrip1.Visible = False
    End If

    ToolStrip1.ResumeLayout()
  End Sub

  Private Sub MenuItem_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' The parent comes from the grid, not from the object the toolstrip was built for. These can
    ' differ when a custom view supplies its own SelectetObject.
    If PropertyGrid_Default.SelectedObject IsNot Nothing AndAlso TypeOf (PropertyGrid_Default.SelectedObject) Is I_TreeNodeBindable Then
      Dim Parent As I_TreeNodeBindable = PropertyGrid_Default.SelectedObject
      ' Late-bound Tag access; the tag was set to the NodeBindable_ObjectList in CreateToolStrip.
      Dim Add_SubClass As NodeBindable_ObjectList = sender.Tag
      Dim R As I_TreeNodeBindable = Parent.Paste(Add_SubClass.ClassType, Parent)

      ' A non-Nothing paste result expands the stored node so its children are shown.
      If R IsNot Nothing Then
        'Anzeiger aktualisieren 
        If SelectetNode IsNot Nothing Then
          SelectetNode.Expand()
        End If
      End If
    End If
  End Sub

  Private Sub ToolStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked
    ' Validating the form commits pending edits in the focused control, such as an unfinished grid
    ' value.
    Me.FindForm.Validate()
  End Sub



  Private Sub _TreeView_UnsavedModification(ByVal sender As Object, ByVal e As System.EventArgs) Handles _TreeView.UnsavedModification

    Try

    Catch ex As Exception

    End Try

  End Sub

End Class
End Namespace
