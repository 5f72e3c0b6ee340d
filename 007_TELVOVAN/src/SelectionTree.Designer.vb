<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectionTree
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
        Me.components = New System.ComponentModel.Container
        Me.TreeView = New SyteTra.TS_TreeView
        Me.Timer_Selected = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'TreeView
        '
        Me.TreeView.CheckBoxes = True
        Me.TreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.TreeView.ImageIndex = 0
        Me.TreeView.Location = New System.Drawing.Point(0, 0)
        Me.TreeView.Name = "TreeView"
        Me.TreeView.SelectedImageIndex = 0
        Me.TreeView.ShowRootLines = False
        Me.TreeView.Size = New System.Drawing.Size(283, 359)
        Me.TreeView.TabIndex = 0
        '
        'Timer_Selected
        '
        Me.Timer_Selected.Interval = 1000
        '
        'SelectionTree
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TreeView)
        Me.Name = "SelectionTree"
        Me.Size = New System.Drawing.Size(283, 359)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Timer_Selected As System.Windows.Forms.Timer
    Public WithEvents TreeView As SyteTra.TS_TreeView

End Class
