<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class planer_TableView
    Inherits System.Windows.Forms.UserControl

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
        Me.PanelColumnHeader = New System.Windows.Forms.Panel
        Me.PanelHeader = New System.Windows.Forms.Panel
        Me.PanelRowHeader = New System.Windows.Forms.Panel
        Me.PanelMain = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.PanelColumnHeader.SuspendLayout()
        Me.PanelHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelColumnHeader
        '
        Me.PanelColumnHeader.Controls.Add(Me.PanelHeader)
        Me.PanelColumnHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelColumnHeader.Location = New System.Drawing.Point(0, 0)
        Me.PanelColumnHeader.Name = "PanelColumnHeader"
        Me.PanelColumnHeader.Size = New System.Drawing.Size(743, 37)
        Me.PanelColumnHeader.TabIndex = 0
        '
        'PanelHeader
        '
        Me.PanelHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.PanelHeader.Controls.Add(Me.Label1)
        Me.PanelHeader.Location = New System.Drawing.Point(41, 0)
        Me.PanelHeader.Name = "PanelHeader"
        Me.PanelHeader.Size = New System.Drawing.Size(701, 36)
        Me.PanelHeader.TabIndex = 0
        '
        'PanelRowHeader
        '
        Me.PanelRowHeader.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelRowHeader.Location = New System.Drawing.Point(0, 37)
        Me.PanelRowHeader.Name = "PanelRowHeader"
        Me.PanelRowHeader.Size = New System.Drawing.Size(41, 486)
        Me.PanelRowHeader.TabIndex = 1
        '
        'PanelMain
        '
        Me.PanelMain.AutoScroll = True
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.Location = New System.Drawing.Point(41, 37)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(702, 486)
        Me.PanelMain.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(-38, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 37)
        Me.Label1.TabIndex = 0
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'planer_TableView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.PanelRowHeader)
        Me.Controls.Add(Me.PanelColumnHeader)
        Me.Name = "planer_TableView"
        Me.Size = New System.Drawing.Size(743, 523)
        Me.PanelColumnHeader.ResumeLayout(False)
        Me.PanelHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelColumnHeader As System.Windows.Forms.Panel
    Friend WithEvents PanelRowHeader As System.Windows.Forms.Panel
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents PanelHeader As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
