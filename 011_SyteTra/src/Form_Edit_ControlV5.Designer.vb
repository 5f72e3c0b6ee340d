<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Edit_ControlV5
    Inherits System.Windows.Forms.Form

    'Fomular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Edit_ControlV5))
        Dim ListViewGroup1 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Simple", System.Windows.Forms.HorizontalAlignment.Left)
        Dim ListViewGroup2 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Advanced", System.Windows.Forms.HorizontalAlignment.Left)
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("(keine Auswahl)")
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Browser", 0)
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Button", 0)
        Dim ListViewItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("CheckBox", 0)
        Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("ComboBox", 0)
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("DateTimePicker", 0)
        Dim ListViewItem7 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Fieldcontrol", 0)
        Dim ListViewItem8 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("GroupBox", 0)
        Dim ListViewItem9 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("GroupPanel", 0)
        Dim ListViewItem10 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Label", 0)
        Dim ListViewItem11 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Panel", 0)
        Dim ListViewItem12 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Planer", 0)
        Dim ListViewItem13 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("RealtimeInformation", 0)
        Dim ListViewItem14 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Splitter", 0)
        Dim ListViewItem15 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("TabControl", 0)
        Dim ListViewItem16 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Textbox", 0)
        Dim ListViewItem17 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Tree", 0)
        Dim ListViewItem18 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("TS_Button", 0)
        Dim ListViewItem19 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("TS_ValueSplitPanel", 0)
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.PGrid_Panel = New System.Windows.Forms.Panel()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.tp_Simple = New System.Windows.Forms.TabPage()
        Me.tp_Expert = New System.Windows.Forms.TabPage()
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid()
        Me.Binding_Button = New System.Windows.Forms.Button()
        Me.Name_Label = New System.Windows.Forms.Label()
        Me.Toolbox_ListView = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Control_ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.NachVorneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NachHintenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.LöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AusschneidenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EinfügenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.DS_TreeView = New System.Windows.Forms.TreeView()
        Me.ToolStrip2 = New SyteTra.TS_ToolStrip()
        Me.Save_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Test_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.UserCode_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ViewCode_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.KopierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PGrid_Panel.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.tp_Expert.SuspendLayout()
        Me.Control_ContextMenuStrip.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(52, 20)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(171, 22)
        Me.TextBox1.TabIndex = 2
        '
        'ComboBox1
        '
        Me.ComboBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ComboBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(0, 0)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(248, 21)
        Me.ComboBox1.Sorted = True
        Me.ComboBox1.TabIndex = 3
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.Location = New System.Drawing.Point(0, 283)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(248, 4)
        Me.Splitter1.TabIndex = 4
        Me.Splitter1.TabStop = False
        '
        'PGrid_Panel
        '
        Me.PGrid_Panel.Controls.Add(Me.TabControl2)
        Me.PGrid_Panel.Controls.Add(Me.Binding_Button)
        Me.PGrid_Panel.Controls.Add(Me.ComboBox1)
        Me.PGrid_Panel.Controls.Add(Me.Name_Label)
        Me.PGrid_Panel.Controls.Add(Me.TextBox1)
        Me.PGrid_Panel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PGrid_Panel.Location = New System.Drawing.Point(0, 287)
        Me.PGrid_Panel.Name = "PGrid_Panel"
        Me.PGrid_Panel.Size = New System.Drawing.Size(248, 402)
        Me.PGrid_Panel.TabIndex = 6
        '
        'TabControl2
        '
        Me.TabControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.TabControl2.Controls.Add(Me.tp_Simple)
        Me.TabControl2.Controls.Add(Me.tp_Expert)
        Me.TabControl2.Location = New System.Drawing.Point(0, 48)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(248, 354)
        Me.TabControl2.TabIndex = 5
        '
        'tp_Simple
        '
        Me.tp_Simple.Location = New System.Drawing.Point(4, 22)
        Me.tp_Simple.Name = "tp_Simple"
        Me.tp_Simple.Padding = New System.Windows.Forms.Padding(3)
        Me.tp_Simple.Size = New System.Drawing.Size(240, 328)
        Me.tp_Simple.TabIndex = 0
        Me.tp_Simple.Text = "Eigenschaften"
        Me.tp_Simple.UseVisualStyleBackColor = True
        '
        'tp_Expert
        '
        Me.tp_Expert.Controls.Add(Me.PropertyGrid1)
        Me.tp_Expert.Location = New System.Drawing.Point(4, 22)
        Me.tp_Expert.Name = "tp_Expert"
        Me.tp_Expert.Padding = New System.Windows.Forms.Padding(3)
        Me.tp_Expert.Size = New System.Drawing.Size(240, 328)
        Me.tp_Expert.TabIndex = 1
        Me.tp_Expert.Text = "Expert"
        Me.tp_Expert.UseVisualStyleBackColor = True
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.CommandsVisibleIfAvailable = False
        Me.PropertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGrid1.Location = New System.Drawing.Point(3, 3)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.SelectedObject = Me.TabControl2
        Me.PropertyGrid1.Size = New System.Drawing.Size(234, 322)
        Me.PropertyGrid1.TabIndex = 0
        '
        'Binding_Button
        '
        Me.Binding_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Binding_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Binding_Button.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Binding_Button.Image = CType(resources.GetObject("Binding_Button.Image"), System.Drawing.Image)
        Me.Binding_Button.Location = New System.Drawing.Point(223, 20)
        Me.Binding_Button.Name = "Binding_Button"
        Me.Binding_Button.Size = New System.Drawing.Size(25, 22)
        Me.Binding_Button.TabIndex = 4
        Me.Binding_Button.UseVisualStyleBackColor = True
        '
        'Name_Label
        '
        Me.Name_Label.AutoSize = True
        Me.Name_Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name_Label.Location = New System.Drawing.Point(3, 24)
        Me.Name_Label.Name = "Name_Label"
        Me.Name_Label.Size = New System.Drawing.Size(43, 13)
        Me.Name_Label.TabIndex = 3
        Me.Name_Label.Text = "Name:"
        '
        'Toolbox_ListView
        '
        Me.Toolbox_ListView.Dock = System.Windows.Forms.DockStyle.Fill
        ListViewGroup1.Header = "Simple"
        ListViewGroup1.Name = "ListViewGroup1"
        ListViewGroup2.Header = "Advanced"
        ListViewGroup2.Name = "ListViewGroup2"
        Me.Toolbox_ListView.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {ListViewGroup1, ListViewGroup2})
        Me.Toolbox_ListView.HideSelection = False
        ListViewItem1.Group = ListViewGroup1
        ListViewItem2.Group = ListViewGroup1
        ListViewItem3.Group = ListViewGroup1
        ListViewItem4.Group = ListViewGroup2
        ListViewItem5.Group = ListViewGroup2
        ListViewItem6.Group = ListViewGroup2
        ListViewItem7.Group = ListViewGroup2
        ListViewItem8.Group = ListViewGroup1
        ListViewItem9.Group = ListViewGroup1
        ListViewItem10.Group = ListViewGroup1
        ListViewItem11.Group = ListViewGroup2
        ListViewItem12.Group = ListViewGroup1
        ListViewItem13.Group = ListViewGroup2
        ListViewItem14.Group = ListViewGroup2
        ListViewItem15.Group = ListViewGroup2
        ListViewItem16.Group = ListViewGroup2
        ListViewItem17.Group = ListViewGroup1
        ListViewItem18.Group = ListViewGroup1
        ListViewItem19.Group = ListViewGroup2
        Me.Toolbox_ListView.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3, ListViewItem4, ListViewItem5, ListViewItem6, ListViewItem7, ListViewItem8, ListViewItem9, ListViewItem10, ListViewItem11, ListViewItem12, ListViewItem13, ListViewItem14, ListViewItem15, ListViewItem16, ListViewItem17, ListViewItem18, ListViewItem19})
        Me.Toolbox_ListView.Location = New System.Drawing.Point(3, 3)
        Me.Toolbox_ListView.MultiSelect = False
        Me.Toolbox_ListView.Name = "Toolbox_ListView"
        Me.Toolbox_ListView.Size = New System.Drawing.Size(234, 226)
        Me.Toolbox_ListView.SmallImageList = Me.ImageList1
        Me.Toolbox_ListView.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.Toolbox_ListView.TabIndex = 7
        Me.Toolbox_ListView.UseCompatibleStateImageBehavior = False
        Me.Toolbox_ListView.View = System.Windows.Forms.View.SmallIcon
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "icon_16x16_einstellungen.png")
        Me.ImageList1.Images.SetKeyName(1, "Icon_16x16_DB-Table.png")
        Me.ImageList1.Images.SetKeyName(2, "Icon_16x16-DataBaseTable.png")
        '
        'Control_ContextMenuStrip
        '
        Me.Control_ContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NachVorneToolStripMenuItem, Me.NachHintenToolStripMenuItem, Me.ToolStripMenuItem1, Me.LöschenToolStripMenuItem, Me.AusschneidenToolStripMenuItem, Me.EinfügenToolStripMenuItem, Me.KopierenToolStripMenuItem})
        Me.Control_ContextMenuStrip.Name = "Control_ContextMenuStrip"
        Me.Control_ContextMenuStrip.Size = New System.Drawing.Size(153, 164)
        '
        'NachVorneToolStripMenuItem
        '
        Me.NachVorneToolStripMenuItem.Name = "NachVorneToolStripMenuItem"
        Me.NachVorneToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.NachVorneToolStripMenuItem.Text = "Nach Vorne"
        '
        'NachHintenToolStripMenuItem
        '
        Me.NachHintenToolStripMenuItem.Name = "NachHintenToolStripMenuItem"
        Me.NachHintenToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.NachHintenToolStripMenuItem.Text = "Nach Hinten"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(149, 6)
        '
        'LöschenToolStripMenuItem
        '
        Me.LöschenToolStripMenuItem.Name = "LöschenToolStripMenuItem"
        Me.LöschenToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.LöschenToolStripMenuItem.Text = "Löschen"
        '
        'AusschneidenToolStripMenuItem
        '
        Me.AusschneidenToolStripMenuItem.Name = "AusschneidenToolStripMenuItem"
        Me.AusschneidenToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AusschneidenToolStripMenuItem.Text = "Ausschneiden"
        '
        'EinfügenToolStripMenuItem
        '
        Me.EinfügenToolStripMenuItem.Name = "EinfügenToolStripMenuItem"
        Me.EinfügenToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.EinfügenToolStripMenuItem.Text = "Einfügen"
        '
        'TabControl1
        '
        Me.TabControl1.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 25)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(248, 258)
        Me.TabControl1.TabIndex = 8
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Toolbox_ListView)
        Me.TabPage1.Location = New System.Drawing.Point(4, 4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(240, 232)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Tools"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.DS_TreeView)
        Me.TabPage2.Location = New System.Drawing.Point(4, 4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(240, 232)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Datenquellen"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'DS_TreeView
        '
        Me.DS_TreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DS_TreeView.HideSelection = False
        Me.DS_TreeView.ImageIndex = 0
        Me.DS_TreeView.ImageList = Me.ImageList1
        Me.DS_TreeView.Location = New System.Drawing.Point(3, 3)
        Me.DS_TreeView.Name = "DS_TreeView"
        Me.DS_TreeView.SelectedImageIndex = 0
        Me.DS_TreeView.Size = New System.Drawing.Size(234, 226)
        Me.DS_TreeView.TabIndex = 0
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Save_ToolStripButton, Me.Test_ToolStripButton, Me.ToolStripSeparator1, Me.UserCode_ToolStripButton, Me.ViewCode_ToolStripButton})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(248, 25)
        Me.ToolStrip2.TabIndex = 5
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'Save_ToolStripButton
        '
        Me.Save_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Save_ToolStripButton.Image = CType(resources.GetObject("Save_ToolStripButton.Image"), System.Drawing.Image)
        Me.Save_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Save_ToolStripButton.Name = "Save_ToolStripButton"
        Me.Save_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.Save_ToolStripButton.Text = "Speichern"
        '
        'Test_ToolStripButton
        '
        Me.Test_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Test_ToolStripButton.Image = CType(resources.GetObject("Test_ToolStripButton.Image"), System.Drawing.Image)
        Me.Test_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Test_ToolStripButton.Name = "Test_ToolStripButton"
        Me.Test_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.Test_ToolStripButton.Text = "Test"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'UserCode_ToolStripButton
        '
        Me.UserCode_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.UserCode_ToolStripButton.Image = CType(resources.GetObject("UserCode_ToolStripButton.Image"), System.Drawing.Image)
        Me.UserCode_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.UserCode_ToolStripButton.Name = "UserCode_ToolStripButton"
        Me.UserCode_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.UserCode_ToolStripButton.Text = "User_Code"
        '
        'ViewCode_ToolStripButton
        '
        Me.ViewCode_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ViewCode_ToolStripButton.Image = CType(resources.GetObject("ViewCode_ToolStripButton.Image"), System.Drawing.Image)
        Me.ViewCode_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ViewCode_ToolStripButton.Name = "ViewCode_ToolStripButton"
        Me.ViewCode_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ViewCode_ToolStripButton.Text = "Desiner Code"
        '
        'KopierenToolStripMenuItem
        '
        Me.KopierenToolStripMenuItem.Name = "KopierenToolStripMenuItem"
        Me.KopierenToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.KopierenToolStripMenuItem.Text = "Kopieren"
        '
        'Form_Edit_ControlV5
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(248, 689)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.PGrid_Panel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.KeyPreview = True
        Me.Name = "Form_Edit_ControlV5"
        Me.Text = "Toolbox"
        Me.TopMost = True
        Me.PGrid_Panel.ResumeLayout(False)
        Me.PGrid_Panel.PerformLayout()
        Me.TabControl2.ResumeLayout(False)
        Me.tp_Expert.ResumeLayout(False)
        Me.Control_ContextMenuStrip.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents ToolStrip2 As SyteTra.TS_ToolStrip
    Friend WithEvents Save_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Test_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PGrid_Panel As System.Windows.Forms.Panel
    Friend WithEvents Name_Label As System.Windows.Forms.Label
    Friend WithEvents Toolbox_ListView As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Control_ContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents NachVorneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NachHintenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LöschenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents DS_TreeView As System.Windows.Forms.TreeView
    Friend WithEvents ViewCode_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents UserCode_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Binding_Button As System.Windows.Forms.Button
    Friend WithEvents AusschneidenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EinfügenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents tp_Simple As System.Windows.Forms.TabPage
    Friend WithEvents tp_Expert As System.Windows.Forms.TabPage
    Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
    Friend WithEvents KopierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
