Partial Class Tree_ContextMenue

    Friend WithEvents Aktualisieren As System.Windows.Forms.ToolStripMenuItem

    Private Sub InitializeComponent()

        Me.Aktualisieren = New System.Windows.Forms.ToolStripMenuItem
        Me.SuspendLayout()

        Me.Aktualisieren.Name = "Aktualisieren"
        Me.Aktualisieren.Size = New System.Drawing.Size(32, 19)
        Me.Aktualisieren.Text = "ToolStripMenuItem1"
        Me.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Aktualisieren})

        Me.ResumeLayout(False)

    End Sub

End Class
