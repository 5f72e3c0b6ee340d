<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskList))
        Me.ListViewTask = New System.Windows.Forms.ListView
        Me.ImageListTask = New System.Windows.Forms.ImageList(Me.components)
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbArt = New System.Windows.Forms.ComboBox
        Me.cmbTaskPerson = New System.Windows.Forms.ComboBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TimerRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListViewTask
        '
        Me.ListViewTask.AllowColumnReorder = True
        Me.ListViewTask.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewTask.FullRowSelect = True
        Me.ListViewTask.HideSelection = False
        Me.ListViewTask.Location = New System.Drawing.Point(0, 25)
        Me.ListViewTask.Name = "ListViewTask"
        Me.ListViewTask.OwnerDraw = True
        Me.ListViewTask.ShowItemToolTips = True
        Me.ListViewTask.Size = New System.Drawing.Size(716, 465)
        Me.ListViewTask.SmallImageList = Me.ImageListTask
        Me.ListViewTask.TabIndex = 5
        Me.ListViewTask.UseCompatibleStateImageBehavior = False
        Me.ListViewTask.View = System.Windows.Forms.View.Details
        '
        'ImageListTask
        '
        Me.ImageListTask.ImageStream = CType(resources.GetObject("ImageListTask.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListTask.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListTask.Images.SetKeyName(0, "")
        Me.ImageListTask.Images.SetKeyName(1, "")
        Me.ImageListTask.Images.SetKeyName(2, "")
        Me.ImageListTask.Images.SetKeyName(3, "")
        Me.ImageListTask.Images.SetKeyName(4, "")
        Me.ImageListTask.Images.SetKeyName(5, "")
        Me.ImageListTask.Images.SetKeyName(6, "")
        Me.ImageListTask.Images.SetKeyName(7, "")
        Me.ImageListTask.Images.SetKeyName(8, "LAFrame")
        Me.ImageListTask.Images.SetKeyName(9, "LALinked")
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(208, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 16)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Art:"
        '
        'cmbArt
        '
        Me.cmbArt.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbArt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbArt.Location = New System.Drawing.Point(237, 1)
        Me.cmbArt.Name = "cmbArt"
        Me.cmbArt.Size = New System.Drawing.Size(154, 21)
        Me.cmbArt.TabIndex = 13
        '
        'cmbTaskPerson
        '
        Me.cmbTaskPerson.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTaskPerson.Location = New System.Drawing.Point(0, 1)
        Me.cmbTaskPerson.Name = "cmbTaskPerson"
        Me.cmbTaskPerson.Size = New System.Drawing.Size(192, 21)
        Me.cmbTaskPerson.TabIndex = 12
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmbArt)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.cmbTaskPerson)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(716, 25)
        Me.Panel1.TabIndex = 15
        '
        'TimerRefresh
        '
        Me.TimerRefresh.Interval = 500
        '
        'TaskList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ListViewTask)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "TaskList"
        Me.Size = New System.Drawing.Size(716, 490)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListViewTask As System.Windows.Forms.ListView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbArt As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTaskPerson As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents ImageListTask As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TimerRefresh As System.Windows.Forms.Timer

End Class
