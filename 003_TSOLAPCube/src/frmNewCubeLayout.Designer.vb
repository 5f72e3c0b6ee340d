<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewCubeLayout
    Inherits System.Windows.Forms.Form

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
        Dim LayoutTitleLabel As System.Windows.Forms.Label
        Dim LayoutDescriptionLabel As System.Windows.Forms.Label
        Me.LayoutTitleTextBox = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.LayoutDescriptionTS_RTF_Textmanager = New SyteTra.TS_RTF_Textmanager()
        Me.CubeLayoutBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.chkReadOnly = New System.Windows.Forms.CheckBox()
        Me.chkTemplate = New System.Windows.Forms.CheckBox()
        LayoutTitleLabel = New System.Windows.Forms.Label()
        LayoutDescriptionLabel = New System.Windows.Forms.Label()
        CType(Me.CubeLayoutBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutTitleLabel
        '
        LayoutTitleLabel.AutoSize = True
        LayoutTitleLabel.Location = New System.Drawing.Point(11, 15)
        LayoutTitleLabel.Name = "LayoutTitleLabel"
        LayoutTitleLabel.Size = New System.Drawing.Size(65, 13)
        LayoutTitleLabel.TabIndex = 1
        LayoutTitleLabel.Text = "Layout Title:"
        '
        'LayoutDescriptionLabel
        '
        LayoutDescriptionLabel.AutoSize = True
        LayoutDescriptionLabel.Location = New System.Drawing.Point(12, 81)
        LayoutDescriptionLabel.Name = "LayoutDescriptionLabel"
        LayoutDescriptionLabel.Size = New System.Drawing.Size(98, 13)
        LayoutDescriptionLabel.TabIndex = 2
        LayoutDescriptionLabel.Text = "Layout Description:"
        '
        'LayoutTitleTextBox
        '
        Me.LayoutTitleTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LayoutTitleTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.CubeLayoutBindingSource, "Name", True))
        Me.LayoutTitleTextBox.Location = New System.Drawing.Point(82, 12)
        Me.LayoutTitleTextBox.Name = "LayoutTitleTextBox"
        Me.LayoutTitleTextBox.Size = New System.Drawing.Size(428, 20)
        Me.LayoutTitleTextBox.TabIndex = 2
        '
        'btnSave
        '
        Me.btnSave.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnSave.Location = New System.Drawing.Point(407, 424)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "Speichern"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(326, 424)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Abbrechen"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'LayoutDescriptionTS_RTF_Textmanager
        '
        Me.LayoutDescriptionTS_RTF_Textmanager.AllowRTF = True
        Me.LayoutDescriptionTS_RTF_Textmanager.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LayoutDescriptionTS_RTF_Textmanager.DataBindings.Add(New System.Windows.Forms.Binding("Value", Me.CubeLayoutBindingSource, "LayoutDescription", True))
        Me.LayoutDescriptionTS_RTF_Textmanager.Location = New System.Drawing.Point(12, 97)
        Me.LayoutDescriptionTS_RTF_Textmanager.Name = "LayoutDescriptionTS_RTF_Textmanager"
        Me.LayoutDescriptionTS_RTF_Textmanager.ReadOnly = False
        Me.LayoutDescriptionTS_RTF_Textmanager.RTF = "{\rtf1\ansi\ansicpg1252\deff0\deflang1031{\fonttbl{\f0\fnil\fcharset0 Microsoft Sa" & _
            "ns Serif;}}" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "\viewkind4\uc1\pard\f0\fs17\par" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "}" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.LayoutDescriptionTS_RTF_Textmanager.ShowStrip = True
        Me.LayoutDescriptionTS_RTF_Textmanager.Size = New System.Drawing.Size(498, 322)
        Me.LayoutDescriptionTS_RTF_Textmanager.TabIndex = 3
        Me.LayoutDescriptionTS_RTF_Textmanager.UseVBCodeFormatter = False
        Me.LayoutDescriptionTS_RTF_Textmanager.Value = ""
        '
        'CubeLayoutBindingSource
        '
        Me.CubeLayoutBindingSource.DataSource = GetType(TS_OLAPCubeLayout)
        '
        'chkReadOnly
        '
        Me.chkReadOnly.DataBindings.Add(New System.Windows.Forms.Binding("CheckState", Me.CubeLayoutBindingSource, "IsReadyOnly", True))
        Me.chkReadOnly.Location = New System.Drawing.Point(14, 35)
        Me.chkReadOnly.Name = "chkReadOnly"
        Me.chkReadOnly.Size = New System.Drawing.Size(104, 24)
        Me.chkReadOnly.TabIndex = 7
        Me.chkReadOnly.Text = "ReadOnly"
        Me.chkReadOnly.UseVisualStyleBackColor = True
        '
        'chkTemplate
        '
        Me.chkTemplate.DataBindings.Add(New System.Windows.Forms.Binding("CheckState", Me.CubeLayoutBindingSource, "IsTemplate", True))
        Me.chkTemplate.Location = New System.Drawing.Point(14, 54)
        Me.chkTemplate.Name = "chkTemplate"
        Me.chkTemplate.Size = New System.Drawing.Size(104, 24)
        Me.chkTemplate.TabIndex = 9
        Me.chkTemplate.Text = "Template"
        Me.chkTemplate.UseVisualStyleBackColor = True
        '
        'frmNewCubeLayout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(518, 467)
        Me.Controls.Add(Me.chkTemplate)
        Me.Controls.Add(Me.chkReadOnly)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(LayoutDescriptionLabel)
        Me.Controls.Add(Me.LayoutDescriptionTS_RTF_Textmanager)
        Me.Controls.Add(LayoutTitleLabel)
        Me.Controls.Add(Me.LayoutTitleTextBox)
        Me.Name = "frmNewCubeLayout"
        Me.Text = "Neues Cubelayout speichern unter..."
        CType(Me.CubeLayoutBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CubeLayoutBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents LayoutTitleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LayoutDescriptionTS_RTF_Textmanager As SyteTra.TS_RTF_Textmanager
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkReadOnly As System.Windows.Forms.CheckBox
    Friend WithEvents chkTemplate As System.Windows.Forms.CheckBox
End Class
