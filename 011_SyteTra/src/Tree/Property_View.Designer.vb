Namespace Tree
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Property_View
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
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

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.TabControl1 = New System.Windows.Forms.TabControl()
    Me.TabPage_PropertyControl = New System.Windows.Forms.TabPage()
    Me.NoPropertyControl_Label = New System.Windows.Forms.Label()
    Me.TabPage_PropertyGrid = New System.Windows.Forms.TabPage()
    Me.PropertyGrid_Default = New System.Windows.Forms.PropertyGrid()
    Me.NodeText_Label = New System.Windows.Forms.Label()
    Me.Image1_PictureBox = New System.Windows.Forms.PictureBox()
    Me.Panel_Head = New System.Windows.Forms.Panel()
    Me.TimerSelectNode = New System.Windows.Forms.Timer(Me.components)
    Me.ToolStrip1 = New SyteTra.TS_ToolStrip()
    Me.PanelPropertyControl = New System.Windows.Forms.Panel()
    Me.TabControl1.SuspendLayout()
    Me.TabPage_PropertyControl.SuspendLayout()
    Me.TabPage_PropertyGrid.SuspendLayout()
    CType(Me.Image1_PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.Panel_Head.SuspendLayout()
    Me.PanelPropertyControl.SuspendLayout()
    Me.SuspendLayout()
    '
    'TabControl1
    '
    Me.TabControl1.Controls.Add(Me.TabPage_PropertyControl)
    Me.TabControl1.Controls.Add(Me.TabPage_PropertyGrid)
    Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TabControl1.Location = New System.Drawing.Point(0, 32)
    Me.TabControl1.Name = "TabControl1"
    Me.TabControl1.SelectedIndex = 0
    Me.TabControl1.Size = New System.Drawing.Size(513, 265)
    Me.TabControl1.TabIndex = 0
    '
    'TabPage_PropertyControl
    '
    Me.TabPage_PropertyControl.Controls.Add(Me.PanelPropertyControl)
    Me.TabPage_PropertyControl.Location = New System.Drawing.Point(4, 22)
    Me.TabPage_PropertyControl.Name = "TabPage_PropertyControl"
    Me.TabPage_PropertyControl.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPage_PropertyControl.Size = New System.Drawing.Size(505, 239)
    Me.TabPage_PropertyControl.TabIndex = 0
    Me.TabPage_PropertyControl.Text = "Einstellungen"
    Me.TabPage_PropertyControl.UseVisualStyleBackColor = True
    '
    'NoPropertyControl_Label
    '
    Me.NoPropertyControl_Label.Dock = System.Windows.Forms.DockStyle.Fill
    Me.NoPropertyControl_Label.Location = New System.Drawing.Point(0, 0)
    Me.NoPropertyControl_Label.Name = "NoPropertyControl_Label"
    Me.NoPropertyControl_Label.Size = New System.Drawing.Size(499, 233)
    Me.NoPropertyControl_Label.TabIndex = 0
    Me.NoPropertyControl_Label.Text = "Kein Objekt Ausgewählt"
    Me.NoPropertyControl_Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'TabPage_PropertyGrid
    '
    Me.TabPage_PropertyGrid.Controls.Add(Me.PropertyGrid_Default)
    Me.TabPage_PropertyGrid.Location = New System.Drawing.Point(4, 22)
    Me.TabPage_PropertyGrid.Name = "TabPage_PropertyGrid"
    Me.TabPage_PropertyGrid.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPage_PropertyGrid.Size = New System.Drawing.Size(505, 239)
    Me.TabPage_PropertyGrid.TabIndex = 1
    Me.TabPage_PropertyGrid.Text = "Expert"
    Me.TabPage_PropertyGrid.UseVisualStyleBackColor = True
    '
    'PropertyGrid_Default
    '
    Me.PropertyGrid_Default.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PropertyGrid_Default.Location = New System.Drawing.Point(3, 3)
    Me.PropertyGrid_Default.Name = "PropertyGrid_Default"
    Me.PropertyGrid_Default.Size = New System.Drawing.Size(499, 233)
    Me.PropertyGrid_Default.TabIndex = 0
    '
    'NodeText_Label
    '
    Me.NodeText_Label.BackColor = System.Drawing.Color.Transparent
    Me.NodeText_Label.Dock = System.Windows.Forms.DockStyle.Fill
    Me.NodeText_Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.NodeText_Label.Location = New System.Drawing.Point(32, 0)
    Me.NodeText_Label.Name = "NodeText_Label"
    Me.NodeText_Label.Size = New System.Drawing.Size(479, 30)
    Me.NodeText_Label.TabIndex = 18
    Me.NodeText_Label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'Image1_PictureBox
    '
    Me.Image1_PictureBox.BackColor = System.Drawing.Color.Transparent
    Me.Image1_PictureBox.Dock = System.Windows.Forms.DockStyle.Left
    Me.Image1_PictureBox.Image = Global.SyteTra.My.Resources.Resources.Information
    Me.Image1_PictureBox.Location = New System.Drawing.Point(0, 0)
    Me.Image1_PictureBox.Name = "Image1_PictureBox"
    Me.Image1_PictureBox.Padding = New System.Windows.Forms.Padding(6)
    Me.Image1_PictureBox.Size = New System.Drawing.Size(32, 30)
    Me.Image1_PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.Image1_PictureBox.TabIndex = 17
    Me.Image1_PictureBox.TabStop = False
    '
    'Panel_Head
    '
    Me.Panel_Head.BackColor = System.Drawing.Color.White
    Me.Panel_Head.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.Panel_Head.Controls.Add(Me.NodeText_Label)
    Me.Panel_Head.Controls.Add(Me.Image1_PictureBox)
    Me.Panel_Head.Dock = System.Windows.Forms.DockStyle.Top
    Me.Panel_Head.Location = New System.Drawing.Point(0, 0)
    Me.Panel_Head.Name = "Panel_Head"
    Me.Panel_Head.Size = New System.Drawing.Size(513, 32)
    Me.Panel_Head.TabIndex = 19
    '
    'ToolStrip1
    '
    Me.ToolStrip1.BackColor = System.Drawing.Color.Transparent
    Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
    Me.ToolStrip1.Location = New System.Drawing.Point(0, 297)
    Me.ToolStrip1.Name = "ToolStrip1"
    Me.ToolStrip1.Size = New System.Drawing.Size(513, 102)
    Me.ToolStrip1.Stretch = True
    Me.ToolStrip1.TabIndex = 1
    Me.ToolStrip1.Text = "ToolStrip1"
    '
    'PanelPropertyControl
    '
    Me.PanelPropertyControl.BackColor = System.Drawing.Color.Transparent
    Me.PanelPropertyControl.Controls.Add(Me.NoPropertyControl_Label)
    Me.PanelPropertyControl.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PanelPropertyControl.Location = New System.Drawing.Point(3, 3)
    Me.PanelPropertyControl.Name = "PanelPropertyControl"
    Me.PanelPropertyControl.Size = New System.Drawing.Size(499, 233)
    Me.PanelPropertyControl.TabIndex = 1
    '
    'Property_View
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.White
    Me.Controls.Add(Me.TabControl1)
    Me.Controls.Add(Me.ToolStrip1)
    Me.Controls.Add(Me.Panel_Head)
    Me.Name = "Property_View"
    Me.Size = New System.Drawing.Size(513, 399)
    Me.TabControl1.ResumeLayout(False)
    Me.TabPage_PropertyControl.ResumeLayout(False)
    Me.TabPage_PropertyGrid.ResumeLayout(False)
    CType(Me.Image1_PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
    Me.Panel_Head.ResumeLayout(False)
    Me.PanelPropertyControl.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
  Friend WithEvents TabPage_PropertyControl As System.Windows.Forms.TabPage
  Friend WithEvents TabPage_PropertyGrid As System.Windows.Forms.TabPage
  Friend WithEvents PropertyGrid_Default As System.Windows.Forms.PropertyGrid
  Friend WithEvents NoPropertyControl_Label As System.Windows.Forms.Label
  Friend WithEvents NodeText_Label As System.Windows.Forms.Label
  Friend WithEvents Image1_PictureBox As System.Windows.Forms.PictureBox
  Friend WithEvents Panel_Head As System.Windows.Forms.Panel
  Friend WithEvents ToolStrip1 As SyteTra.TS_ToolStrip
  Friend WithEvents TimerSelectNode As System.Windows.Forms.Timer
  Friend WithEvents PanelPropertyControl As System.Windows.Forms.Panel
End Class
End Namespace
