<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.ComponentModel.ToolboxItem(False)> _
Partial Class Button_PropertyControl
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
        Dim TabIndexLabel As System.Windows.Forms.Label
        Me.EnabledCheckBox = New System.Windows.Forms.CheckBox()
        Me.ButtonBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.VisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.FontDialog1 = New System.Windows.Forms.FontDialog()
        Me.pic_BGColor = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pic_ForeColor = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextTextBox = New System.Windows.Forms.TextBox()
        Me.TabIndexTextBox = New System.Windows.Forms.TextBox()
        EnabledLabel = New System.Windows.Forms.Label()
        VisibleLabel = New System.Windows.Forms.Label()
        TextLabel = New System.Windows.Forms.Label()
        TabIndexLabel = New System.Windows.Forms.Label()
        CType(Me.ButtonBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_BGColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_ForeColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'EnabledLabel
        '
        EnabledLabel.AutoSize = True
        EnabledLabel.Location = New System.Drawing.Point(8, 166)
        EnabledLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        EnabledLabel.Name = "EnabledLabel"
        EnabledLabel.Size = New System.Drawing.Size(72, 20)
        EnabledLabel.TabIndex = 20
        EnabledLabel.Text = "Enabled:"
        '
        'VisibleLabel
        '
        VisibleLabel.AutoSize = True
        VisibleLabel.Location = New System.Drawing.Point(8, 135)
        VisibleLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        VisibleLabel.Name = "VisibleLabel"
        VisibleLabel.Size = New System.Drawing.Size(59, 20)
        VisibleLabel.TabIndex = 18
        VisibleLabel.Text = "Visible:"
        '
        'TextLabel
        '
        TextLabel.AutoSize = True
        TextLabel.Location = New System.Drawing.Point(8, 15)
        TextLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        TextLabel.Name = "TextLabel"
        TextLabel.Size = New System.Drawing.Size(43, 20)
        TextLabel.TabIndex = 29
        TextLabel.Text = "Text:"
        '
        'EnabledCheckBox
        '
        Me.EnabledCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ButtonBindingSource, "Enabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.EnabledCheckBox.Location = New System.Drawing.Point(114, 158)
        Me.EnabledCheckBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.EnabledCheckBox.Name = "EnabledCheckBox"
        Me.EnabledCheckBox.Size = New System.Drawing.Size(32, 37)
        Me.EnabledCheckBox.TabIndex = 21
        Me.EnabledCheckBox.UseVisualStyleBackColor = True
        '
        'ButtonBindingSource
        '
        Me.ButtonBindingSource.DataSource = GetType(System.Windows.Forms.Button)
        '
        'VisibleCheckBox
        '
        Me.VisibleCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.ButtonBindingSource, "Visible", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.VisibleCheckBox.Location = New System.Drawing.Point(114, 128)
        Me.VisibleCheckBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.VisibleCheckBox.Name = "VisibleCheckBox"
        Me.VisibleCheckBox.Size = New System.Drawing.Size(32, 37)
        Me.VisibleCheckBox.TabIndex = 19
        Me.VisibleCheckBox.UseVisualStyleBackColor = True
        '
        'ColorDialog1
        '
        Me.ColorDialog1.FullOpen = True
        '
        'pic_BGColor
        '
        Me.pic_BGColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_BGColor.DataBindings.Add(New System.Windows.Forms.Binding("BackColor", Me.ButtonBindingSource, "BackColor", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.pic_BGColor.Location = New System.Drawing.Point(114, 45)
        Me.pic_BGColor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pic_BGColor.Name = "pic_BGColor"
        Me.pic_BGColor.Size = New System.Drawing.Size(42, 30)
        Me.pic_BGColor.TabIndex = 24
        Me.pic_BGColor.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 51)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(98, 20)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Buttonfarbe:"
        '
        'pic_ForeColor
        '
        Me.pic_ForeColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_ForeColor.DataBindings.Add(New System.Windows.Forms.Binding("BackColor", Me.ButtonBindingSource, "ForeColor", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.pic_ForeColor.Location = New System.Drawing.Point(114, 85)
        Me.pic_ForeColor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pic_ForeColor.Name = "pic_ForeColor"
        Me.pic_ForeColor.Size = New System.Drawing.Size(42, 30)
        Me.pic_ForeColor.TabIndex = 27
        Me.pic_ForeColor.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 89)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 20)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Font:"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(164, 85)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(166, 26)
        Me.TextBox1.TabIndex = 29
        '
        'TextTextBox
        '
        Me.TextTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ButtonBindingSource, "Text", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TextTextBox.Location = New System.Drawing.Point(114, 11)
        Me.TextTextBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextTextBox.Name = "TextTextBox"
        Me.TextTextBox.Size = New System.Drawing.Size(216, 26)
        Me.TextTextBox.TabIndex = 30
        '
        'TabIndexLabel
        '
        TabIndexLabel.AutoSize = True
        TabIndexLabel.Location = New System.Drawing.Point(151, 163)
        TabIndexLabel.Name = "TabIndexLabel"
        TabIndexLabel.Size = New System.Drawing.Size(83, 20)
        TabIndexLabel.TabIndex = 36
        TabIndexLabel.Text = "Tab Index:"
        '
        'TabIndexTextBox
        '
        Me.TabIndexTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ButtonBindingSource, "TabIndex", True))
        Me.TabIndexTextBox.Location = New System.Drawing.Point(240, 160)
        Me.TabIndexTextBox.Name = "TabIndexTextBox"
        Me.TabIndexTextBox.Size = New System.Drawing.Size(62, 26)
        Me.TabIndexTextBox.TabIndex = 35
        '
        'Button_PropertyControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(TabIndexLabel)
        Me.Controls.Add(Me.TabIndexTextBox)
        Me.Controls.Add(TextLabel)
        Me.Controls.Add(Me.TextTextBox)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.pic_ForeColor)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pic_BGColor)
        Me.Controls.Add(EnabledLabel)
        Me.Controls.Add(Me.EnabledCheckBox)
        Me.Controls.Add(VisibleLabel)
        Me.Controls.Add(Me.VisibleCheckBox)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "Button_PropertyControl"
        Me.Size = New System.Drawing.Size(348, 226)
        CType(Me.ButtonBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_BGColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_ForeColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents EnabledCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents VisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents pic_BGColor As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pic_ForeColor As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TabIndexTextBox As System.Windows.Forms.TextBox
End Class
