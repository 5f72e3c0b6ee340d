<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_GroupPanel
    Inherits System.Windows.Forms.Panel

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TS_GroupPanel))
        Me.Size_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Size_Button
        '
        Me.Size_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Size_Button.BackColor = System.Drawing.Color.Transparent
        Me.Size_Button.FlatAppearance.BorderSize = 0
        Me.Size_Button.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Size_Button.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Size_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Size_Button.Location = New System.Drawing.Point(0, 0)
        Me.Size_Button.Name = "Size_Button"
        Me.Size_Button.Size = New System.Drawing.Size(16, 16)
        Me.Size_Button.TabIndex = 0
        Me.Size_Button.TabStop = False
        Me.Size_Button.UseVisualStyleBackColor = False
        '
        'TS_GroupPanel
        '
        Me.Padding = New System.Windows.Forms.Padding(4, 25, 4, 4)
        Me.Size = New System.Drawing.Size(239, 192)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Size_Button As System.Windows.Forms.Button

End Class
