<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.ComponentModel.ToolboxItem(False)> _
Partial Class TS_GroupPanel_PropertyControl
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
        Dim BorderStyleLabel As System.Windows.Forms.Label
        Dim BorderWidthLabel As System.Windows.Forms.Label
        Dim AutoScrollLabel As System.Windows.Forms.Label
        Dim DockLabel As System.Windows.Forms.Label
        Dim AnchorLabel As System.Windows.Forms.Label
        Dim TextToCalculateLabel As System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.AnchorListBox = New System.Windows.Forms.ListBox()
        Me.cboDock = New System.Windows.Forms.ComboBox()
        Me.AutoScrollCheckBox = New System.Windows.Forms.CheckBox()
        Me.VisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.EnabledCheckBox = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Pic_ColorRight = New System.Windows.Forms.PictureBox()
        Me.Pic_ColorLeft = New System.Windows.Forms.PictureBox()
        Me.txt_Font = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pic_FontColor = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pic_BackColor = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BorderWidthTextBox = New System.Windows.Forms.TextBox()
        Me.cboBorderStyle = New System.Windows.Forms.ComboBox()
        Me.TextTextBox = New System.Windows.Forms.TextBox()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.FontDialog1 = New System.Windows.Forms.FontDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TS_GroupPanelBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TextToCalculateTextBox = New System.Windows.Forms.TextBox()
        EnabledLabel = New System.Windows.Forms.Label()
        VisibleLabel = New System.Windows.Forms.Label()
        TextLabel = New System.Windows.Forms.Label()
        BorderStyleLabel = New System.Windows.Forms.Label()
        BorderWidthLabel = New System.Windows.Forms.Label()
        AutoScrollLabel = New System.Windows.Forms.Label()
        DockLabel = New System.Windows.Forms.Label()
        AnchorLabel = New System.Windows.Forms.Label()
        TextToCalculateLabel = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.Pic_ColorRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pic_ColorLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_FontColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_BackColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TS_GroupPanelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'BorderStyleLabel
        '
        BorderStyleLabel.AutoSize = True
        BorderStyleLabel.Location = New System.Drawing.Point(5, 18)
        BorderStyleLabel.Name = "BorderStyleLabel"
        BorderStyleLabel.Size = New System.Drawing.Size(67, 13)
        BorderStyleLabel.TabIndex = 0
        BorderStyleLabel.Text = "Border Style:"
        Me.ToolTip1.SetToolTip(BorderStyleLabel, "BorderStyle")
        '
        'BorderWidthLabel
        '
        BorderWidthLabel.AutoSize = True
        BorderWidthLabel.Location = New System.Drawing.Point(5, 41)
        BorderWidthLabel.Name = "BorderWidthLabel"
        BorderWidthLabel.Size = New System.Drawing.Size(72, 13)
        BorderWidthLabel.TabIndex = 2
        BorderWidthLabel.Text = "Border Width:"
        Me.ToolTip1.SetToolTip(BorderWidthLabel, "BorderWidth")
        '
        'AutoScrollLabel
        '
        AutoScrollLabel.AutoSize = True
        AutoScrollLabel.Location = New System.Drawing.Point(5, 55)
        AutoScrollLabel.Name = "AutoScrollLabel"
        AutoScrollLabel.Size = New System.Drawing.Size(61, 13)
        AutoScrollLabel.TabIndex = 4
        AutoScrollLabel.Text = "Auto Scroll:"
        '
        'DockLabel
        '
        DockLabel.AutoSize = True
        DockLabel.Location = New System.Drawing.Point(100, 14)
        DockLabel.Name = "DockLabel"
        DockLabel.Size = New System.Drawing.Size(36, 13)
        DockLabel.TabIndex = 8
        DockLabel.Text = "Dock:"
        DockLabel.Visible = False
        '
        'AnchorLabel
        '
        AnchorLabel.AutoSize = True
        AnchorLabel.Location = New System.Drawing.Point(100, 34)
        AnchorLabel.Name = "AnchorLabel"
        AnchorLabel.Size = New System.Drawing.Size(44, 13)
        AnchorLabel.TabIndex = 9
        AnchorLabel.Text = "Anchor:"
        AnchorLabel.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(AnchorLabel)
        Me.GroupBox1.Controls.Add(Me.AnchorListBox)
        Me.GroupBox1.Controls.Add(DockLabel)
        Me.GroupBox1.Controls.Add(Me.cboDock)
        Me.GroupBox1.Controls.Add(AutoScrollLabel)
        Me.GroupBox1.Controls.Add(Me.AutoScrollCheckBox)
        Me.GroupBox1.Controls.Add(VisibleLabel)
        Me.GroupBox1.Controls.Add(Me.VisibleCheckBox)
        Me.GroupBox1.Controls.Add(EnabledLabel)
        Me.GroupBox1.Controls.Add(Me.EnabledCheckBox)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 208)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(250, 136)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Sonstiges"
        '
        'AnchorListBox
        '
        Me.AnchorListBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AnchorListBox.DisplayMember = "Key"
        Me.AnchorListBox.FormattingEnabled = True
        Me.AnchorListBox.Location = New System.Drawing.Point(150, 34)
        Me.AnchorListBox.Name = "AnchorListBox"
        Me.AnchorListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.AnchorListBox.Size = New System.Drawing.Size(86, 95)
        Me.AnchorListBox.TabIndex = 10
        Me.AnchorListBox.ValueMember = "Value"
        Me.AnchorListBox.Visible = False
        '
        'cboDock
        '
        Me.cboDock.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDock.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TS_GroupPanelBindingSource, "Dock", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cboDock.FormattingEnabled = True
        Me.cboDock.Location = New System.Drawing.Point(150, 12)
        Me.cboDock.Name = "cboDock"
        Me.cboDock.Size = New System.Drawing.Size(87, 21)
        Me.cboDock.TabIndex = 9
        Me.cboDock.Visible = False
        '
        'AutoScrollCheckBox
        '
        Me.AutoScrollCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.TS_GroupPanelBindingSource, "AutoScroll", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.AutoScrollCheckBox.Location = New System.Drawing.Point(80, 50)
        Me.AutoScrollCheckBox.Name = "AutoScrollCheckBox"
        Me.AutoScrollCheckBox.Size = New System.Drawing.Size(32, 24)
        Me.AutoScrollCheckBox.TabIndex = 5
        Me.AutoScrollCheckBox.UseVisualStyleBackColor = True
        '
        'VisibleCheckBox
        '
        Me.VisibleCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.TS_GroupPanelBindingSource, "Visible", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.VisibleCheckBox.Location = New System.Drawing.Point(80, 30)
        Me.VisibleCheckBox.Name = "VisibleCheckBox"
        Me.VisibleCheckBox.Size = New System.Drawing.Size(32, 24)
        Me.VisibleCheckBox.TabIndex = 3
        Me.VisibleCheckBox.UseVisualStyleBackColor = True
        '
        'EnabledCheckBox
        '
        Me.EnabledCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Me.TS_GroupPanelBindingSource, "Enabled", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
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
        Me.GroupBox2.Controls.Add(Me.Pic_ColorRight)
        Me.GroupBox2.Controls.Add(Me.Pic_ColorLeft)
        Me.GroupBox2.Controls.Add(Me.txt_Font)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.pic_FontColor)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.pic_BackColor)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(BorderWidthLabel)
        Me.GroupBox2.Controls.Add(Me.BorderWidthTextBox)
        Me.GroupBox2.Controls.Add(BorderStyleLabel)
        Me.GroupBox2.Controls.Add(Me.cboBorderStyle)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 65)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(250, 137)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Formatierung"
        '
        'Pic_ColorRight
        '
        Me.Pic_ColorRight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Pic_ColorRight.DataBindings.Add(New System.Windows.Forms.Binding("BackColor", Me.TS_GroupPanelBindingSource, "HeaderColorRight", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.Pic_ColorRight.Location = New System.Drawing.Point(144, 88)
        Me.Pic_ColorRight.Name = "Pic_ColorRight"
        Me.Pic_ColorRight.Size = New System.Drawing.Size(51, 20)
        Me.Pic_ColorRight.TabIndex = 12
        Me.Pic_ColorRight.TabStop = False
        Me.ToolTip1.SetToolTip(Me.Pic_ColorRight, "HeadColorRight")
        '
        'Pic_ColorLeft
        '
        Me.Pic_ColorLeft.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Pic_ColorLeft.DataBindings.Add(New System.Windows.Forms.Binding("BackColor", Me.TS_GroupPanelBindingSource, "HeaderColorLeft", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.Pic_ColorLeft.Location = New System.Drawing.Point(87, 88)
        Me.Pic_ColorLeft.Name = "Pic_ColorLeft"
        Me.Pic_ColorLeft.Size = New System.Drawing.Size(51, 20)
        Me.Pic_ColorLeft.TabIndex = 11
        Me.Pic_ColorLeft.TabStop = False
        Me.ToolTip1.SetToolTip(Me.Pic_ColorLeft, "HeadColorLeft")
        '
        'txt_Font
        '
        Me.txt_Font.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt_Font.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TS_GroupPanelBindingSource, "HeadFont", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txt_Font.Location = New System.Drawing.Point(118, 64)
        Me.txt_Font.Name = "txt_Font"
        Me.txt_Font.ReadOnly = True
        Me.txt_Font.Size = New System.Drawing.Size(124, 20)
        Me.txt_Font.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.txt_Font, "HeadFont")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Schriftart:"
        '
        'pic_FontColor
        '
        Me.pic_FontColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_FontColor.DataBindings.Add(New System.Windows.Forms.Binding("BackColor", Me.TS_GroupPanelBindingSource, "HeadForeColor", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.pic_FontColor.Location = New System.Drawing.Point(87, 64)
        Me.pic_FontColor.Name = "pic_FontColor"
        Me.pic_FontColor.Size = New System.Drawing.Size(25, 20)
        Me.pic_FontColor.TabIndex = 7
        Me.pic_FontColor.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pic_FontColor, "HeadForeColor")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 91)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Farbverlauf:"
        '
        'pic_BackColor
        '
        Me.pic_BackColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_BackColor.DataBindings.Add(New System.Windows.Forms.Binding("BackColor", Me.TS_GroupPanelBindingSource, "BackColor", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.pic_BackColor.Location = New System.Drawing.Point(87, 112)
        Me.pic_BackColor.Name = "pic_BackColor"
        Me.pic_BackColor.Size = New System.Drawing.Size(51, 20)
        Me.pic_BackColor.TabIndex = 5
        Me.pic_BackColor.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pic_BackColor, "BackColor")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 115)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Hintergrund:"
        '
        'BorderWidthTextBox
        '
        Me.BorderWidthTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BorderWidthTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TS_GroupPanelBindingSource, "BorderWidth", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.BorderWidthTextBox.Location = New System.Drawing.Point(86, 38)
        Me.BorderWidthTextBox.Name = "BorderWidthTextBox"
        Me.BorderWidthTextBox.Size = New System.Drawing.Size(156, 20)
        Me.BorderWidthTextBox.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.BorderWidthTextBox, "BorderWidth")
        '
        'cboBorderStyle
        '
        Me.cboBorderStyle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboBorderStyle.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TS_GroupPanelBindingSource, "BorderStyle", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cboBorderStyle.FormattingEnabled = True
        Me.cboBorderStyle.Location = New System.Drawing.Point(86, 15)
        Me.cboBorderStyle.Name = "cboBorderStyle"
        Me.cboBorderStyle.Size = New System.Drawing.Size(156, 21)
        Me.cboBorderStyle.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cboBorderStyle, "BorderStyle")
        '
        'TextTextBox
        '
        Me.TextTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TS_GroupPanelBindingSource, "Text", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TextTextBox.Location = New System.Drawing.Point(78, 3)
        Me.TextTextBox.Name = "TextTextBox"
        Me.TextTextBox.Size = New System.Drawing.Size(167, 20)
        Me.TextTextBox.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.TextTextBox, "Text")
        '
        'TS_GroupPanelBindingSource
        '
        Me.TS_GroupPanelBindingSource.DataSource = GetType(Global.SyteTra.TS_GroupPanel)
        '
        'TextToCalculateLabel
        '
        TextToCalculateLabel.AutoSize = True
        TextToCalculateLabel.Location = New System.Drawing.Point(6, 32)
        TextToCalculateLabel.Name = "TextToCalculateLabel"
        TextToCalculateLabel.Size = New System.Drawing.Size(69, 13)
        TextToCalculateLabel.TabIndex = 4
        TextToCalculateLabel.Text = "alt. ber. Text:"
        '
        'TextToCalculateTextBox
        '
        Me.TextToCalculateTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextToCalculateTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.TS_GroupPanelBindingSource, "TextToCalculate", True))
        Me.TextToCalculateTextBox.Location = New System.Drawing.Point(78, 29)
        Me.TextToCalculateTextBox.Name = "TextToCalculateTextBox"
        Me.TextToCalculateTextBox.Size = New System.Drawing.Size(167, 20)
        Me.TextToCalculateTextBox.TabIndex = 5
        '
        'TS_GroupPanel_PropertyControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(TextToCalculateLabel)
        Me.Controls.Add(Me.TextToCalculateTextBox)
        Me.Controls.Add(TextLabel)
        Me.Controls.Add(Me.TextTextBox)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "TS_GroupPanel_PropertyControl"
        Me.Size = New System.Drawing.Size(262, 355)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.Pic_ColorRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pic_ColorLeft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_FontColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_BackColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TS_GroupPanelBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents AutoScrollCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TS_GroupPanelBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents VisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents EnabledCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Pic_ColorRight As System.Windows.Forms.PictureBox
    Friend WithEvents Pic_ColorLeft As System.Windows.Forms.PictureBox
    Friend WithEvents txt_Font As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents pic_FontColor As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pic_BackColor As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BorderWidthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents cboBorderStyle As System.Windows.Forms.ComboBox
    Friend WithEvents TextTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents AnchorListBox As System.Windows.Forms.ListBox
    Friend WithEvents cboDock As System.Windows.Forms.ComboBox
    Friend WithEvents TextToCalculateTextBox As System.Windows.Forms.TextBox
End Class
