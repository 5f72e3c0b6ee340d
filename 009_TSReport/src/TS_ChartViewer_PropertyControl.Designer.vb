<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_ChartViewer_PropertyControl
    Inherits System.Windows.Forms.UserControl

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
        Dim lblDataMember As System.Windows.Forms.Label
        Me.chkShowDesigner = New System.Windows.Forms.CheckBox()
        Me.txtDataMember = New System.Windows.Forms.TextBox()
        Me.btnDesigner = New System.Windows.Forms.Button()
        Me.btnReload = New System.Windows.Forms.Button()
        lblDataMember = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'chkShowDesigner
        '
        Me.chkShowDesigner.Location = New System.Drawing.Point(10, 10)
        Me.chkShowDesigner.Name = "chkShowDesigner"
        Me.chkShowDesigner.Size = New System.Drawing.Size(200, 24)
        Me.chkShowDesigner.TabIndex = 0
        Me.chkShowDesigner.Text = "Designer anzeigen"
        '
        'lblDataMember
        '
        lblDataMember.AutoSize = True
        lblDataMember.Location = New System.Drawing.Point(10, 43)
        lblDataMember.Name = "lblDataMember"
        lblDataMember.Text = "DataMember:"
        '
        'txtDataMember
        '
        Me.txtDataMember.Location = New System.Drawing.Point(100, 40)
        Me.txtDataMember.Name = "txtDataMember"
        Me.txtDataMember.Size = New System.Drawing.Size(150, 20)
        Me.txtDataMember.TabIndex = 1
        '
        'btnDesigner
        '
        Me.btnDesigner.Location = New System.Drawing.Point(10, 70)
        Me.btnDesigner.Name = "btnDesigner"
        Me.btnDesigner.Size = New System.Drawing.Size(115, 23)
        Me.btnDesigner.TabIndex = 2
        Me.btnDesigner.Text = "Chart bearbeiten..."
        '
        'btnReload
        '
        Me.btnReload.Location = New System.Drawing.Point(135, 70)
        Me.btnReload.Name = "btnReload"
        Me.btnReload.Size = New System.Drawing.Size(115, 23)
        Me.btnReload.TabIndex = 3
        Me.btnReload.Text = "Neu laden"
        '
        'TS_ChartViewer_PropertyControl
        '
        Me.Controls.Add(Me.chkShowDesigner)
        Me.Controls.Add(lblDataMember)
        Me.Controls.Add(Me.txtDataMember)
        Me.Controls.Add(Me.btnDesigner)
        Me.Controls.Add(Me.btnReload)
        Me.Name = "TS_ChartViewer_PropertyControl"
        Me.Size = New System.Drawing.Size(260, 105)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkShowDesigner As System.Windows.Forms.CheckBox
    Friend WithEvents txtDataMember As System.Windows.Forms.TextBox
    Friend WithEvents btnDesigner As System.Windows.Forms.Button
    Friend WithEvents btnReload As System.Windows.Forms.Button

End Class
