Namespace Tree
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Detail_View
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
        Me.components = New System.ComponentModel.Container
        Me.NodeText_Label = New System.Windows.Forms.Label
        Me.Image1_PictureBox = New System.Windows.Forms.PictureBox
        Me.Panel_Head = New System.Windows.Forms.Panel
        Me.ToolStrip1 = New TS_ToolStrip
        Me.Panel_View = New System.Windows.Forms.Panel
        Me.TimerSelectNode = New System.Windows.Forms.Timer(Me.components)
        CType(Me.Image1_PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel_Head.SuspendLayout()
        Me.SuspendLayout()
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
        Me.Image1_PictureBox.Image = My.Resources.Resources.Information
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
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 378)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(513, 21)
        Me.ToolStrip1.Stretch = True
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        Me.ToolStrip1.Visible = False
        '
        'Panel_View
        '
        Me.Panel_View.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_View.Location = New System.Drawing.Point(0, 32)
        Me.Panel_View.Name = "Panel_View"
        Me.Panel_View.Size = New System.Drawing.Size(513, 367)
        Me.Panel_View.TabIndex = 20
        '
        'Detail_View
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.Panel_View)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.Panel_Head)
        Me.Name = "Detail_View"
        Me.Size = New System.Drawing.Size(513, 399)
        CType(Me.Image1_PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel_Head.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NodeText_Label As System.Windows.Forms.Label
    Friend WithEvents Image1_PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents Panel_Head As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip1 As TS_ToolStrip
    Friend WithEvents Panel_View As System.Windows.Forms.Panel
    Friend WithEvents TimerSelectNode As System.Windows.Forms.Timer
End Class
End Namespace
