<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Main_AgentPanel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Main_AgentPanel))
        Me.MAIN_ContextMenuStrip = New SyteTra.TS_ContextMenuStrip(Me.components)
        Me.ImmerImVordergundToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Monitor_Show_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Monitor_Close_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EinstellungenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.BeendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotifyIconMain = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Timer_Blink = New System.Windows.Forms.Timer(Me.components)
        Me.FullScreenShow_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FullScreenClose_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MAIN_ContextMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStripMain
        '
        Me.MAIN_ContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImmerImVordergundToolStripMenuItem, Me.ToolStripSeparator1, Me.Monitor_Show_ToolStripMenuItem, Me.Monitor_Close_ToolStripMenuItem, Me.FullScreenShow_ToolStripMenuItem, Me.FullScreenClose_ToolStripMenuItem, Me.EinstellungenToolStripMenuItem, Me.ToolStripSeparator4, Me.BeendenToolStripMenuItem})
        Me.MAIN_ContextMenuStrip.Name = "ContextMenuStripMain"
        Me.MAIN_ContextMenuStrip.Size = New System.Drawing.Size(192, 192)
        '
        'ImmerImVordergundToolStripMenuItem
        '
        Me.ImmerImVordergundToolStripMenuItem.CheckOnClick = True
        Me.ImmerImVordergundToolStripMenuItem.Name = "ImmerImVordergundToolStripMenuItem"
        Me.ImmerImVordergundToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.ImmerImVordergundToolStripMenuItem.Text = "Immer im Vordergund"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(188, 6)
        '
        'Monitor_Show_ToolStripMenuItem
        '
        Me.Monitor_Show_ToolStripMenuItem.Name = "Monitor_Show_ToolStripMenuItem"
        Me.Monitor_Show_ToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.Monitor_Show_ToolStripMenuItem.Text = "Monitor anzeigen"
        '
        'Monitor_Close_ToolStripMenuItem
        '
        Me.Monitor_Close_ToolStripMenuItem.Name = "Monitor_Close_ToolStripMenuItem"
        Me.Monitor_Close_ToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.Monitor_Close_ToolStripMenuItem.Text = "Monitor schließen"
        '
        'EinstellungenToolStripMenuItem
        '
        Me.EinstellungenToolStripMenuItem.Image = My.Resources.Resources.icon_16x16_einstellungen
        Me.EinstellungenToolStripMenuItem.Name = "EinstellungenToolStripMenuItem"
        Me.EinstellungenToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.EinstellungenToolStripMenuItem.Text = "Einstellungen"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(188, 6)
        '
        'BeendenToolStripMenuItem
        '
        Me.BeendenToolStripMenuItem.Image = My.Resources.Resources._exit
        Me.BeendenToolStripMenuItem.Name = "BeendenToolStripMenuItem"
        Me.BeendenToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.BeendenToolStripMenuItem.Text = "Beenden"
        '
        'NotifyIconMain
        '
        Me.NotifyIconMain.ContextMenuStrip = Me.MAIN_ContextMenuStrip
        Me.NotifyIconMain.Icon = CType(resources.GetObject("NotifyIconMain.Icon"), System.Drawing.Icon)
        Me.NotifyIconMain.Text = "TS_AgentPanel"
        Me.NotifyIconMain.Visible = True
        '
        'Timer_Blink
        '
        Me.Timer_Blink.Enabled = True
        Me.Timer_Blink.Interval = 500
        '
        'FullScreenShow_ToolStripMenuItem
        '
        Me.FullScreenShow_ToolStripMenuItem.Name = "FullScreenShow_ToolStripMenuItem"
        Me.FullScreenShow_ToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.FullScreenShow_ToolStripMenuItem.Text = "Vollbild anzeigen"
        '
        'FullScreenClose_ToolStripMenuItem
        '
        Me.FullScreenClose_ToolStripMenuItem.Name = "FullScreenClose_ToolStripMenuItem"
        Me.FullScreenClose_ToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.FullScreenClose_ToolStripMenuItem.Text = "Vollbild schließen"
        '
        'Form_Main_AgentPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(124, 82)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Form_Main_AgentPanel"
        Me.Text = "Form_Main_EasySuccess"
        Me.TransparencyKey = System.Drawing.Color.White
        Me.MAIN_ContextMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MAIN_ContextMenuStrip As SyteTra.TS_ContextMenuStrip
    Friend WithEvents ImmerImVordergundToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Monitor_Show_ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Monitor_Close_ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EinstellungenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BeendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NotifyIconMain As System.Windows.Forms.NotifyIcon
    Friend WithEvents Timer_Blink As System.Windows.Forms.Timer
    Friend WithEvents FullScreenShow_ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FullScreenClose_ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
