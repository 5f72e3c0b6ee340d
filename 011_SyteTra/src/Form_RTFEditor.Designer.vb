<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_RTFEditor
  Inherits System.Windows.Forms.Form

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
    Me.TS_RTF_Textmanager1 = New SyteTra.TS_RTF_Textmanager_old()
    Me.SuspendLayout()
    '
    'TS_RTF_Textmanager1
    '
    Me.TS_RTF_Textmanager1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TS_RTF_Textmanager1.Location = New System.Drawing.Point(0, 0)
    Me.TS_RTF_Textmanager1.Name = "TS_RTF_Textmanager1"
    Me.TS_RTF_Textmanager1.Size = New System.Drawing.Size(573, 394)
    Me.TS_RTF_Textmanager1.TabIndex = 0
    '
    'Form_RTFEditor
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(573, 394)
    Me.Controls.Add(Me.TS_RTF_Textmanager1)
    Me.Name = "Form_RTFEditor"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Editor"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents TS_RTF_Textmanager1 As SyteTra.TS_RTF_Textmanager_old
End Class
