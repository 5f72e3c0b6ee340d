<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSettings
	Inherits SyteTra.TS_Dialog_Form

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
	Private components As System.ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSettings))
		Me.TabControl1 = New System.Windows.Forms.TabControl
		Me.TabPage1 = New System.Windows.Forms.TabPage
		Me.TabPage2 = New System.Windows.Forms.TabPage
		Me.TabControl_WIZ = New System.Windows.Forms.TabControl
		Me.TabPage_Load = New System.Windows.Forms.TabPage
		Me.Label1 = New System.Windows.Forms.Label
		Me.TabPage_WIZ = New System.Windows.Forms.TabPage
		Me.UserSettings_TS_TreePropertyControl = New TS_CC_ADM.TS_TreePropertyControl
		Me.ServerInfo_TS_TreePropertyControl = New TS_CC_ADM.TS_TreePropertyControl
		Me.TabControl1.SuspendLayout()
		Me.TabPage1.SuspendLayout()
		Me.TabPage2.SuspendLayout()
		Me.TabControl_WIZ.SuspendLayout()
		Me.TabPage_Load.SuspendLayout()
		Me.TabPage_WIZ.SuspendLayout()
		Me.SuspendLayout()
		'
		'TabControl1
		'
		Me.TabControl1.Controls.Add(Me.TabPage1)
		Me.TabControl1.Controls.Add(Me.TabPage2)
		Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TabControl1.Location = New System.Drawing.Point(3, 3)
		Me.TabControl1.Name = "TabControl1"
		Me.TabControl1.SelectedIndex = 0
		Me.TabControl1.Size = New System.Drawing.Size(654, 404)
		Me.TabControl1.TabIndex = 0
		'
		'TabPage1
		'
		Me.TabPage1.Controls.Add(Me.UserSettings_TS_TreePropertyControl)
		Me.TabPage1.Location = New System.Drawing.Point(4, 22)
		Me.TabPage1.Name = "TabPage1"
		Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
		Me.TabPage1.Size = New System.Drawing.Size(646, 378)
		Me.TabPage1.TabIndex = 0
		Me.TabPage1.Text = "Eigene Einstellungen"
		Me.TabPage1.UseVisualStyleBackColor = True
		'
		'TabPage2
		'
		Me.TabPage2.Controls.Add(Me.ServerInfo_TS_TreePropertyControl)
		Me.TabPage2.Location = New System.Drawing.Point(4, 22)
		Me.TabPage2.Name = "TabPage2"
		Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
		Me.TabPage2.Size = New System.Drawing.Size(646, 378)
		Me.TabPage2.TabIndex = 1
		Me.TabPage2.Text = "Server-Informationen"
		Me.TabPage2.UseVisualStyleBackColor = True
		'
		'TabControl_WIZ
		'
		Me.TabControl_WIZ.Alignment = System.Windows.Forms.TabAlignment.Bottom
		Me.TabControl_WIZ.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.TabControl_WIZ.Controls.Add(Me.TabPage_Load)
		Me.TabControl_WIZ.Controls.Add(Me.TabPage_WIZ)
		Me.TabControl_WIZ.Location = New System.Drawing.Point(1, 44)
		Me.TabControl_WIZ.Name = "TabControl_WIZ"
		Me.TabControl_WIZ.SelectedIndex = 0
		Me.TabControl_WIZ.Size = New System.Drawing.Size(651, 445)
		Me.TabControl_WIZ.TabIndex = 1
		'
		'TabPage_Load
		'
		Me.TabPage_Load.Controls.Add(Me.Label1)
		Me.TabPage_Load.Location = New System.Drawing.Point(4, 4)
		Me.TabPage_Load.Name = "TabPage_Load"
		Me.TabPage_Load.Size = New System.Drawing.Size(643, 419)
		Me.TabPage_Load.TabIndex = 1
		Me.TabPage_Load.UseVisualStyleBackColor = True
		'
		'Label1
		'
		Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Label1.Location = New System.Drawing.Point(0, 0)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(643, 419)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Einstellungen werden geladen ..."
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'TabPage_WIZ
		'
		Me.TabPage_WIZ.Controls.Add(Me.TabControl1)
		Me.TabPage_WIZ.Location = New System.Drawing.Point(4, 4)
		Me.TabPage_WIZ.Name = "TabPage_WIZ"
		Me.TabPage_WIZ.Padding = New System.Windows.Forms.Padding(3)
		Me.TabPage_WIZ.Size = New System.Drawing.Size(660, 410)
		Me.TabPage_WIZ.TabIndex = 0
		Me.TabPage_WIZ.Text = "Einstellungen"
		Me.TabPage_WIZ.UseVisualStyleBackColor = True
		'
		'UserSettings_TS_TreePropertyControl
		'
		Me.UserSettings_TS_TreePropertyControl.Dock = System.Windows.Forms.DockStyle.Fill
		Me.UserSettings_TS_TreePropertyControl.FixedPanel = System.Windows.Forms.FixedPanel.None
		Me.UserSettings_TS_TreePropertyControl.Location = New System.Drawing.Point(3, 3)
		Me.UserSettings_TS_TreePropertyControl.Name = "UserSettings_TS_TreePropertyControl"
		Me.UserSettings_TS_TreePropertyControl.Root_Object = Nothing
		Me.UserSettings_TS_TreePropertyControl.ShowDetailControl = False
		Me.UserSettings_TS_TreePropertyControl.ShowMainToolbar = False
		Me.UserSettings_TS_TreePropertyControl.ShowPropertyControl = True
		Me.UserSettings_TS_TreePropertyControl.ShowPropertyGrid = True
		Me.UserSettings_TS_TreePropertyControl.Size = New System.Drawing.Size(640, 372)
		Me.UserSettings_TS_TreePropertyControl.SplitterDistance = 217
		Me.UserSettings_TS_TreePropertyControl.TabIndex = 1
		'
		'ServerInfo_TS_TreePropertyControl
		'
		Me.ServerInfo_TS_TreePropertyControl.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ServerInfo_TS_TreePropertyControl.FixedPanel = System.Windows.Forms.FixedPanel.None
		Me.ServerInfo_TS_TreePropertyControl.Location = New System.Drawing.Point(3, 3)
		Me.ServerInfo_TS_TreePropertyControl.Name = "ServerInfo_TS_TreePropertyControl"
		Me.ServerInfo_TS_TreePropertyControl.Root_Object = Nothing
		Me.ServerInfo_TS_TreePropertyControl.ShowDetailControl = False
		Me.ServerInfo_TS_TreePropertyControl.ShowMainToolbar = False
		Me.ServerInfo_TS_TreePropertyControl.ShowPropertyControl = True
		Me.ServerInfo_TS_TreePropertyControl.ShowPropertyGrid = True
		Me.ServerInfo_TS_TreePropertyControl.Size = New System.Drawing.Size(476, 211)
		Me.ServerInfo_TS_TreePropertyControl.SplitterDistance = 237
		Me.ServerInfo_TS_TreePropertyControl.TabIndex = 0
		'
		'FormSettings
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(652, 533)
		Me.Controls.Add(Me.TabControl_WIZ)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = True
		Me.Name = "FormSettings"
		Me.Text = "CYSAREX-AgentPanel - Einstellungen"
		Me.Wiz_Control = Me.TabControl_WIZ
		Me.Controls.SetChildIndex(Me.TabControl_WIZ, 0)
		Me.TabControl1.ResumeLayout(False)
		Me.TabPage1.ResumeLayout(False)
		Me.TabPage2.ResumeLayout(False)
		Me.TabControl_WIZ.ResumeLayout(False)
		Me.TabPage_Load.ResumeLayout(False)
		Me.TabPage_WIZ.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
	Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
	Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
	Friend WithEvents ServerInfo_TS_TreePropertyControl As TS_CC_ADM.TS_TreePropertyControl
	Friend WithEvents UserSettings_TS_TreePropertyControl As TS_CC_ADM.TS_TreePropertyControl
	Friend WithEvents TabControl_WIZ As System.Windows.Forms.TabControl
	Friend WithEvents TabPage_WIZ As System.Windows.Forms.TabPage
	Friend WithEvents TabPage_Load As System.Windows.Forms.TabPage
	Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
