Namespace DB
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MSSQLDatabaseSetupDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MSSQLDatabaseSetupDialog))
        Me.buttonApply = New System.Windows.Forms.Button()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.buttonCreateDatabase = New System.Windows.Forms.Button()
        Me.buttonTestConnection = New System.Windows.Forms.Button()
        Me.Databasename = New System.Windows.Forms.ComboBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.DatabasePassword = New System.Windows.Forms.TextBox()
        Me.DatabaseUser = New System.Windows.Forms.TextBox()
        Me.RadioButtonSqlAuthSecurity = New System.Windows.Forms.RadioButton()
        Me.RadioButtonIntegratedSecurity = New System.Windows.Forms.RadioButton()
        Me.DatabaseServer = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LabelHeadline = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ComboBoxLanguage = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelWaitingAnimation = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'buttonApply
        '
        Me.buttonApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonApply.Location = New System.Drawing.Point(384, 417)
        Me.buttonApply.Name = "buttonApply"
        Me.buttonApply.Size = New System.Drawing.Size(89, 27)
        Me.buttonApply.TabIndex = 11
        Me.buttonApply.Text = "Übernehmen"
        Me.buttonApply.UseVisualStyleBackColor = True
        '
        'buttonCancel
        '
        Me.buttonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.Location = New System.Drawing.Point(277, 417)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(101, 27)
        Me.buttonCancel.TabIndex = 10
        Me.buttonCancel.Text = "Abbrechen"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'buttonCreateDatabase
        '
        Me.buttonCreateDatabase.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCreateDatabase.Location = New System.Drawing.Point(384, 317)
        Me.buttonCreateDatabase.Name = "buttonCreateDatabase"
        Me.buttonCreateDatabase.Size = New System.Drawing.Size(89, 23)
        Me.buttonCreateDatabase.TabIndex = 8
        Me.buttonCreateDatabase.Text = "Erstellen"
        Me.buttonCreateDatabase.UseVisualStyleBackColor = True
        '
        'buttonTestConnection
        '
        Me.buttonTestConnection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonTestConnection.Location = New System.Drawing.Point(277, 363)
        Me.buttonTestConnection.Name = "buttonTestConnection"
        Me.buttonTestConnection.Size = New System.Drawing.Size(196, 23)
        Me.buttonTestConnection.TabIndex = 9
        Me.buttonTestConnection.Text = "Verbindung testen"
        Me.buttonTestConnection.UseVisualStyleBackColor = True
        '
        'Databasename
        '
        Me.Databasename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Databasename.FormattingEnabled = True
        Me.Databasename.Location = New System.Drawing.Point(119, 319)
        Me.Databasename.Name = "Databasename"
        Me.Databasename.Size = New System.Drawing.Size(259, 21)
        Me.Databasename.TabIndex = 7
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(33, 322)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(63, 13)
        Me.Label23.TabIndex = 26
        Me.Label23.Text = "Datenbank:"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(136, 248)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(53, 13)
        Me.Label22.TabIndex = 24
        Me.Label22.Text = "Passwort:"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(33, 124)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(78, 13)
        Me.Label20.TabIndex = 18
        Me.Label20.Text = "Server Instanz:"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(136, 222)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(52, 13)
        Me.Label21.TabIndex = 23
        Me.Label21.Text = "Benutzer:"
        '
        'DatabasePassword
        '
        Me.DatabasePassword.Location = New System.Drawing.Point(204, 245)
        Me.DatabasePassword.Name = "DatabasePassword"
        Me.DatabasePassword.Size = New System.Drawing.Size(100, 20)
        Me.DatabasePassword.TabIndex = 5
        Me.DatabasePassword.UseSystemPasswordChar = True
        '
        'DatabaseUser
        '
        Me.DatabaseUser.Location = New System.Drawing.Point(204, 219)
        Me.DatabaseUser.Name = "DatabaseUser"
        Me.DatabaseUser.Size = New System.Drawing.Size(100, 20)
        Me.DatabaseUser.TabIndex = 4
        '
        'RadioButtonSqlAuthSecurity
        '
        Me.RadioButtonSqlAuthSecurity.AutoSize = True
        Me.RadioButtonSqlAuthSecurity.Location = New System.Drawing.Point(119, 193)
        Me.RadioButtonSqlAuthSecurity.Name = "RadioButtonSqlAuthSecurity"
        Me.RadioButtonSqlAuthSecurity.Size = New System.Drawing.Size(203, 17)
        Me.RadioButtonSqlAuthSecurity.TabIndex = 3
        Me.RadioButtonSqlAuthSecurity.Text = "Benutze SQL Server Authentifizierung"
        Me.RadioButtonSqlAuthSecurity.UseVisualStyleBackColor = True
        '
        'RadioButtonIntegratedSecurity
        '
        Me.RadioButtonIntegratedSecurity.AutoSize = True
        Me.RadioButtonIntegratedSecurity.Checked = True
        Me.RadioButtonIntegratedSecurity.Location = New System.Drawing.Point(119, 170)
        Me.RadioButtonIntegratedSecurity.Name = "RadioButtonIntegratedSecurity"
        Me.RadioButtonIntegratedSecurity.Size = New System.Drawing.Size(192, 17)
        Me.RadioButtonIntegratedSecurity.TabIndex = 2
        Me.RadioButtonIntegratedSecurity.TabStop = True
        Me.RadioButtonIntegratedSecurity.Text = "Benutze Windows-Authentifizierung"
        Me.RadioButtonIntegratedSecurity.UseVisualStyleBackColor = True
        '
        'DatabaseServer
        '
        Me.DatabaseServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DatabaseServer.Location = New System.Drawing.Point(119, 121)
        Me.DatabaseServer.Name = "DatabaseServer"
        Me.DatabaseServer.Size = New System.Drawing.Size(354, 20)
        Me.DatabaseServer.TabIndex = 1
        Me.DatabaseServer.Text = "(local)\SQLExpress"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.LabelHeadline)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(485, 69)
        Me.Panel1.TabIndex = 29
        '
        'LabelHeadline
        '
        Me.LabelHeadline.BackColor = System.Drawing.Color.Transparent
        Me.LabelHeadline.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelHeadline.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelHeadline.Location = New System.Drawing.Point(0, 0)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(250, 69)
        Me.LabelHeadline.TabIndex = 7
        Me.LabelHeadline.Text = "Datenbankverbindung"
        Me.LabelHeadline.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.Image = My.Resources.Resources.eldetia
        Me.PictureBox1.Location = New System.Drawing.Point(-12, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(497, 69)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'ComboBoxLanguage
        '
        Me.ComboBoxLanguage.FormattingEnabled = True
        Me.ComboBoxLanguage.Location = New System.Drawing.Point(119, 281)
        Me.ComboBoxLanguage.Name = "ComboBoxLanguage"
        Me.ComboBoxLanguage.Size = New System.Drawing.Size(185, 21)
        Me.ComboBoxLanguage.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(33, 284)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 13)
        Me.Label1.TabIndex = 31
        Me.Label1.Text = "Sprache:"
        '
        'LabelWaitingAnimation
        '
        Me.LabelWaitingAnimation.Image = My.Resources.Resources.anim_basic_16x16
        Me.LabelWaitingAnimation.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelWaitingAnimation.Location = New System.Drawing.Point(33, 422)
        Me.LabelWaitingAnimation.Name = "LabelWaitingAnimation"
        Me.LabelWaitingAnimation.Size = New System.Drawing.Size(163, 16)
        Me.LabelWaitingAnimation.TabIndex = 32
        Me.LabelWaitingAnimation.Text = "Verbindung wird überprüft ..."
        Me.LabelWaitingAnimation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LabelWaitingAnimation.Visible = False
        '
        'MSSQLDatabaseSetupDialog
        '
        Me.AcceptButton = Me.buttonApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(485, 452)
        Me.Controls.Add(Me.LabelWaitingAnimation)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ComboBoxLanguage)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.buttonCreateDatabase)
        Me.Controls.Add(Me.buttonTestConnection)
        Me.Controls.Add(Me.Databasename)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.DatabasePassword)
        Me.Controls.Add(Me.DatabaseUser)
        Me.Controls.Add(Me.RadioButtonSqlAuthSecurity)
        Me.Controls.Add(Me.RadioButtonIntegratedSecurity)
        Me.Controls.Add(Me.DatabaseServer)
        Me.Controls.Add(Me.buttonApply)
        Me.Controls.Add(Me.buttonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MSSQLDatabaseSetupDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DatabaseSetup"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents buttonApply As System.Windows.Forms.Button
    Private WithEvents buttonCancel As System.Windows.Forms.Button
    Private WithEvents buttonCreateDatabase As System.Windows.Forms.Button
    Private WithEvents buttonTestConnection As System.Windows.Forms.Button
    Friend WithEvents Databasename As System.Windows.Forms.ComboBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents DatabasePassword As System.Windows.Forms.TextBox
    Friend WithEvents DatabaseUser As System.Windows.Forms.TextBox
    Friend WithEvents RadioButtonSqlAuthSecurity As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonIntegratedSecurity As System.Windows.Forms.RadioButton
    Friend WithEvents DatabaseServer As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents ComboBoxLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LabelWaitingAnimation As System.Windows.Forms.Label
End Class
End Namespace
