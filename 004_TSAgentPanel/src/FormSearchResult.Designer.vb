<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSearchResult
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TS_FlowPanel1 = New SyteTra.TS_FlowPanel()
        Me.SuspendLayout()
        '
        'TS_FlowPanel1
        '
        Me.TS_FlowPanel1.ActiveControl = Nothing
        Me.TS_FlowPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TS_FlowPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.TS_FlowPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TS_FlowPanel1.Name = "TS_FlowPanel1"
        Me.TS_FlowPanel1.PreferredItemSize = New System.Drawing.Size(250, 20)
        Me.TS_FlowPanel1.Size = New System.Drawing.Size(542, 262)
        Me.TS_FlowPanel1.TabIndex = 0
        '
        'FormSearchResult
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(542, 262)
        Me.Controls.Add(Me.TS_FlowPanel1)
        Me.Name = "FormSearchResult"
        Me.Text = "Suchergebnisse:"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TS_FlowPanel1 As SyteTra.TS_FlowPanel
End Class
