<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_ValueSplitPanel_PropertyControl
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
        Dim Label2 As System.Windows.Forms.Label
        Dim IconPathLabel As System.Windows.Forms.Label
        Dim TextLabel As System.Windows.Forms.Label
        Dim LabelHeightLabel As System.Windows.Forms.Label
        Dim Label7 As System.Windows.Forms.Label
        Dim TabIndexLabel As System.Windows.Forms.Label
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.FontDialog1 = New System.Windows.Forms.FontDialog
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.pic_valBGColor = New System.Windows.Forms.PictureBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.pic_valForeColor = New System.Windows.Forms.PictureBox
        Me.txt_valFont = New System.Windows.Forms.TextBox
        Me.txt_valText = New System.Windows.Forms.TextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.VisibleLabel = New System.Windows.Forms.Label
        Me.VisibleCheckBox = New System.Windows.Forms.CheckBox
        Me.EnabledLabel = New System.Windows.Forms.Label
        Me.EnabledCheckBox = New System.Windows.Forms.CheckBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.IconPathTextBox = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnLoadIcon = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.pic_lblBGColor = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.pic_lblForeColor = New System.Windows.Forms.PictureBox
        Me.txt_lblFont = New System.Windows.Forms.TextBox
        Me.txt_lblText = New System.Windows.Forms.TextBox
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown
        Me.TSValueSplitPanelBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TabIndexTextBox = New System.Windows.Forms.TextBox
        Label2 = New System.Windows.Forms.Label
        IconPathLabel = New System.Windows.Forms.Label
        TextLabel = New System.Windows.Forms.Label
        LabelHeightLabel = New System.Windows.Forms.Label
        Label7 = New System.Windows.Forms.Label
        TabIndexLabel = New System.Windows.Forms.Label
        Me.GroupBox2.SuspendLayout()
        CType(Me.pic_valBGColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_valForeColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pic_lblBGColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_lblForeColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TSValueSplitPanelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(10, 100)
        Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(43, 20)
        Label2.TabIndex = 42
        Label2.Text = "Text:"
        '
        'IconPathLabel
        '
        IconPathLabel.AutoSize = True
        IconPathLabel.Location = New System.Drawing.Point(10, 31)
        IconPathLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        IconPathLabel.Name = "IconPathLabel"
        IconPathLabel.Size = New System.Drawing.Size(83, 20)
        IconPathLabel.TabIndex = 37
        IconPathLabel.Text = "Dateipfad:"
        '
        'TextLabel
        '
        TextLabel.AutoSize = True
        TextLabel.Location = New System.Drawing.Point(10, 103)
        TextLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        TextLabel.Name = "TextLabel"
        TextLabel.Size = New System.Drawing.Size(43, 20)
        TextLabel.TabIndex = 35
        TextLabel.Text = "Text:"
        '
        'LabelHeightLabel
        '
        LabelHeightLabel.AutoSize = True
        LabelHeightLabel.Location = New System.Drawing.Point(10, 143)
        LabelHeightLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        LabelHeightLabel.Name = "LabelHeightLabel"
        LabelHeightLabel.Size = New System.Drawing.Size(52, 20)
        LabelHeightLabel.TabIndex = 36
        LabelHeightLabel.Text = "Höhe:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox2.Controls.Add(Label7)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown2)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.pic_valBGColor)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.pic_valForeColor)
        Me.GroupBox2.Controls.Add(Me.txt_valFont)
        Me.GroupBox2.Controls.Add(Label2)
        Me.GroupBox2.Controls.Add(Me.txt_valText)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(502, 163)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Value"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 25)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(97, 20)
        Me.Label5.TabIndex = 38
        Me.Label5.Text = "Hintergrund:"
        '
        'pic_valBGColor
        '
        Me.pic_valBGColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_valBGColor.DataBindings.Add(New System.Windows.Forms.Binding("Image", Me.TSValueSplitPanelBindingSource, "ValueBackColor", True))
        Me.pic_valBGColor.Location = New System.Drawing.Point(110, 18)
        Me.pic_valBGColor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pic_valBGColor.Name = "pic_valBGColor"
        Me.pic_valBGColor.Size = New System.Drawing.Size(44, 30)
        Me.pic_valBGColor.TabIndex = 37
        Me.pic_valBGColor.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 60)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(46, 20)
        Me.Label4.TabIndex = 40
        Me.Label4.Text = "Font:"
        '
        'pic_valForeColor
        '
        Me.pic_valForeColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_valForeColor.DataBindings.Add(New System.Windows.Forms.Binding("Image", Me.TSValueSplitPanelBindingSource, "ValueForeColor", True))
        Me.pic_valForeColor.Location = New System.Drawing.Point(110, 55)
        Me.pic_valForeColor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pic_valForeColor.Name = "pic_valForeColor"
        Me.pic_valForeColor.Size = New System.Drawing.Size(44, 30)
        Me.pic_valForeColor.TabIndex = 39
        Me.pic_valForeColor.TabStop = False
        '
        'txt_valFont
        '
        Me.txt_valFont.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_valFont.Location = New System.Drawing.Point(162, 55)
        Me.txt_valFont.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txt_valFont.Name = "txt_valFont"
        Me.txt_valFont.ReadOnly = True
        Me.txt_valFont.Size = New System.Drawing.Size(330, 26)
        Me.txt_valFont.TabIndex = 0
        '
        'txt_valText
        '
        Me.txt_valText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_valText.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TSValueSplitPanelBindingSource, "ValueText_ToCalculate", True))
        Me.txt_valText.Location = New System.Drawing.Point(110, 95)
        Me.txt_valText.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txt_valText.Name = "txt_valText"
        Me.txt_valText.Size = New System.Drawing.Size(382, 26)
        Me.txt_valText.TabIndex = 1
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox3.Controls.Add(TabIndexLabel)
        Me.GroupBox3.Controls.Add(Me.TabIndexTextBox)
        Me.GroupBox3.Controls.Add(Me.VisibleLabel)
        Me.GroupBox3.Controls.Add(Me.VisibleCheckBox)
        Me.GroupBox3.Controls.Add(Me.EnabledLabel)
        Me.GroupBox3.Controls.Add(Me.EnabledCheckBox)
        Me.GroupBox3.Location = New System.Drawing.Point(0, 485)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Size = New System.Drawing.Size(502, 114)
        Me.GroupBox3.TabIndex = 33
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Allgemein"
        '
        'VisibleLabel
        '
        Me.VisibleLabel.AutoSize = True
        Me.VisibleLabel.Location = New System.Drawing.Point(10, 34)
        Me.VisibleLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.VisibleLabel.Name = "VisibleLabel"
        Me.VisibleLabel.Size = New System.Drawing.Size(59, 20)
        Me.VisibleLabel.TabIndex = 31
        Me.VisibleLabel.Text = "Visible:"
        '
        'VisibleCheckBox
        '
        Me.VisibleCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.TSValueSplitPanelBindingSource, "Visible", True))
        Me.VisibleCheckBox.Location = New System.Drawing.Point(110, 26)
        Me.VisibleCheckBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.VisibleCheckBox.Name = "VisibleCheckBox"
        Me.VisibleCheckBox.Size = New System.Drawing.Size(32, 37)
        Me.VisibleCheckBox.TabIndex = 0
        Me.VisibleCheckBox.UseVisualStyleBackColor = True
        '
        'EnabledLabel
        '
        Me.EnabledLabel.AutoSize = True
        Me.EnabledLabel.Location = New System.Drawing.Point(10, 65)
        Me.EnabledLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.EnabledLabel.Name = "EnabledLabel"
        Me.EnabledLabel.Size = New System.Drawing.Size(72, 20)
        Me.EnabledLabel.TabIndex = 33
        Me.EnabledLabel.Text = "Enabled:"
        '
        'EnabledCheckBox
        '
        Me.EnabledCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.TSValueSplitPanelBindingSource, "Enabled", True))
        Me.EnabledCheckBox.Location = New System.Drawing.Point(110, 57)
        Me.EnabledCheckBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.EnabledCheckBox.Name = "EnabledCheckBox"
        Me.EnabledCheckBox.Size = New System.Drawing.Size(32, 37)
        Me.EnabledCheckBox.TabIndex = 1
        Me.EnabledCheckBox.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(IconPathLabel)
        Me.GroupBox4.Controls.Add(Me.IconPathTextBox)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.btnLoadIcon)
        Me.GroupBox4.Location = New System.Drawing.Point(0, 352)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox4.Size = New System.Drawing.Size(502, 131)
        Me.GroupBox4.TabIndex = 34
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Icon"
        '
        'IconPathTextBox
        '
        Me.IconPathTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconPathTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TSValueSplitPanelBindingSource, "IconPath_ToCalculate", True))
        Me.IconPathTextBox.Location = New System.Drawing.Point(104, 26)
        Me.IconPathTextBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.IconPathTextBox.Name = "IconPathTextBox"
        Me.IconPathTextBox.Size = New System.Drawing.Size(386, 26)
        Me.IconPathTextBox.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 86)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 20)
        Me.Label6.TabIndex = 39
        Me.Label6.Text = "oder:"
        '
        'btnLoadIcon
        '
        Me.btnLoadIcon.Location = New System.Drawing.Point(105, 69)
        Me.btnLoadIcon.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnLoadIcon.Name = "btnLoadIcon"
        Me.btnLoadIcon.Size = New System.Drawing.Size(124, 52)
        Me.btnLoadIcon.TabIndex = 1
        Me.btnLoadIcon.Text = "Datei laden"
        Me.btnLoadIcon.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.pic_lblBGColor)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.pic_lblForeColor)
        Me.GroupBox1.Controls.Add(Me.txt_lblFont)
        Me.GroupBox1.Controls.Add(TextLabel)
        Me.GroupBox1.Controls.Add(Me.txt_lblText)
        Me.GroupBox1.Controls.Add(LabelHeightLabel)
        Me.GroupBox1.Controls.Add(Me.NumericUpDown1)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 166)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(502, 183)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Label"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 28)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 20)
        Me.Label1.TabIndex = 31
        Me.Label1.Text = "Hintergrund:"
        '
        'pic_lblBGColor
        '
        Me.pic_lblBGColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_lblBGColor.DataBindings.Add(New System.Windows.Forms.Binding("Image", Me.TSValueSplitPanelBindingSource, "LabelBackColor", True))
        Me.pic_lblBGColor.Location = New System.Drawing.Point(110, 23)
        Me.pic_lblBGColor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pic_lblBGColor.Name = "pic_lblBGColor"
        Me.pic_lblBGColor.Size = New System.Drawing.Size(44, 30)
        Me.pic_lblBGColor.TabIndex = 30
        Me.pic_lblBGColor.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 65)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 20)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Font:"
        '
        'pic_lblForeColor
        '
        Me.pic_lblForeColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_lblForeColor.DataBindings.Add(New System.Windows.Forms.Binding("Image", Me.TSValueSplitPanelBindingSource, "LabelForeColor", True))
        Me.pic_lblForeColor.Location = New System.Drawing.Point(110, 60)
        Me.pic_lblForeColor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pic_lblForeColor.Name = "pic_lblForeColor"
        Me.pic_lblForeColor.Size = New System.Drawing.Size(44, 30)
        Me.pic_lblForeColor.TabIndex = 32
        Me.pic_lblForeColor.TabStop = False
        '
        'txt_lblFont
        '
        Me.txt_lblFont.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_lblFont.Location = New System.Drawing.Point(162, 60)
        Me.txt_lblFont.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txt_lblFont.Name = "txt_lblFont"
        Me.txt_lblFont.ReadOnly = True
        Me.txt_lblFont.Size = New System.Drawing.Size(330, 26)
        Me.txt_lblFont.TabIndex = 0
        '
        'txt_lblText
        '
        Me.txt_lblText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_lblText.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TSValueSplitPanelBindingSource, "LabelText_ToCalculate", True))
        Me.txt_lblText.Location = New System.Drawing.Point(110, 98)
        Me.txt_lblText.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txt_lblText.Name = "txt_lblText"
        Me.txt_lblText.Size = New System.Drawing.Size(382, 26)
        Me.txt_lblText.TabIndex = 1
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.DataBindings.Add(New System.Windows.Forms.Binding("Value", Me.TSValueSplitPanelBindingSource, "LabelHeight", True))
        Me.NumericUpDown1.Location = New System.Drawing.Point(110, 140)
        Me.NumericUpDown1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(102, 26)
        Me.NumericUpDown1.TabIndex = 2
        Me.NumericUpDown1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Label7.AutoSize = True
        Label7.Location = New System.Drawing.Point(9, 130)
        Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label7.Name = "Label7"
        Label7.Size = New System.Drawing.Size(73, 20)
        Label7.TabIndex = 44
        Label7.Text = "Abstand:"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.DataBindings.Add(New System.Windows.Forms.Binding("Value", Me.TSValueSplitPanelBindingSource, "ValuePadding", True))
        Me.NumericUpDown2.Location = New System.Drawing.Point(109, 127)
        Me.NumericUpDown2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(102, 26)
        Me.NumericUpDown2.TabIndex = 2
        Me.NumericUpDown2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TSValueSplitPanelBindingSource
        '
        Me.TSValueSplitPanelBindingSource.DataSource = GetType(SyteTra.TS_ValueSplitPanel)
        '
        'TabIndexLabel
        '
        TabIndexLabel.AutoSize = True
        TabIndexLabel.Location = New System.Drawing.Point(160, 65)
        TabIndexLabel.Name = "TabIndexLabel"
        TabIndexLabel.Size = New System.Drawing.Size(83, 20)
        TabIndexLabel.TabIndex = 34
        TabIndexLabel.Text = "Tab Index:"
        '
        'TabIndexTextBox
        '
        Me.TabIndexTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TSValueSplitPanelBindingSource, "TabIndex", True))
        Me.TabIndexTextBox.Location = New System.Drawing.Point(249, 62)
        Me.TabIndexTextBox.Name = "TabIndexTextBox"
        Me.TabIndexTextBox.Size = New System.Drawing.Size(62, 26)
        Me.TabIndexTextBox.TabIndex = 2
        '
        'TS_ValueSplitPanel_PropertyControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "TS_ValueSplitPanel_PropertyControl"
        Me.Size = New System.Drawing.Size(502, 599)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.pic_valBGColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_valForeColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pic_lblBGColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_lblForeColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TSValueSplitPanelBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txt_valText As System.Windows.Forms.TextBox
    Friend WithEvents txt_valFont As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pic_valForeColor As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents pic_valBGColor As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents EnabledLabel As System.Windows.Forms.Label
    Friend WithEvents EnabledCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents VisibleLabel As System.Windows.Forms.Label
    Friend WithEvents VisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TSValueSplitPanelBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents IconPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnLoadIcon As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pic_lblBGColor As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents pic_lblForeColor As System.Windows.Forms.PictureBox
    Friend WithEvents txt_lblFont As System.Windows.Forms.TextBox
    Friend WithEvents txt_lblText As System.Windows.Forms.TextBox
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents TabIndexTextBox As System.Windows.Forms.TextBox
End Class
