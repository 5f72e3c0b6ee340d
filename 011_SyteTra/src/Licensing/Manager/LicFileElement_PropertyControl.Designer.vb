Namespace Licensing.Manager
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicFileElement_PropertyControl
    Inherits SyteTra.Tree.Property_Control

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim AmountLabel As System.Windows.Forms.Label
        Dim ElementInfoLabel As System.Windows.Forms.Label
        Dim FactorLabel As System.Windows.Forms.Label
        Dim ActiveModeLabel As System.Windows.Forms.Label
        Dim RaysLabel As System.Windows.Forms.Label
        Me.TS_GroupPanel_CCO = New TS_GroupPanel()
        Me.FactorTextBox = New System.Windows.Forms.TextBox()
        Me.LicFileElementBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ElementInfoTextBox = New System.Windows.Forms.TextBox()
        Me.AmountTextBox = New System.Windows.Forms.TextBox()
        Me.ActiveModeComboBox = New System.Windows.Forms.ComboBox()
        Me.RaysTextBox = New System.Windows.Forms.TextBox()
        AmountLabel = New System.Windows.Forms.Label()
        ElementInfoLabel = New System.Windows.Forms.Label()
        FactorLabel = New System.Windows.Forms.Label()
        ActiveModeLabel = New System.Windows.Forms.Label()
        RaysLabel = New System.Windows.Forms.Label()
        Me.TS_GroupPanel_CCO.SuspendLayout()
        CType(Me.LicFileElementBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AmountLabel
        '
        AmountLabel.AutoSize = True
        AmountLabel.Location = New System.Drawing.Point(7, 40)
        AmountLabel.Name = "AmountLabel"
        AmountLabel.Size = New System.Drawing.Size(43, 13)
        AmountLabel.TabIndex = 2
        AmountLabel.Text = "Menge:"
        '
        'ElementInfoLabel
        '
        ElementInfoLabel.AutoSize = True
        ElementInfoLabel.Location = New System.Drawing.Point(7, 148)
        ElementInfoLabel.Name = "ElementInfoLabel"
        ElementInfoLabel.Size = New System.Drawing.Size(62, 13)
        ElementInfoLabel.TabIndex = 4
        ElementInfoLabel.Text = "Information:"
        '
        'FactorLabel
        '
        FactorLabel.AutoSize = True
        FactorLabel.Location = New System.Drawing.Point(7, 68)
        FactorLabel.Name = "FactorLabel"
        FactorLabel.Size = New System.Drawing.Size(40, 13)
        FactorLabel.TabIndex = 5
        FactorLabel.Text = "Factor:"
        '
        'TS_GroupPanel_CCO
        '
        Me.TS_GroupPanel_CCO.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TS_GroupPanel_CCO.BorderStyle = TS_GroupPanel.BorderStyles.Single
        Me.TS_GroupPanel_CCO.BorderWidth = 1
        Me.TS_GroupPanel_CCO.Collapsed = False
        Me.TS_GroupPanel_CCO.Controls.Add(RaysLabel)
        Me.TS_GroupPanel_CCO.Controls.Add(Me.RaysTextBox)
        Me.TS_GroupPanel_CCO.Controls.Add(ActiveModeLabel)
        Me.TS_GroupPanel_CCO.Controls.Add(Me.ActiveModeComboBox)
        Me.TS_GroupPanel_CCO.Controls.Add(FactorLabel)
        Me.TS_GroupPanel_CCO.Controls.Add(Me.FactorTextBox)
        Me.TS_GroupPanel_CCO.Controls.Add(ElementInfoLabel)
        Me.TS_GroupPanel_CCO.Controls.Add(Me.ElementInfoTextBox)
        Me.TS_GroupPanel_CCO.Controls.Add(AmountLabel)
        Me.TS_GroupPanel_CCO.Controls.Add(Me.AmountTextBox)
        Me.TS_GroupPanel_CCO.HeaderColorLeft = System.Drawing.SystemColors.ControlLightLight
        Me.TS_GroupPanel_CCO.HeaderColorRight = System.Drawing.SystemColors.InactiveCaption
        Me.TS_GroupPanel_CCO.HeadFont = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TS_GroupPanel_CCO.HeadForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.TS_GroupPanel_CCO.Image = Nothing
        Me.TS_GroupPanel_CCO.Location = New System.Drawing.Point(0, 35)
        Me.TS_GroupPanel_CCO.Name = "TS_GroupPanel_CCO"
        Me.TS_GroupPanel_CCO.Padding = New System.Windows.Forms.Padding(4, 25, 4, 4)
        Me.TS_GroupPanel_CCO.Size = New System.Drawing.Size(347, 345)
        Me.TS_GroupPanel_CCO.Size_ButtonVisible = False
        Me.TS_GroupPanel_CCO.TabIndex = 13
        Me.TS_GroupPanel_CCO.Text = "Lizenz Element"
        '
        'FactorTextBox
        '
        Me.FactorTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FactorTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LicFileElementBindingSource, "Factor", True))
        Me.FactorTextBox.Location = New System.Drawing.Point(97, 63)
        Me.FactorTextBox.Name = "FactorTextBox"
        Me.FactorTextBox.ReadOnly = True
        Me.FactorTextBox.Size = New System.Drawing.Size(234, 20)
        Me.FactorTextBox.TabIndex = 6
        '
        'LicFileElementBindingSource
        '
        Me.LicFileElementBindingSource.DataSource = GetType(LicFileElement)
        '
        'ElementInfoTextBox
        '
        Me.ElementInfoTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ElementInfoTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LicFileElementBindingSource, "ElementInfo", True))
        Me.ElementInfoTextBox.Location = New System.Drawing.Point(97, 148)
        Me.ElementInfoTextBox.Multiline = True
        Me.ElementInfoTextBox.Name = "ElementInfoTextBox"
        Me.ElementInfoTextBox.Size = New System.Drawing.Size(234, 190)
        Me.ElementInfoTextBox.TabIndex = 5
        '
        'AmountTextBox
        '
        Me.AmountTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AmountTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LicFileElementBindingSource, "Amount", True))
        Me.AmountTextBox.Location = New System.Drawing.Point(97, 37)
        Me.AmountTextBox.Name = "AmountTextBox"
        Me.AmountTextBox.Size = New System.Drawing.Size(234, 20)
        Me.AmountTextBox.TabIndex = 3
        '
        'ActiveModeLabel
        '
        ActiveModeLabel.AutoSize = True
        ActiveModeLabel.Location = New System.Drawing.Point(7, 93)
        ActiveModeLabel.Name = "ActiveModeLabel"
        ActiveModeLabel.Size = New System.Drawing.Size(42, 13)
        ActiveModeLabel.TabIndex = 6
        ActiveModeLabel.Text = "Modus:"
        '
        'ActiveModeComboBox
        '
        Me.ActiveModeComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActiveModeComboBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LicFileElementBindingSource, "ActiveMode", True))
        Me.ActiveModeComboBox.FormattingEnabled = True
        Me.ActiveModeComboBox.Location = New System.Drawing.Point(96, 90)
        Me.ActiveModeComboBox.Name = "ActiveModeComboBox"
        Me.ActiveModeComboBox.Size = New System.Drawing.Size(235, 21)
        Me.ActiveModeComboBox.TabIndex = 7
        '
        'RaysLabel
        '
        RaysLabel.AutoSize = True
        RaysLabel.Location = New System.Drawing.Point(7, 120)
        RaysLabel.Name = "RaysLabel"
        RaysLabel.Size = New System.Drawing.Size(47, 13)
        RaysLabel.TabIndex = 8
        RaysLabel.Text = "Laufzeit:"
        '
        'RaysTextBox
        '
        Me.RaysTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.LicFileElementBindingSource, "Rays", True))
        Me.RaysTextBox.Location = New System.Drawing.Point(97, 117)
        Me.RaysTextBox.Name = "RaysTextBox"
        Me.RaysTextBox.Size = New System.Drawing.Size(74, 20)
        Me.RaysTextBox.TabIndex = 9
        '
        'LicFileElement_PropertyControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TS_GroupPanel_CCO)
        Me.Name = "LicFileElement_PropertyControl"
        Me.Size = New System.Drawing.Size(347, 380)
        Me.Controls.SetChildIndex(Me.TS_GroupPanel_CCO, 0)
        Me.TS_GroupPanel_CCO.ResumeLayout(False)
        Me.TS_GroupPanel_CCO.PerformLayout()
        CType(Me.LicFileElementBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TS_GroupPanel_CCO As TS_GroupPanel
    Friend WithEvents LicFileElementBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents ElementInfoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AmountTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FactorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RaysTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ActiveModeComboBox As System.Windows.Forms.ComboBox

End Class
End Namespace
