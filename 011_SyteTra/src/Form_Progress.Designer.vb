<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Progress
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
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LabelTitel2 = New System.Windows.Forms.Label()
        Me.LabelDetail = New System.Windows.Forms.Label()
        Me.LabelTitel1 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PanelCancel = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.PanelCancel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ProgressBar
        '
        Me.ProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar.Location = New System.Drawing.Point(10, 44)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(452, 15)
        Me.ProgressBar.TabIndex = 0
        Me.ProgressBar.Value = 50
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(10, 9)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(101, 29)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Abbrechen"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.LabelTitel2)
        Me.Panel1.Controls.Add(Me.LabelTitel1)
        Me.Panel1.Controls.Add(Me.ProgressBar)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(472, 110)
        Me.Panel1.TabIndex = 2
        '
        'LabelTitel2
        '
        Me.LabelTitel2.AutoSize = True
        Me.LabelTitel2.BackColor = System.Drawing.Color.Transparent
        Me.LabelTitel2.Location = New System.Drawing.Point(10, 28)
        Me.LabelTitel2.Name = "LabelTitel2"
        Me.LabelTitel2.Size = New System.Drawing.Size(95, 13)
        Me.LabelTitel2.TabIndex = 4
        Me.LabelTitel2.Text = "Fortschrittsanzeige"
        '
        'LabelDetail
        '
        Me.LabelDetail.BackColor = System.Drawing.Color.Transparent
        Me.LabelDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelDetail.Location = New System.Drawing.Point(0, 0)
        Me.LabelDetail.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelDetail.Name = "LabelDetail"
        Me.LabelDetail.Padding = New System.Windows.Forms.Padding(10, 5, 5, 5)
        Me.LabelDetail.Size = New System.Drawing.Size(472, 50)
        Me.LabelDetail.TabIndex = 3
        Me.LabelDetail.Text = "Info"
        '
        'LabelTitel1
        '
        Me.LabelTitel1.AutoSize = True
        Me.LabelTitel1.BackColor = System.Drawing.Color.Transparent
        Me.LabelTitel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitel1.Location = New System.Drawing.Point(10, 7)
        Me.LabelTitel1.Name = "LabelTitel1"
        Me.LabelTitel1.Size = New System.Drawing.Size(139, 16)
        Me.LabelTitel1.TabIndex = 2
        Me.LabelTitel1.Text = "Fortschrittsanzeige"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.PanelCancel)
        Me.Panel2.Controls.Add(Me.LabelDetail)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 60)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(472, 50)
        Me.Panel2.TabIndex = 5
        '
        'PanelCancel
        '
        Me.PanelCancel.Controls.Add(Me.Button1)
        Me.PanelCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelCancel.Location = New System.Drawing.Point(351, 0)
        Me.PanelCancel.Name = "PanelCancel"
        Me.PanelCancel.Size = New System.Drawing.Size(121, 50)
        Me.PanelCancel.TabIndex = 4
        '
        'Form_Progress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(472, 110)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Form_Progress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Fortschrittsanzeige"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.PanelCancel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LabelTitel1 As System.Windows.Forms.Label
    Friend WithEvents LabelDetail As System.Windows.Forms.Label
    Friend WithEvents LabelTitel2 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PanelCancel As System.Windows.Forms.Panel
End Class
