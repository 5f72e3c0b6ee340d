<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_Button_PropertyControl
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
        Dim FunctionnameLabel As System.Windows.Forms.Label
        Dim EnabledLabel As System.Windows.Forms.Label
        Dim VisibleLabel As System.Windows.Forms.Label
        Dim TextLabel As System.Windows.Forms.Label
        Dim ClickOnceLabel As System.Windows.Forms.Label
        Dim TabIndexLabel As System.Windows.Forms.Label
        Me.EnabledCheckBox = New System.Windows.Forms.CheckBox()
        Me.TS_ButtonBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.VisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.TextTextBox = New System.Windows.Forms.TextBox()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.FontDialog1 = New System.Windows.Forms.FontDialog()
        Me.pic_BGColor = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pic_ForeColor = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.icbo_Action = New SyteTra.TS_IconComboBox()
        Me.cbo_ClickOnce = New System.Windows.Forms.ComboBox()
        Me.TabIndexTextBox = New System.Windows.Forms.TextBox()
        FunctionnameLabel = New System.Windows.Forms.Label()
        EnabledLabel = New System.Windows.Forms.Label()
        VisibleLabel = New System.Windows.Forms.Label()
        TextLabel = New System.Windows.Forms.Label()
        ClickOnceLabel = New System.Windows.Forms.Label()
        TabIndexLabel = New System.Windows.Forms.Label()
        CType(Me.TS_ButtonBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_BGColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_ForeColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FunctionnameLabel
        '
        FunctionnameLabel.AutoSize = True
        FunctionnameLabel.Location = New System.Drawing.Point(8, 65)
        FunctionnameLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        FunctionnameLabel.Name = "FunctionnameLabel"
        FunctionnameLabel.Size = New System.Drawing.Size(105, 20)
        FunctionnameLabel.TabIndex = 22
        FunctionnameLabel.Text = "Verknüpfung:"
        '
        'EnabledLabel
        '
        EnabledLabel.AutoSize = True
        EnabledLabel.Location = New System.Drawing.Point(8, 249)
        EnabledLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        EnabledLabel.Name = "EnabledLabel"
        EnabledLabel.Size = New System.Drawing.Size(72, 20)
        EnabledLabel.TabIndex = 20
        EnabledLabel.Text = "Enabled:"
        '
        'VisibleLabel
        '
        VisibleLabel.AutoSize = True
        VisibleLabel.Location = New System.Drawing.Point(8, 218)
        VisibleLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        VisibleLabel.Name = "VisibleLabel"
        VisibleLabel.Size = New System.Drawing.Size(59, 20)
        VisibleLabel.TabIndex = 18
        VisibleLabel.Text = "Visible:"
        '
        'TextLabel
        '
        TextLabel.AutoSize = True
        TextLabel.Location = New System.Drawing.Point(8, 25)
        TextLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        TextLabel.Name = "TextLabel"
        TextLabel.Size = New System.Drawing.Size(87, 20)
        TextLabel.TabIndex = 16
        TextLabel.Text = "Buttontext:"
        '
        'ClickOnceLabel
        '
        ClickOnceLabel.AutoSize = True
        ClickOnceLabel.Location = New System.Drawing.Point(10, 102)
        ClickOnceLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        ClickOnceLabel.Name = "ClickOnceLabel"
        ClickOnceLabel.Size = New System.Drawing.Size(88, 20)
        ClickOnceLabel.TabIndex = 30
        ClickOnceLabel.Text = "Click Once:"
        '
        'EnabledCheckBox
        '
        Me.EnabledCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.TS_ButtonBindingSource, "Enabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.EnabledCheckBox.Location = New System.Drawing.Point(114, 242)
        Me.EnabledCheckBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.EnabledCheckBox.Name = "EnabledCheckBox"
        Me.EnabledCheckBox.Size = New System.Drawing.Size(32, 37)
        Me.EnabledCheckBox.TabIndex = 21
        Me.EnabledCheckBox.UseVisualStyleBackColor = True
        '
        'TS_ButtonBindingSource
        '
        Me.TS_ButtonBindingSource.DataSource = GetType(SyteTra.TS_Button)
        '
        'VisibleCheckBox
        '
        Me.VisibleCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.TS_ButtonBindingSource, "Visible", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.VisibleCheckBox.Location = New System.Drawing.Point(114, 211)
        Me.VisibleCheckBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.VisibleCheckBox.Name = "VisibleCheckBox"
        Me.VisibleCheckBox.Size = New System.Drawing.Size(32, 37)
        Me.VisibleCheckBox.TabIndex = 19
        Me.VisibleCheckBox.UseVisualStyleBackColor = True
        '
        'TextTextBox
        '
        Me.TextTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TS_ButtonBindingSource, "Text", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TextTextBox.Location = New System.Drawing.Point(114, 20)
        Me.TextTextBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextTextBox.Name = "TextTextBox"
        Me.TextTextBox.Size = New System.Drawing.Size(226, 26)
        Me.TextTextBox.TabIndex = 17
        '
        'pic_BGColor
        '
        Me.pic_BGColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_BGColor.DataBindings.Add(New System.Windows.Forms.Binding("BackColor", Me.TS_ButtonBindingSource, "BackColor", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.pic_BGColor.Location = New System.Drawing.Point(114, 137)
        Me.pic_BGColor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pic_BGColor.Name = "pic_BGColor"
        Me.pic_BGColor.Size = New System.Drawing.Size(42, 30)
        Me.pic_BGColor.TabIndex = 24
        Me.pic_BGColor.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 143)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(98, 20)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Buttonfarbe:"
        '
        'pic_ForeColor
        '
        Me.pic_ForeColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_ForeColor.DataBindings.Add(New System.Windows.Forms.Binding("BackColor", Me.TS_ButtonBindingSource, "ForeColor", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.pic_ForeColor.Location = New System.Drawing.Point(114, 177)
        Me.pic_ForeColor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pic_ForeColor.Name = "pic_ForeColor"
        Me.pic_ForeColor.Size = New System.Drawing.Size(42, 30)
        Me.pic_ForeColor.TabIndex = 27
        Me.pic_ForeColor.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 182)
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
        Me.TextBox1.Location = New System.Drawing.Point(164, 177)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(176, 26)
        Me.TextBox1.TabIndex = 29
        '
        'icbo_Action
        '
        Me.icbo_Action.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.icbo_Action.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TS_ButtonBindingSource, "Functionname", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.icbo_Action.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.icbo_Action.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.icbo_Action.FormattingEnabled = True
        Me.icbo_Action.Location = New System.Drawing.Point(114, 60)
        Me.icbo_Action.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.icbo_Action.Name = "icbo_Action"
        Me.icbo_Action.SelectedItem = Nothing
        Me.icbo_Action.Size = New System.Drawing.Size(226, 27)
        Me.icbo_Action.TabIndex = 30
        Me.icbo_Action.ToolTipText = ""
        '
        'cbo_ClickOnce
        '
        Me.cbo_ClickOnce.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbo_ClickOnce.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TS_ButtonBindingSource, "ClickOnce", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbo_ClickOnce.FormattingEnabled = True
        Me.cbo_ClickOnce.Location = New System.Drawing.Point(114, 97)
        Me.cbo_ClickOnce.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cbo_ClickOnce.Name = "cbo_ClickOnce"
        Me.cbo_ClickOnce.Size = New System.Drawing.Size(226, 28)
        Me.cbo_ClickOnce.TabIndex = 31
        '
        'TabIndexLabel
        '
        TabIndexLabel.AutoSize = True
        TabIndexLabel.Location = New System.Drawing.Point(164, 249)
        TabIndexLabel.Name = "TabIndexLabel"
        TabIndexLabel.Size = New System.Drawing.Size(83, 20)
        TabIndexLabel.TabIndex = 36
        TabIndexLabel.Text = "Tab Index:"
        '
        'TabIndexTextBox
        '
        Me.TabIndexTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TS_ButtonBindingSource, "TabIndex", True))
        Me.TabIndexTextBox.Location = New System.Drawing.Point(253, 246)
        Me.TabIndexTextBox.Name = "TabIndexTextBox"
        Me.TabIndexTextBox.Size = New System.Drawing.Size(62, 26)
        Me.TabIndexTextBox.TabIndex = 35
        '
        'TS_Button_PropertyControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(TabIndexLabel)
        Me.Controls.Add(Me.TabIndexTextBox)
        Me.Controls.Add(ClickOnceLabel)
        Me.Controls.Add(Me.cbo_ClickOnce)
        Me.Controls.Add(Me.icbo_Action)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.pic_ForeColor)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pic_BGColor)
        Me.Controls.Add(FunctionnameLabel)
        Me.Controls.Add(EnabledLabel)
        Me.Controls.Add(Me.EnabledCheckBox)
        Me.Controls.Add(VisibleLabel)
        Me.Controls.Add(Me.VisibleCheckBox)
        Me.Controls.Add(TextLabel)
        Me.Controls.Add(Me.TextTextBox)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "TS_Button_PropertyControl"
        Me.Size = New System.Drawing.Size(357, 295)
        CType(Me.TS_ButtonBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_BGColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_ForeColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TS_ButtonBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents EnabledCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents VisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TextTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents pic_BGColor As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pic_ForeColor As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents icbo_Action As SyteTra.TS_IconComboBox
    Friend WithEvents cbo_ClickOnce As System.Windows.Forms.ComboBox
    Friend WithEvents TabIndexTextBox As System.Windows.Forms.TextBox
End Class
