<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
    Inherits System.Windows.Forms.Form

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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolStripMain = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonMakeCallPhoneNumber = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripButton_MakeCall = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_HangUp = New System.Windows.Forms.ToolStripButton()
        Me.TabControlMain = New System.Windows.Forms.TabControl()
        Me.TabPageContacts = New System.Windows.Forms.TabPage()
        Me.TS_FlowPanelContacts = New SyteTra.TS_FlowPanel()
        Me.TabPageJournal = New System.Windows.Forms.TabPage()
        Me.ListBoxJournal = New System.Windows.Forms.ListBox()
        Me.TabPageMedia = New System.Windows.Forms.TabPage()
        Me.TextBoxMedia = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Timer_KeyClick = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStripMain.SuspendLayout()
        Me.TabControlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripMain
        '
        Me.ToolStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonMakeCallPhoneNumber, Me.ToolStripButton_MakeCall, Me.ToolStripButton_HangUp})
        Me.ToolStripMain.Name = "ToolStripMain"
        Me.ToolStripMain.Size = New System.Drawing.Size(434, 25)
        '
        'ToolStripButtonMakeCallPhoneNumber
        '
        Me.ToolStripButtonMakeCallPhoneNumber.Name = "ToolStripButtonMakeCallPhoneNumber"
        Me.ToolStripButtonMakeCallPhoneNumber.Size = New System.Drawing.Size(180, 25)
        Me.ToolStripButtonMakeCallPhoneNumber.ToolTipText = "Rufnummer oder Name"
        '
        'ToolStripButton_MakeCall
        '
        Me.ToolStripButton_MakeCall.Image = My.Resources.Resources.Icon_16x16_anrufen
        Me.ToolStripButton_MakeCall.Name = "ToolStripButton_MakeCall"
        Me.ToolStripButton_MakeCall.Text = "Anrufen"
        '
        'ToolStripButton_HangUp
        '
        Me.ToolStripButton_HangUp.Image = My.Resources.Resources.Icon_16x16_auflegen
        Me.ToolStripButton_HangUp.Name = "ToolStripButton_HangUp"
        Me.ToolStripButton_HangUp.Text = "Auflegen"
        '
        'TabControlMain
        '
        Me.TabControlMain.Controls.Add(Me.TabPageContacts)
        Me.TabControlMain.Controls.Add(Me.TabPageJournal)
        Me.TabControlMain.Controls.Add(Me.TabPageMedia)
        Me.TabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlMain.Name = "TabControlMain"
        '
        'TabPageContacts
        '
        Me.TabPageContacts.Controls.Add(Me.TS_FlowPanelContacts)
        Me.TabPageContacts.Name = "TabPageContacts"
        Me.TabPageContacts.Text = "Kontakte"
        '
        'TS_FlowPanelContacts
        '
        Me.TS_FlowPanelContacts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TS_FlowPanelContacts.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.TS_FlowPanelContacts.Name = "TS_FlowPanelContacts"
        '
        'TabPageJournal
        '
        Me.TabPageJournal.Controls.Add(Me.ListBoxJournal)
        Me.TabPageJournal.Name = "TabPageJournal"
        Me.TabPageJournal.Text = "Journal"
        '
        'ListBoxJournal
        '
        Me.ListBoxJournal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBoxJournal.Name = "ListBoxJournal"
        '
        'TabPageMedia
        '
        Me.TabPageMedia.Controls.Add(Me.TextBoxMedia)
        Me.TabPageMedia.Name = "TabPageMedia"
        Me.TabPageMedia.Text = "Medien"
        '
        'TextBoxMedia
        '
        Me.TextBoxMedia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxMedia.Multiline = True
        Me.TextBoxMedia.ReadOnly = True
        Me.TextBoxMedia.Name = "TextBoxMedia"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(434, 20)
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Timer_KeyClick
        '
        Me.Timer_KeyClick.Interval = 800
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 320)
        Me.Controls.Add(Me.TabControlMain)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ToolStripMain)
        Me.Name = "FormMain"
        Me.Text = "CYSAREX-AgentPanel"
        Me.ToolStripMain.ResumeLayout(False)
        Me.ToolStripMain.PerformLayout()
        Me.TabControlMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripMain As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonMakeCallPhoneNumber As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripButton_MakeCall As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_HangUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents TabControlMain As System.Windows.Forms.TabControl
    Friend WithEvents TabPageContacts As System.Windows.Forms.TabPage
    Friend WithEvents TS_FlowPanelContacts As SyteTra.TS_FlowPanel
    Friend WithEvents TabPageJournal As System.Windows.Forms.TabPage
    Friend WithEvents ListBoxJournal As System.Windows.Forms.ListBox
    Friend WithEvents TabPageMedia As System.Windows.Forms.TabPage
    Friend WithEvents TextBoxMedia As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Timer_KeyClick As System.Windows.Forms.Timer
End Class
