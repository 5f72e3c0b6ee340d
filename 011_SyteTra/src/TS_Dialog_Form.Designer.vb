<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_Dialog_Form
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
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.Caption_Label = New System.Windows.Forms.Label()
        Me.Caption_ImageBox = New System.Windows.Forms.PictureBox()
        Me.Logo_PictureBox = New System.Windows.Forms.PictureBox()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ExtraButton = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ButtonLayoutPanel.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        CType(Me.Caption_ImageBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Logo_PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonLayoutPanel
        '
        Me.ButtonLayoutPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonLayoutPanel.ColumnCount = 3
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ButtonLayoutPanel.Controls.Add(Me.BackButton, 0, 0)
        Me.ButtonLayoutPanel.Controls.Add(Me.Cancel_Button, 2, 0)
        Me.ButtonLayoutPanel.Controls.Add(Me.OK_Button, 1, 0)
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(237, 6)
        Me.ButtonLayoutPanel.Name = "ButtonLayoutPanel"
        Me.ButtonLayoutPanel.RowCount = 1
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(256, 35)
        Me.ButtonLayoutPanel.TabIndex = 0
        '
        'BackButton
        '
        Me.BackButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BackButton.Location = New System.Drawing.Point(3, 6)
        Me.BackButton.Name = "BackButton"
        Me.BackButton.Size = New System.Drawing.Size(79, 23)
        Me.BackButton.TabIndex = 2
        Me.BackButton.Text = "zurück"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(173, 6)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(80, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(88, 6)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(79, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "weiter"
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.White
        Me.PanelTop.Controls.Add(Me.Caption_Label)
        Me.PanelTop.Controls.Add(Me.Caption_ImageBox)
        Me.PanelTop.Controls.Add(Me.Logo_PictureBox)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(496, 44)
        Me.PanelTop.TabIndex = 2
        '
        'Caption_Label
        '
        Me.Caption_Label.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Caption_Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Caption_Label.Location = New System.Drawing.Point(44, 0)
        Me.Caption_Label.Name = "Caption_Label"
        Me.Caption_Label.Size = New System.Drawing.Size(322, 44)
        Me.Caption_Label.TabIndex = 0
        Me.Caption_Label.Text = "Caption"
        Me.Caption_Label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Caption_ImageBox
        '
        Me.Caption_ImageBox.BackColor = System.Drawing.Color.White
        Me.Caption_ImageBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.Caption_ImageBox.Location = New System.Drawing.Point(0, 0)
        Me.Caption_ImageBox.Name = "Caption_ImageBox"
        Me.Caption_ImageBox.Size = New System.Drawing.Size(44, 44)
        Me.Caption_ImageBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Caption_ImageBox.TabIndex = 2
        Me.Caption_ImageBox.TabStop = False
        Me.Caption_ImageBox.Visible = False
        '
        'Logo_PictureBox
        '
        Me.Logo_PictureBox.BackColor = System.Drawing.Color.White
        Me.Logo_PictureBox.Dock = System.Windows.Forms.DockStyle.Right
        Me.Logo_PictureBox.Image = My.Resources.EldeTia_Logo
        Me.Logo_PictureBox.Location = New System.Drawing.Point(366, 0)
        Me.Logo_PictureBox.Name = "Logo_PictureBox"
        Me.Logo_PictureBox.Size = New System.Drawing.Size(130, 44)
        Me.Logo_PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Logo_PictureBox.TabIndex = 1
        Me.Logo_PictureBox.TabStop = False
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ExtraButton)
        Me.PanelBottom.Controls.Add(Me.Panel2)
        Me.PanelBottom.Controls.Add(Me.ButtonLayoutPanel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 274)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(496, 44)
        Me.PanelBottom.TabIndex = 3
        '
        'ExtraButton
        '
        Me.ExtraButton.Location = New System.Drawing.Point(12, 10)
        Me.ExtraButton.Name = "ExtraButton"
        Me.ExtraButton.Size = New System.Drawing.Size(84, 24)
        Me.ExtraButton.TabIndex = 2
        Me.ExtraButton.Text = "Extra"
        Me.ExtraButton.UseVisualStyleBackColor = True
        Me.ExtraButton.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Location = New System.Drawing.Point(1, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(494, 4)
        Me.Panel2.TabIndex = 1
        '
        'TS_Dialog_Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(496, 318)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TS_Dialog_Form"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DialogTitel"
        Me.ButtonLayoutPanel.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        CType(Me.Caption_ImageBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Logo_PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Logo_PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Private WithEvents Caption_Label As System.Windows.Forms.Label
    Public WithEvents OK_Button As System.Windows.Forms.Button
    Public WithEvents Cancel_Button As System.Windows.Forms.Button
    Public WithEvents BackButton As System.Windows.Forms.Button
    Public WithEvents ExtraButton As System.Windows.Forms.Button
    Public WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents Caption_ImageBox As System.Windows.Forms.PictureBox
End Class
