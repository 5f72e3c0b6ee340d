Namespace myAppSettings
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class About_PropertyControl
    Inherits SyteTra.Tree.Property_Control

    'Control überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(About_PropertyControl))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBoxSystemeinstellungen = New System.Windows.Forms.GroupBox()
        Me.LabelLogLevel = New System.Windows.Forms.Label()
        Me.ComboBoxLogLevel = New System.Windows.Forms.ComboBox()
        Me.ListView2 = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LabelProductName = New System.Windows.Forms.Label()
        Me.LabelVersion = New System.Windows.Forms.Label()
        Me.LabelCopyright = New System.Windows.Forms.Label()
        Me.LabelCompanyName = New System.Windows.Forms.Label()
        Me.CallbackSettingsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.LinkLabelLogFile = New System.Windows.Forms.LinkLabel()
        Me.ButtonLogFolder = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.GroupBoxSystemeinstellungen.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CallbackSettingsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelName
        '
        Me.PanelName.Location = New System.Drawing.Point(1, 1)
        Me.PanelName.Size = New System.Drawing.Size(466, 36)
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBoxSystemeinstellungen)
        Me.Panel1.Controls.Add(Me.ListView2)
        Me.Panel1.Controls.Add(Me.ListView1)
        Me.Panel1.Controls.Add(Me.PictureBox2)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.LabelProductName)
        Me.Panel1.Controls.Add(Me.LabelVersion)
        Me.Panel1.Controls.Add(Me.LabelCopyright)
        Me.Panel1.Controls.Add(Me.LabelCompanyName)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(1, 37)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(466, 471)
        Me.Panel1.TabIndex = 3
        '
        'GroupBoxSystemeinstellungen
        '
        Me.GroupBoxSystemeinstellungen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxSystemeinstellungen.Controls.Add(Me.ButtonLogFolder)
        Me.GroupBoxSystemeinstellungen.Controls.Add(Me.LinkLabelLogFile)
        Me.GroupBoxSystemeinstellungen.Controls.Add(Me.LabelLogLevel)
        Me.GroupBoxSystemeinstellungen.Controls.Add(Me.ComboBoxLogLevel)
        Me.GroupBoxSystemeinstellungen.Location = New System.Drawing.Point(131, 196)
        Me.GroupBoxSystemeinstellungen.Name = "GroupBoxSystemeinstellungen"
        Me.GroupBoxSystemeinstellungen.Size = New System.Drawing.Size(320, 77)
        Me.GroupBoxSystemeinstellungen.TabIndex = 12
        Me.GroupBoxSystemeinstellungen.TabStop = False
        Me.GroupBoxSystemeinstellungen.Text = "Systemeinstellungen"
        '
        'LabelLogLevel
        '
        Me.LabelLogLevel.AutoSize = True
        Me.LabelLogLevel.Location = New System.Drawing.Point(6, 22)
        Me.LabelLogLevel.Name = "LabelLogLevel"
        Me.LabelLogLevel.Size = New System.Drawing.Size(53, 13)
        Me.LabelLogLevel.TabIndex = 1
        Me.LabelLogLevel.Text = "Log level:"
        '
        'ComboBoxLogLevel
        '
        Me.ComboBoxLogLevel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxLogLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxLogLevel.FormattingEnabled = True
        Me.ComboBoxLogLevel.Location = New System.Drawing.Point(65, 19)
        Me.ComboBoxLogLevel.Name = "ComboBoxLogLevel"
        Me.ComboBoxLogLevel.Size = New System.Drawing.Size(249, 21)
        Me.ComboBoxLogLevel.TabIndex = 0
        '
        'ListView2
        '
        Me.ListView2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.ListView2.Location = New System.Drawing.Point(131, 279)
        Me.ListView2.Name = "ListView2"
        Me.ListView2.Size = New System.Drawing.Size(323, 85)
        Me.ListView2.SmallImageList = Me.ImageList1
        Me.ListView2.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListView2.TabIndex = 11
        Me.ListView2.UseCompatibleStateImageBehavior = False
        Me.ListView2.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Installierte Module"
        Me.ColumnHeader2.Width = 400
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "icon_16x16_tabelle.png")
        Me.ImageList1.Images.SetKeyName(1, "TS-CallBack.ico")
        Me.ImageList1.Images.SetKeyName(2, "TS-Cti.ico")
        Me.ImageList1.Images.SetKeyName(3, "TS-DialogCenter.ico")
        Me.ImageList1.Images.SetKeyName(4, "TS-DialogCenterAgent.ico")
        Me.ImageList1.Images.SetKeyName(5, "TS-DialogCenterSupervisor.ico")
        Me.ImageList1.Images.SetKeyName(6, "TS-EasyFax.ico")
        Me.ImageList1.Images.SetKeyName(7, "TS-EasySuccess.ico")
        Me.ImageList1.Images.SetKeyName(8, "TS-Record.ico")
        Me.ImageList1.Images.SetKeyName(9, "TS-Unified.ico")
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.ListView1.Location = New System.Drawing.Point(131, 370)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(323, 87)
        Me.ListView1.SmallImageList = Me.ImageList1
        Me.ListView1.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListView1.TabIndex = 10
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Geladene Assemblys"
        Me.ColumnHeader1.Width = 400
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.Image = My.Resources.Resources.eldetialogo
        Me.PictureBox2.Location = New System.Drawing.Point(250, 8)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(204, 55)
        Me.PictureBox2.TabIndex = 7
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.TS_AgentPanel_Blue_96
        Me.PictureBox1.Location = New System.Drawing.Point(9, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(96, 96)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'LabelProductName
        '
        Me.LabelProductName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelProductName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelProductName.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelProductName.Location = New System.Drawing.Point(128, 80)
        Me.LabelProductName.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.LabelProductName.Name = "LabelProductName"
        Me.LabelProductName.Size = New System.Drawing.Size(323, 17)
        Me.LabelProductName.TabIndex = 4
        Me.LabelProductName.Text = "Produktname"
        Me.LabelProductName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelVersion
        '
        Me.LabelVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelVersion.Location = New System.Drawing.Point(128, 105)
        Me.LabelVersion.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.LabelVersion.Name = "LabelVersion"
        Me.LabelVersion.Size = New System.Drawing.Size(323, 17)
        Me.LabelVersion.TabIndex = 5
        Me.LabelVersion.Text = "Version"
        Me.LabelVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCopyright
        '
        Me.LabelCopyright.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelCopyright.Location = New System.Drawing.Point(128, 130)
        Me.LabelCopyright.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.LabelCopyright.Name = "LabelCopyright"
        Me.LabelCopyright.Size = New System.Drawing.Size(323, 17)
        Me.LabelCopyright.TabIndex = 3
        Me.LabelCopyright.Text = "Copyright"
        Me.LabelCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCompanyName
        '
        Me.LabelCompanyName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelCompanyName.Location = New System.Drawing.Point(128, 158)
        Me.LabelCompanyName.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.LabelCompanyName.Name = "LabelCompanyName"
        Me.LabelCompanyName.Size = New System.Drawing.Size(323, 17)
        Me.LabelCompanyName.TabIndex = 1
        Me.LabelCompanyName.Text = "Firmenname"
        Me.LabelCompanyName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CallbackSettingsBindingSource
        '
        Me.CallbackSettingsBindingSource.DataSource = GetType(TS_CC_ADM.WF.Server.CallBack.CallbackSettings)
        '
        'LinkLabelLogFile
        '
        Me.LinkLabelLogFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabelLogFile.Location = New System.Drawing.Point(6, 51)
        Me.LinkLabelLogFile.Name = "LinkLabelLogFile"
        Me.LinkLabelLogFile.Size = New System.Drawing.Size(279, 13)
        Me.LinkLabelLogFile.TabIndex = 2
        '
        'ButtonLogFolder
        '
        Me.ButtonLogFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonLogFolder.Location = New System.Drawing.Point(291, 46)
        Me.ButtonLogFolder.Name = "ButtonLogFolder"
        Me.ButtonLogFolder.Size = New System.Drawing.Size(23, 23)
        Me.ButtonLogFolder.TabIndex = 3
        Me.ButtonLogFolder.UseVisualStyleBackColor = True
        '
        'About_PropertyControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(347, 357)
        Me.AutoSize = True
        Me.Controls.Add(Me.Panel1)
        Me.Name = "About_PropertyControl"
        Me.Padding = New System.Windows.Forms.Padding(1)
        Me.Size = New System.Drawing.Size(468, 509)
        Me.Controls.SetChildIndex(Me.PanelName, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBoxSystemeinstellungen.ResumeLayout(False)
        Me.GroupBoxSystemeinstellungen.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CallbackSettingsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CallbackSettingsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LabelProductName As System.Windows.Forms.Label
    Friend WithEvents LabelVersion As System.Windows.Forms.Label
    Friend WithEvents LabelCopyright As System.Windows.Forms.Label
    Friend WithEvents LabelCompanyName As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ListView2 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBoxSystemeinstellungen As GroupBox
    Friend WithEvents LabelLogLevel As Label
    Friend WithEvents ComboBoxLogLevel As ComboBox
    Friend WithEvents ButtonLogFolder As Button
    Friend WithEvents LinkLabelLogFile As LinkLabel
End Class
End Namespace
