<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_ColorSelect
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
        Me.Color_TextBox = New System.Windows.Forms.TextBox
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.Select_ToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Color_TextBox
        '
        Me.Color_TextBox.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Color_TextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Color_TextBox.Location = New System.Drawing.Point(0, 0)
        Me.Color_TextBox.Name = "Color_TextBox"
        Me.Color_TextBox.ReadOnly = True
        Me.Color_TextBox.Size = New System.Drawing.Size(126, 20)
        Me.Color_TextBox.TabIndex = 6
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Right
        Me.ToolStrip1.GripMargin = New System.Windows.Forms.Padding(0)
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Select_ToolStripButton})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip1.Location = New System.Drawing.Point(126, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(24, 22)
        Me.ToolStrip1.TabIndex = 7
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'Select_ToolStripButton
        '
        Me.Select_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Select_ToolStripButton.Image = My.Resources.Resources.icon_16x16_runter
        Me.Select_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Select_ToolStripButton.Name = "Select_ToolStripButton"
        Me.Select_ToolStripButton.Size = New System.Drawing.Size(23, 20)
        Me.Select_ToolStripButton.Text = "ToolStripButton1"
        '
        'TS_ColorSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.Color_TextBox)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "TS_ColorSelect"
        Me.Size = New System.Drawing.Size(150, 22)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Color_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents Select_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog

End Class
