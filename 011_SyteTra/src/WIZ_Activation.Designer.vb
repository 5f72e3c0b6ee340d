<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class WIZ_Activation
    Inherits TS_Dialog_Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WIZ_Activation))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.Tab_LicOverview = New System.Windows.Forms.TabPage()
        Me.TS_TreeView_Overview = New SyteTra.TS_TreeView()
        Me.Tab_Start = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox_Demo = New System.Windows.Forms.GroupBox()
        Me.Days_Left_Label = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Tab_CID = New System.Windows.Forms.TabPage()
        Me.Wiz_Aktivation_LicensNumber = New System.Windows.Forms.Label()
        Me.Key1_MaskedTextBox = New System.Windows.Forms.MaskedTextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Tab_SelectActivate = New System.Windows.Forms.TabPage()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Check_LicOk = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Telefone_RadioButton = New System.Windows.Forms.RadioButton()
        Me.AutoActivate_RadioButton = New System.Windows.Forms.RadioButton()
        Me.Tab_PerWeb = New System.Windows.Forms.TabPage()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Tab_PerTelefone = New System.Windows.Forms.TabPage()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Key3_MaskedText = New System.Windows.Forms.MaskedTextBox()
        Me.Key2_MaskedText = New System.Windows.Forms.MaskedTextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Tab_PerTelefoneWithLicFile = New System.Windows.Forms.TabPage()
        Me.SelectLicFile_Button = New System.Windows.Forms.Button()
        Me.LicFileName_TextBox = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Key2_MaskedText_2 = New System.Windows.Forms.MaskedTextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Tab_LicInfo = New System.Windows.Forms.TabPage()
        Me.TS_TreeView_Info = New SyteTra.TS_TreeView()
        Me.Tab_Finished_OK = New System.Windows.Forms.TabPage()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Tab_Error = New System.Windows.Forms.TabPage()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.ErrorMessage_TextBox = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.Tab_LicOverview.SuspendLayout()
        Me.Tab_Start.SuspendLayout()
        Me.GroupBox_Demo.SuspendLayout()
        Me.Tab_CID.SuspendLayout()
        Me.Tab_SelectActivate.SuspendLayout()
        Me.Tab_PerWeb.SuspendLayout()
        Me.Tab_PerTelefone.SuspendLayout()
        Me.Tab_PerTelefoneWithLicFile.SuspendLayout()
        Me.Tab_LicInfo.SuspendLayout()
        Me.Tab_Finished_OK.SuspendLayout()
        Me.Tab_Error.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.TabControl1.Controls.Add(Me.Tab_LicOverview)
        Me.TabControl1.Controls.Add(Me.Tab_Start)
        Me.TabControl1.Controls.Add(Me.Tab_CID)
        Me.TabControl1.Controls.Add(Me.Tab_SelectActivate)
        Me.TabControl1.Controls.Add(Me.Tab_PerWeb)
        Me.TabControl1.Controls.Add(Me.Tab_PerTelefone)
        Me.TabControl1.Controls.Add(Me.Tab_PerTelefoneWithLicFile)
        Me.TabControl1.Controls.Add(Me.Tab_LicInfo)
        Me.TabControl1.Controls.Add(Me.Tab_Finished_OK)
        Me.TabControl1.Controls.Add(Me.Tab_Error)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 44)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(573, 364)
        Me.TabControl1.TabIndex = 4
        '
        'Tab_LicOverview
        '
        Me.Tab_LicOverview.Controls.Add(Me.TS_TreeView_Overview)
        Me.Tab_LicOverview.Location = New System.Drawing.Point(4, 4)
        Me.Tab_LicOverview.Name = "Tab_LicOverview"
        Me.Tab_LicOverview.Size = New System.Drawing.Size(565, 338)
        Me.Tab_LicOverview.TabIndex = 9
        Me.Tab_LicOverview.Text = "Übersicht der Lizenzen"
        Me.Tab_LicOverview.UseVisualStyleBackColor = True
        '
        'TS_TreeView_Overview
        '
        Me.TS_TreeView_Overview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TS_TreeView_Overview.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.TS_TreeView_Overview.ImageIndex = 0
        Me.TS_TreeView_Overview.Location = New System.Drawing.Point(0, 0)
        Me.TS_TreeView_Overview.Name = "TS_TreeView_Overview"
        Me.TS_TreeView_Overview.SelectedImageIndex = 0
        Me.TS_TreeView_Overview.Size = New System.Drawing.Size(565, 338)
        Me.TS_TreeView_Overview.TabIndex = 2
        Me.TS_TreeView_Overview.VisibleNodeTypes = Nothing
        '
        'Tab_Start
        '
        Me.Tab_Start.Controls.Add(Me.Label3)
        Me.Tab_Start.Controls.Add(Me.GroupBox_Demo)
        Me.Tab_Start.Controls.Add(Me.Button1)
        Me.Tab_Start.Controls.Add(Me.Label1)
        Me.Tab_Start.Location = New System.Drawing.Point(4, 4)
        Me.Tab_Start.Name = "Tab_Start"
        Me.Tab_Start.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab_Start.Size = New System.Drawing.Size(545, 282)
        Me.Tab_Start.TabIndex = 0
        Me.Tab_Start.Text = "Aktivierung erforderlich"
        Me.Tab_Start.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(244, 198)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(274, 13)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Möchten Sie jetzt die Aktivierung durchführen?"
        '
        'GroupBox_Demo
        '
        Me.GroupBox_Demo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox_Demo.Controls.Add(Me.Days_Left_Label)
        Me.GroupBox_Demo.Controls.Add(Me.Label4)
        Me.GroupBox_Demo.Controls.Add(Me.Label2)
        Me.GroupBox_Demo.Location = New System.Drawing.Point(14, 74)
        Me.GroupBox_Demo.Name = "GroupBox_Demo"
        Me.GroupBox_Demo.Size = New System.Drawing.Size(504, 75)
        Me.GroupBox_Demo.TabIndex = 18
        Me.GroupBox_Demo.TabStop = False
        Me.GroupBox_Demo.Text = "Demo-Lizenzierung"
        '
        'Days_Left_Label
        '
        Me.Days_Left_Label.Location = New System.Drawing.Point(187, 27)
        Me.Days_Left_Label.Name = "Days_Left_Label"
        Me.Days_Left_Label.Size = New System.Drawing.Size(29, 22)
        Me.Days_Left_Label.TabIndex = 14
        Me.Days_Left_Label.Text = "0"
        Me.Days_Left_Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(222, 27)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(214, 22)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Tage ohne weitere Aktivierung nutzen."
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(28, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(381, 22)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Sie können dieses Produkt noch "
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(365, 165)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(153, 21)
        Me.Button1.TabIndex = 17
        Me.Button1.Text = "weitere Hinweise"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(11, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(459, 36)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Um dieses Produkt nutzen zu können muss es aktiviert werden." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Tab_CID
        '
        Me.Tab_CID.Controls.Add(Me.Wiz_Aktivation_LicensNumber)
        Me.Tab_CID.Controls.Add(Me.Key1_MaskedTextBox)
        Me.Tab_CID.Controls.Add(Me.Label5)
        Me.Tab_CID.Controls.Add(Me.Label6)
        Me.Tab_CID.Location = New System.Drawing.Point(4, 4)
        Me.Tab_CID.Name = "Tab_CID"
        Me.Tab_CID.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab_CID.Size = New System.Drawing.Size(545, 282)
        Me.Tab_CID.TabIndex = 1
        Me.Tab_CID.Text = "Lizenzschlüssel notwedig"
        Me.Tab_CID.UseVisualStyleBackColor = True
        '
        'Wiz_Aktivation_LicensNumber
        '
        Me.Wiz_Aktivation_LicensNumber.Location = New System.Drawing.Point(33, 156)
        Me.Wiz_Aktivation_LicensNumber.Name = "Wiz_Aktivation_LicensNumber"
        Me.Wiz_Aktivation_LicensNumber.Size = New System.Drawing.Size(423, 73)
        Me.Wiz_Aktivation_LicensNumber.TabIndex = 12
        Me.Wiz_Aktivation_LicensNumber.Text = resources.GetString("Wiz_Aktivation_LicensNumber.Text")
        '
        'Key1_MaskedTextBox
        '
        Me.Key1_MaskedTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Key1_MaskedTextBox.Location = New System.Drawing.Point(164, 90)
        Me.Key1_MaskedTextBox.Mask = "AAAA - AAAA"
        Me.Key1_MaskedTextBox.Name = "Key1_MaskedTextBox"
        Me.Key1_MaskedTextBox.Size = New System.Drawing.Size(165, 22)
        Me.Key1_MaskedTextBox.TabIndex = 11
        Me.Key1_MaskedTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(33, 95)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(99, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Lizenzschlüssel:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(33, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(414, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Bei der Installation wurde noch keine gültige Lizenznummer angegeben."
        '
        'Tab_SelectActivate
        '
        Me.Tab_SelectActivate.Controls.Add(Me.Label7)
        Me.Tab_SelectActivate.Controls.Add(Me.Label8)
        Me.Tab_SelectActivate.Controls.Add(Me.Check_LicOk)
        Me.Tab_SelectActivate.Controls.Add(Me.Label9)
        Me.Tab_SelectActivate.Controls.Add(Me.Telefone_RadioButton)
        Me.Tab_SelectActivate.Controls.Add(Me.AutoActivate_RadioButton)
        Me.Tab_SelectActivate.Location = New System.Drawing.Point(4, 4)
        Me.Tab_SelectActivate.Name = "Tab_SelectActivate"
        Me.Tab_SelectActivate.Size = New System.Drawing.Size(565, 338)
        Me.Tab_SelectActivate.TabIndex = 2
        Me.Tab_SelectActivate.Text = "Aktivierung durchführen"
        Me.Tab_SelectActivate.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(91, 165)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(355, 27)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Sie rufen uns an, wir geben ihnen die benötigten Informationen"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(91, 106)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(355, 27)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Dieser Computer benötigt nur einen Zugang zum Internet"
        '
        'Check_LicOk
        '
        Me.Check_LicOk.AutoSize = True
        Me.Check_LicOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Check_LicOk.Location = New System.Drawing.Point(63, 225)
        Me.Check_LicOk.Name = "Check_LicOk"
        Me.Check_LicOk.Size = New System.Drawing.Size(306, 20)
        Me.Check_LicOk.TabIndex = 0
        Me.Check_LicOk.Text = "Ich bin mit der Aktivierung einverstanden"
        Me.Check_LicOk.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(26, 15)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(435, 21)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Wie möchten Sie die Aktivierung durchführen?"
        '
        'Telefone_RadioButton
        '
        Me.Telefone_RadioButton.AutoSize = True
        Me.Telefone_RadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Telefone_RadioButton.Location = New System.Drawing.Point(63, 145)
        Me.Telefone_RadioButton.Name = "Telefone_RadioButton"
        Me.Telefone_RadioButton.Size = New System.Drawing.Size(90, 17)
        Me.Telefone_RadioButton.TabIndex = 2
        Me.Telefone_RadioButton.Text = "per Telefon"
        Me.Telefone_RadioButton.UseVisualStyleBackColor = True
        '
        'AutoActivate_RadioButton
        '
        Me.AutoActivate_RadioButton.AutoSize = True
        Me.AutoActivate_RadioButton.Checked = True
        Me.AutoActivate_RadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AutoActivate_RadioButton.Location = New System.Drawing.Point(63, 86)
        Me.AutoActivate_RadioButton.Name = "AutoActivate_RadioButton"
        Me.AutoActivate_RadioButton.Size = New System.Drawing.Size(169, 17)
        Me.AutoActivate_RadioButton.TabIndex = 1
        Me.AutoActivate_RadioButton.TabStop = True
        Me.AutoActivate_RadioButton.Text = "Automatische Aktivierung"
        Me.AutoActivate_RadioButton.UseVisualStyleBackColor = True
        '
        'Tab_PerWeb
        '
        Me.Tab_PerWeb.Controls.Add(Me.Label17)
        Me.Tab_PerWeb.Controls.Add(Me.ProgressBar1)
        Me.Tab_PerWeb.Location = New System.Drawing.Point(4, 4)
        Me.Tab_PerWeb.Name = "Tab_PerWeb"
        Me.Tab_PerWeb.Size = New System.Drawing.Size(565, 338)
        Me.Tab_PerWeb.TabIndex = 3
        Me.Tab_PerWeb.Text = "Aktivierung wird durchgeführt"
        Me.Tab_PerWeb.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(23, 122)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(238, 13)
        Me.Label17.TabIndex = 1
        Me.Label17.Text = "Es wird versucht die Aktivierung durchzuführen..."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(26, 143)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(504, 29)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar1.TabIndex = 0
        '
        'Tab_PerTelefone
        '
        Me.Tab_PerTelefone.Controls.Add(Me.Label10)
        Me.Tab_PerTelefone.Controls.Add(Me.Label11)
        Me.Tab_PerTelefone.Controls.Add(Me.Key3_MaskedText)
        Me.Tab_PerTelefone.Controls.Add(Me.Key2_MaskedText)
        Me.Tab_PerTelefone.Controls.Add(Me.Label12)
        Me.Tab_PerTelefone.Controls.Add(Me.Label13)
        Me.Tab_PerTelefone.Location = New System.Drawing.Point(4, 4)
        Me.Tab_PerTelefone.Name = "Tab_PerTelefone"
        Me.Tab_PerTelefone.Size = New System.Drawing.Size(565, 338)
        Me.Tab_PerTelefone.TabIndex = 4
        Me.Tab_PerTelefone.Text = "Aktivierung über Telefon"
        Me.Tab_PerTelefone.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(174, 167)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(110, 13)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "Validierungsschlüssel:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(174, 100)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(111, 13)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "Aktivierungsschlüssel:"
        '
        'Key3_MaskedText
        '
        Me.Key3_MaskedText.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Key3_MaskedText.Location = New System.Drawing.Point(172, 192)
        Me.Key3_MaskedText.Mask = "AAAA - AAAA"
        Me.Key3_MaskedText.Name = "Key3_MaskedText"
        Me.Key3_MaskedText.Size = New System.Drawing.Size(122, 22)
        Me.Key3_MaskedText.TabIndex = 0
        Me.Key3_MaskedText.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Key2_MaskedText
        '
        Me.Key2_MaskedText.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Key2_MaskedText.Location = New System.Drawing.Point(37, 126)
        Me.Key2_MaskedText.Mask = "AAAA - AAAA - AAAA - AAAA - AAAA - AAAA"
        Me.Key2_MaskedText.Name = "Key2_MaskedText"
        Me.Key2_MaskedText.ReadOnly = True
        Me.Key2_MaskedText.Size = New System.Drawing.Size(407, 22)
        Me.Key2_MaskedText.TabIndex = 13
        Me.Key2_MaskedText.TabStop = False
        Me.Key2_MaskedText.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(85, 54)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(156, 13)
        Me.Label12.TabIndex = 12
        Me.Label12.Text = "Rufnummer: +49 1234 / 567 - 0"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(34, 14)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(319, 13)
        Me.Label13.TabIndex = 11
        Me.Label13.Text = "Rufen Sie bei der Firma Beispielfirma Software AG an"
        '
        'Tab_PerTelefoneWithLicFile
        '
        Me.Tab_PerTelefoneWithLicFile.Controls.Add(Me.SelectLicFile_Button)
        Me.Tab_PerTelefoneWithLicFile.Controls.Add(Me.LicFileName_TextBox)
        Me.Tab_PerTelefoneWithLicFile.Controls.Add(Me.Label21)
        Me.Tab_PerTelefoneWithLicFile.Controls.Add(Me.Label18)
        Me.Tab_PerTelefoneWithLicFile.Controls.Add(Me.Key2_MaskedText_2)
        Me.Tab_PerTelefoneWithLicFile.Controls.Add(Me.Label19)
        Me.Tab_PerTelefoneWithLicFile.Controls.Add(Me.Label20)
        Me.Tab_PerTelefoneWithLicFile.Location = New System.Drawing.Point(4, 4)
        Me.Tab_PerTelefoneWithLicFile.Name = "Tab_PerTelefoneWithLicFile"
        Me.Tab_PerTelefoneWithLicFile.Size = New System.Drawing.Size(565, 338)
        Me.Tab_PerTelefoneWithLicFile.TabIndex = 7
        Me.Tab_PerTelefoneWithLicFile.Text = "Aktivierung über Telefon"
        Me.Tab_PerTelefoneWithLicFile.UseVisualStyleBackColor = True
        '
        'SelectLicFile_Button
        '
        Me.SelectLicFile_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SelectLicFile_Button.Location = New System.Drawing.Point(432, 172)
        Me.SelectLicFile_Button.Name = "SelectLicFile_Button"
        Me.SelectLicFile_Button.Size = New System.Drawing.Size(39, 20)
        Me.SelectLicFile_Button.TabIndex = 22
        Me.SelectLicFile_Button.Text = "..."
        Me.SelectLicFile_Button.UseVisualStyleBackColor = True
        '
        'LicFileName_TextBox
        '
        Me.LicFileName_TextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LicFileName_TextBox.Location = New System.Drawing.Point(37, 172)
        Me.LicFileName_TextBox.Name = "LicFileName_TextBox"
        Me.LicFileName_TextBox.ReadOnly = True
        Me.LicFileName_TextBox.Size = New System.Drawing.Size(389, 20)
        Me.LicFileName_TextBox.TabIndex = 21
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(34, 156)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(294, 13)
        Me.Label21.TabIndex = 20
        Me.Label21.Text = "3. Wählen Sie die Lizenzdatei aus, die sie bekommen haben:"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(34, 82)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(227, 13)
        Me.Label18.TabIndex = 19
        Me.Label18.Text = "2. Geben Sie den Aktivierungsschlüssel durch:"
        '
        'Key2_MaskedText_2
        '
        Me.Key2_MaskedText_2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Key2_MaskedText_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Key2_MaskedText_2.Location = New System.Drawing.Point(37, 98)
        Me.Key2_MaskedText_2.Mask = "AAAA - AAAA - AAAA - AAAA - AAAA - AAAA"
        Me.Key2_MaskedText_2.Name = "Key2_MaskedText_2"
        Me.Key2_MaskedText_2.ReadOnly = True
        Me.Key2_MaskedText_2.Size = New System.Drawing.Size(435, 22)
        Me.Key2_MaskedText_2.TabIndex = 18
        Me.Key2_MaskedText_2.TabStop = False
        Me.Key2_MaskedText_2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(47, 37)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(156, 13)
        Me.Label19.TabIndex = 17
        Me.Label19.Text = "Rufnummer: +49 1234 / 567 - 0"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(34, 13)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(331, 13)
        Me.Label20.TabIndex = 16
        Me.Label20.Text = "1. Rufen Sie bei der Firma Beispielfirma Software AG an"
        '
        'Tab_LicInfo
        '
        Me.Tab_LicInfo.Controls.Add(Me.TS_TreeView_Info)
        Me.Tab_LicInfo.Location = New System.Drawing.Point(4, 4)
        Me.Tab_LicInfo.Name = "Tab_LicInfo"
        Me.Tab_LicInfo.Size = New System.Drawing.Size(565, 338)
        Me.Tab_LicInfo.TabIndex = 8
        Me.Tab_LicInfo.Text = "Lizenzinformationen:"
        Me.Tab_LicInfo.UseVisualStyleBackColor = True
        '
        'TS_TreeView_Info
        '
        Me.TS_TreeView_Info.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TS_TreeView_Info.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.TS_TreeView_Info.ImageIndex = 0
        Me.TS_TreeView_Info.Location = New System.Drawing.Point(0, 0)
        Me.TS_TreeView_Info.Name = "TS_TreeView_Info"
        Me.TS_TreeView_Info.SelectedImageIndex = 0
        Me.TS_TreeView_Info.Size = New System.Drawing.Size(565, 338)
        Me.TS_TreeView_Info.TabIndex = 0
        Me.TS_TreeView_Info.VisibleNodeTypes = Nothing
        '
        'Tab_Finished_OK
        '
        Me.Tab_Finished_OK.Controls.Add(Me.Label14)
        Me.Tab_Finished_OK.Location = New System.Drawing.Point(4, 4)
        Me.Tab_Finished_OK.Name = "Tab_Finished_OK"
        Me.Tab_Finished_OK.Size = New System.Drawing.Size(565, 338)
        Me.Tab_Finished_OK.TabIndex = 5
        Me.Tab_Finished_OK.Text = "Aktivierung erfolgreich!"
        Me.Tab_Finished_OK.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label14.Location = New System.Drawing.Point(0, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(565, 338)
        Me.Label14.TabIndex = 6
        Me.Label14.Text = "Vielen Dank, daß Sie unser Produkt aktiviert haben."
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Tab_Error
        '
        Me.Tab_Error.Controls.Add(Me.Label16)
        Me.Tab_Error.Controls.Add(Me.ErrorMessage_TextBox)
        Me.Tab_Error.Controls.Add(Me.Label15)
        Me.Tab_Error.Location = New System.Drawing.Point(4, 4)
        Me.Tab_Error.Name = "Tab_Error"
        Me.Tab_Error.Size = New System.Drawing.Size(565, 338)
        Me.Tab_Error.TabIndex = 6
        Me.Tab_Error.Text = "Aktivierung fehlgeschlagen"
        Me.Tab_Error.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(25, 89)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(79, 13)
        Me.Label16.TabIndex = 8
        Me.Label16.Text = "Fehlermeldung:"
        '
        'ErrorMessage_TextBox
        '
        Me.ErrorMessage_TextBox.AcceptsReturn = True
        Me.ErrorMessage_TextBox.AcceptsTab = True
        Me.ErrorMessage_TextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ErrorMessage_TextBox.BackColor = System.Drawing.Color.White
        Me.ErrorMessage_TextBox.Location = New System.Drawing.Point(28, 109)
        Me.ErrorMessage_TextBox.Multiline = True
        Me.ErrorMessage_TextBox.Name = "ErrorMessage_TextBox"
        Me.ErrorMessage_TextBox.ReadOnly = True
        Me.ErrorMessage_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ErrorMessage_TextBox.Size = New System.Drawing.Size(497, 163)
        Me.ErrorMessage_TextBox.TabIndex = 7
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(25, 31)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(170, 13)
        Me.Label15.TabIndex = 6
        Me.Label15.Text = "Die Aktivierung ist fehlgeschlagen."
        '
        'WIZ_Activation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(573, 452)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "WIZ_Activation"
        Me.ShowInTaskbar = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Aktivierung der Software"
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.Tab_LicOverview.ResumeLayout(False)
        Me.Tab_Start.ResumeLayout(False)
        Me.Tab_Start.PerformLayout()
        Me.GroupBox_Demo.ResumeLayout(False)
        Me.Tab_CID.ResumeLayout(False)
        Me.Tab_CID.PerformLayout()
        Me.Tab_SelectActivate.ResumeLayout(False)
        Me.Tab_SelectActivate.PerformLayout()
        Me.Tab_PerWeb.ResumeLayout(False)
        Me.Tab_PerWeb.PerformLayout()
        Me.Tab_PerTelefone.ResumeLayout(False)
        Me.Tab_PerTelefone.PerformLayout()
        Me.Tab_PerTelefoneWithLicFile.ResumeLayout(False)
        Me.Tab_PerTelefoneWithLicFile.PerformLayout()
        Me.Tab_LicInfo.ResumeLayout(False)
        Me.Tab_Finished_OK.ResumeLayout(False)
        Me.Tab_Error.ResumeLayout(False)
        Me.Tab_Error.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Tab_Start As System.Windows.Forms.TabPage
    Friend WithEvents Tab_CID As System.Windows.Forms.TabPage
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Days_Left_Label As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Tab_SelectActivate As System.Windows.Forms.TabPage
    Friend WithEvents Tab_PerWeb As System.Windows.Forms.TabPage
    Friend WithEvents Tab_PerTelefone As System.Windows.Forms.TabPage
    Friend WithEvents Tab_Finished_OK As System.Windows.Forms.TabPage
    Friend WithEvents Tab_Error As System.Windows.Forms.TabPage
    Friend WithEvents Wiz_Aktivation_LicensNumber As System.Windows.Forms.Label
    Friend WithEvents Key1_MaskedTextBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Check_LicOk As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Telefone_RadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents AutoActivate_RadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Key3_MaskedText As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Key2_MaskedText As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents ErrorMessage_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents GroupBox_Demo As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Tab_PerTelefoneWithLicFile As System.Windows.Forms.TabPage
    Friend WithEvents SelectLicFile_Button As System.Windows.Forms.Button
    Friend WithEvents LicFileName_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Key2_MaskedText_2 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Tab_LicInfo As System.Windows.Forms.TabPage
    Friend WithEvents TS_TreeView_Info As SyteTra.TS_TreeView
    Friend WithEvents Tab_LicOverview As System.Windows.Forms.TabPage
    Friend WithEvents TS_TreeView_Overview As SyteTra.TS_TreeView
End Class
