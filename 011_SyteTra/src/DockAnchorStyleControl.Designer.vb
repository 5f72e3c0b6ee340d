<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DockAnchorStyleControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.PicCenter = New System.Windows.Forms.PictureBox()
        Me.picTop = New System.Windows.Forms.PictureBox()
        Me.PicBottom = New System.Windows.Forms.PictureBox()
        Me.PicRight = New System.Windows.Forms.PictureBox()
        Me.PicLeft = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cboDock = New System.Windows.Forms.ComboBox()
        Dim DockLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim Label1 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        CType(Me.PicCenter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DockLabel
        '
        DockLabel.AutoSize = True
        DockLabel.Location = New System.Drawing.Point(0, 124)
        DockLabel.Name = "DockLabel"
        DockLabel.Size = New System.Drawing.Size(36, 13)
        DockLabel.TabIndex = 8
        DockLabel.Text = "Dock:"
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(0, 3)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(44, 13)
        Label1.TabIndex = 10
        Label1.Text = "Anchor:"
        '
        'PicCenter
        '
        Me.PicCenter.BackColor = System.Drawing.Color.LightGray
        Me.PicCenter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PicCenter.Location = New System.Drawing.Point(41, 60)
        Me.PicCenter.Name = "PicCenter"
        Me.PicCenter.Size = New System.Drawing.Size(20, 20)
        Me.PicCenter.TabIndex = 1
        Me.PicCenter.TabStop = False
        '
        'picTop
        '
        Me.picTop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picTop.Location = New System.Drawing.Point(46, 20)
        Me.picTop.Name = "picTop"
        Me.picTop.Size = New System.Drawing.Size(10, 40)
        Me.picTop.TabIndex = 2
        Me.picTop.TabStop = False
        '
        'PicBottom
        '
        Me.PicBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PicBottom.Location = New System.Drawing.Point(46, 80)
        Me.PicBottom.Name = "PicBottom"
        Me.PicBottom.Size = New System.Drawing.Size(10, 40)
        Me.PicBottom.TabIndex = 3
        Me.PicBottom.TabStop = False
        '
        'PicRight
        '
        Me.PicRight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PicRight.Location = New System.Drawing.Point(61, 64)
        Me.PicRight.Name = "PicRight"
        Me.PicRight.Size = New System.Drawing.Size(40, 10)
        Me.PicRight.TabIndex = 4
        Me.PicRight.TabStop = False
        '
        'PicLeft
        '
        Me.PicLeft.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PicLeft.Location = New System.Drawing.Point(1, 64)
        Me.PicLeft.Name = "PicLeft"
        Me.PicLeft.Size = New System.Drawing.Size(40, 10)
        Me.PicLeft.TabIndex = 5
        Me.PicLeft.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(1, 20)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 100)
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'cboDock
        '
        Me.cboDock.FormattingEnabled = True
        Me.cboDock.Location = New System.Drawing.Point(1, 140)
        Me.cboDock.Name = "cboDock"
        Me.cboDock.Size = New System.Drawing.Size(100, 21)
        Me.cboDock.TabIndex = 9
        '
        'DockAnchorStyleControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Label1)
        Me.Controls.Add(DockLabel)
        Me.Controls.Add(Me.cboDock)
        Me.Controls.Add(Me.PicCenter)
        Me.Controls.Add(Me.PicLeft)
        Me.Controls.Add(Me.PicRight)
        Me.Controls.Add(Me.PicBottom)
        Me.Controls.Add(Me.picTop)
        Me.Controls.Add(Me.PictureBox1)
        Me.Name = "DockAnchorStyleControl"
        Me.Size = New System.Drawing.Size(127, 195)
        CType(Me.PicCenter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicLeft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PicCenter As System.Windows.Forms.PictureBox
    Friend WithEvents picTop As System.Windows.Forms.PictureBox
    Friend WithEvents PicBottom As System.Windows.Forms.PictureBox
    Friend WithEvents PicRight As System.Windows.Forms.PictureBox
    Friend WithEvents PicLeft As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cboDock As System.Windows.Forms.ComboBox
End Class
