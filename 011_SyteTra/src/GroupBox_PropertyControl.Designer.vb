<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.ComponentModel.ToolboxItem(False)> _
Partial Class GroupBox_PropertyControl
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
        Dim EnabledLabel As System.Windows.Forms.Label
        Dim VisibleLabel As System.Windows.Forms.Label
        Dim TextLabel As System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.VisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.GroupBoxBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.EnabledCheckBox = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txt_Font = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pic_FontColor = New System.Windows.Forms.PictureBox()
        Me.pic_BackColor = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextTextBox = New System.Windows.Forms.TextBox()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.FontDialog1 = New System.Windows.Forms.FontDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        EnabledLabel = New System.Windows.Forms.Label()
        VisibleLabel = New System.Windows.Forms.Label()
        TextLabel = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.GroupBoxBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.pic_FontColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_BackColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'EnabledLabel
        '
        EnabledLabel.AutoSize = True
        EnabledLabel.Location = New System.Drawing.Point(5, 15)
        EnabledLabel.Name = "EnabledLabel"
        EnabledLabel.Size = New System.Drawing.Size(49, 13)
        EnabledLabel.TabIndex = 0
        EnabledLabel.Text = "Enabled:"
        '
        'VisibleLabel
        '
        VisibleLabel.AutoSize = True
        VisibleLabel.Location = New System.Drawing.Point(5, 35)
        VisibleLabel.Name = "VisibleLabel"
        VisibleLabel.Size = New System.Drawing.Size(40, 13)
        VisibleLabel.TabIndex = 2
        VisibleLabel.Text = "Visible:"
        '
        'TextLabel
        '
        TextLabel.AutoSize = True
        TextLabel.Location = New System.Drawing.Point(5, 6)
        TextLabel.Name = "TextLabel"
        TextLabel.Size = New System.Drawing.Size(69, 13)
        TextLabel.TabIndex = 3
        TextLabel.Text = "Beschriftung:"
        Me.ToolTip1.SetToolTip(TextLabel, "Text")
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(VisibleLabel)
        Me.GroupBox1.Controls.Add(Me.VisibleCheckBox)
        Me.GroupBox1.Controls.Add(EnabledLabel)
        Me.GroupBox1.Controls.Add(Me.EnabledCheckBox)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 102)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(286, 62)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Sonstiges"
        '
        'VisibleCheckBox
        '
        Me.VisibleCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.GroupBoxBindingSource, "Visible", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.VisibleCheckBox.Location = New System.Drawing.Point(80, 30)
        Me.VisibleCheckBox.Name = "VisibleCheckBox"
        Me.VisibleCheckBox.Size = New System.Drawing.Size(32, 24)
        Me.VisibleCheckBox.TabIndex = 3
        Me.VisibleCheckBox.UseVisualStyleBackColor = True
        '
        'GroupBoxBindingSource
        '
        Me.GroupBoxBindingSource.DataSource = GetType(System.Windows.Forms.GroupBox)
        '
        'EnabledCheckBox
        '
        Me.EnabledCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.GroupBoxBindingSource, "Enabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.EnabledCheckBox.Location = New System.Drawing.Point(80, 10)
        Me.EnabledCheckBox.Name = "EnabledCheckBox"
        Me.EnabledCheckBox.Size = New System.Drawing.Size(32, 24)
        Me.EnabledCheckBox.TabIndex = 1
        Me.EnabledCheckBox.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.txt_Font)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.pic_FontColor)
        Me.GroupBox2.Controls.Add(Me.pic_BackColor)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 29)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(286, 69)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Formatierung"
        '
        'txt_Font
        '
        Me.txt_Font.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_Font.Location = New System.Drawing.Point(118, 15)
        Me.txt_Font.Name = "txt_Font"
        Me.txt_Font.ReadOnly = True
        Me.txt_Font.Size = New System.Drawing.Size(160, 20)
        Me.txt_Font.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.txt_Font, "HeadFont")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Schriftart:"
        '
        'pic_FontColor
        '
        Me.pic_FontColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_FontColor.DataBindings.Add(New System.Windows.Forms.Binding("BackColor", Me.GroupBoxBindingSource, "ForeColor", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.pic_FontColor.Location = New System.Drawing.Point(87, 15)
        Me.pic_FontColor.Name = "pic_FontColor"
        Me.pic_FontColor.Size = New System.Drawing.Size(25, 20)
        Me.pic_FontColor.TabIndex = 7
        Me.pic_FontColor.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pic_FontColor, "HeadForeColor")
        '
        'pic_BackColor
        '
        Me.pic_BackColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_BackColor.DataBindings.Add(New System.Windows.Forms.Binding("BackColor", Me.GroupBoxBindingSource, "BackColor", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.pic_BackColor.Location = New System.Drawing.Point(87, 39)
        Me.pic_BackColor.Name = "pic_BackColor"
        Me.pic_BackColor.Size = New System.Drawing.Size(51, 20)
        Me.pic_BackColor.TabIndex = 5
        Me.pic_BackColor.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pic_BackColor, "BackColor")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Hintergrund:"
        '
        'TextTextBox
        '
        Me.TextTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.GroupBoxBindingSource, "Text", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TextTextBox.Location = New System.Drawing.Point(78, 3)
        Me.TextTextBox.Name = "TextTextBox"
        Me.TextTextBox.Size = New System.Drawing.Size(203, 20)
        Me.TextTextBox.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.TextTextBox, "Text")
        '
        'GroupBox_PropertyControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(TextLabel)
        Me.Controls.Add(Me.TextTextBox)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "GroupBox_PropertyControl"
        Me.Size = New System.Drawing.Size(298, 173)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.GroupBoxBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.pic_FontColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_BackColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents VisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents EnabledCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txt_Font As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents pic_FontColor As System.Windows.Forms.PictureBox
    Friend WithEvents pic_BackColor As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBoxBindingSource As System.Windows.Forms.BindingSource

End Class
