<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_ListSelector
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TS_ListSelector))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ListView_B = New SyteTra.DragAndDropListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.Label_B = New System.Windows.Forms.Label()
        Me.Label_A = New System.Windows.Forms.Label()
        Me.ListView_A = New SyteTra.DragAndDropListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.MoveAll_B_to_A_Button = New System.Windows.Forms.Button()
        Me.MoveSel_B_to_A_Button = New System.Windows.Forms.Button()
        Me.MoveSel_A_to_B_Button = New System.Windows.Forms.Button()
        Me.MoveAll_A_to_B_Button = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ListView_B, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label_B, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label_A, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ListView_A, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 1, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(539, 380)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'ListView_B
        '
        Me.ListView_B.AllowDrop = True
        Me.ListView_B.AllowReorder = True
        Me.ListView_B.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4})
        Me.ListView_B.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView_B.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListView_B.LineColor = System.Drawing.Color.Red
        Me.ListView_B.Location = New System.Drawing.Point(295, 21)
        Me.ListView_B.Name = "ListView_B"
        Me.ListView_B.OwnerDraw = True
        Me.ListView_B.Size = New System.Drawing.Size(241, 356)
        Me.ListView_B.SmallImageList = Me.ImageList
        Me.ListView_B.TabIndex = 6
        Me.ListView_B.UseCompatibleStateImageBehavior = False
        Me.ListView_B.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Objekte"
        Me.ColumnHeader4.Width = 232
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "icon_16x16_mitarbeiter.png")
        Me.ImageList.Images.SetKeyName(1, "icon_16x16_mitarbeiterGray.png")
        '
        'Label_B
        '
        Me.Label_B.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label_B.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_B.Location = New System.Drawing.Point(295, 0)
        Me.Label_B.Name = "Label_B"
        Me.Label_B.Size = New System.Drawing.Size(241, 18)
        Me.Label_B.TabIndex = 2
        Me.Label_B.Text = "Alle ausgewählten Objekte"
        Me.Label_B.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label_A
        '
        Me.Label_A.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label_A.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_A.Location = New System.Drawing.Point(3, 0)
        Me.Label_A.Name = "Label_A"
        Me.Label_A.Size = New System.Drawing.Size(240, 18)
        Me.Label_A.TabIndex = 0
        Me.Label_A.Text = "Alle möglichen Objekte"
        Me.Label_A.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'ListView_A
        '
        Me.ListView_A.AllowDrop = True
        Me.ListView_A.AllowReorder = True
        Me.ListView_A.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.ListView_A.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView_A.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListView_A.LineColor = System.Drawing.Color.Red
        Me.ListView_A.Location = New System.Drawing.Point(3, 21)
        Me.ListView_A.Name = "ListView_A"
        Me.ListView_A.OwnerDraw = True
        Me.ListView_A.Size = New System.Drawing.Size(240, 356)
        Me.ListView_A.SmallImageList = Me.ImageList
        Me.ListView_A.TabIndex = 3
        Me.ListView_A.UseCompatibleStateImageBehavior = False
        Me.ListView_A.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Objekte"
        Me.ColumnHeader1.Width = 232
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.MoveAll_B_to_A_Button, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.MoveSel_B_to_A_Button, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.MoveSel_A_to_B_Button, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.MoveAll_A_to_B_Button, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(249, 21)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 6
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(40, 356)
        Me.TableLayoutPanel2.TabIndex = 7
        '
        'MoveAll_B_to_A_Button
        '
        Me.MoveAll_B_to_A_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MoveAll_B_to_A_Button.FlatAppearance.BorderSize = 0
        Me.MoveAll_B_to_A_Button.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MoveAll_B_to_A_Button.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.MoveAll_B_to_A_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.MoveAll_B_to_A_Button.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MoveAll_B_to_A_Button.Location = New System.Drawing.Point(3, 211)
        Me.MoveAll_B_to_A_Button.Name = "MoveAll_B_to_A_Button"
        Me.MoveAll_B_to_A_Button.Size = New System.Drawing.Size(34, 24)
        Me.MoveAll_B_to_A_Button.TabIndex = 4
        Me.MoveAll_B_to_A_Button.Text = "<<"
        Me.MoveAll_B_to_A_Button.UseVisualStyleBackColor = True
        '
        'MoveSel_B_to_A_Button
        '
        Me.MoveSel_B_to_A_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MoveSel_B_to_A_Button.FlatAppearance.BorderSize = 0
        Me.MoveSel_B_to_A_Button.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MoveSel_B_to_A_Button.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.MoveSel_B_to_A_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.MoveSel_B_to_A_Button.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MoveSel_B_to_A_Button.Location = New System.Drawing.Point(3, 181)
        Me.MoveSel_B_to_A_Button.Name = "MoveSel_B_to_A_Button"
        Me.MoveSel_B_to_A_Button.Size = New System.Drawing.Size(34, 24)
        Me.MoveSel_B_to_A_Button.TabIndex = 3
        Me.MoveSel_B_to_A_Button.Text = "<"
        Me.MoveSel_B_to_A_Button.UseVisualStyleBackColor = True
        '
        'MoveSel_A_to_B_Button
        '
        Me.MoveSel_A_to_B_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MoveSel_A_to_B_Button.FlatAppearance.BorderSize = 0
        Me.MoveSel_A_to_B_Button.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MoveSel_A_to_B_Button.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.MoveSel_A_to_B_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.MoveSel_A_to_B_Button.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MoveSel_A_to_B_Button.Location = New System.Drawing.Point(3, 151)
        Me.MoveSel_A_to_B_Button.Name = "MoveSel_A_to_B_Button"
        Me.MoveSel_A_to_B_Button.Size = New System.Drawing.Size(34, 24)
        Me.MoveSel_A_to_B_Button.TabIndex = 2
        Me.MoveSel_A_to_B_Button.Text = ">"
        Me.MoveSel_A_to_B_Button.UseVisualStyleBackColor = True
        '
        'MoveAll_A_to_B_Button
        '
        Me.MoveAll_A_to_B_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MoveAll_A_to_B_Button.FlatAppearance.BorderSize = 0
        Me.MoveAll_A_to_B_Button.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MoveAll_A_to_B_Button.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.MoveAll_A_to_B_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.MoveAll_A_to_B_Button.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MoveAll_A_to_B_Button.Location = New System.Drawing.Point(3, 121)
        Me.MoveAll_A_to_B_Button.Name = "MoveAll_A_to_B_Button"
        Me.MoveAll_A_to_B_Button.Size = New System.Drawing.Size(34, 24)
        Me.MoveAll_A_to_B_Button.TabIndex = 0
        Me.MoveAll_A_to_B_Button.Text = ">>"
        Me.MoveAll_A_to_B_Button.UseVisualStyleBackColor = True
        '
        'TS_ListSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "TS_ListSelector"
        Me.Size = New System.Drawing.Size(539, 380)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label_B As System.Windows.Forms.Label
    Friend WithEvents Label_A As System.Windows.Forms.Label
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MoveAll_B_to_A_Button As System.Windows.Forms.Button
    Friend WithEvents MoveSel_B_to_A_Button As System.Windows.Forms.Button
    Friend WithEvents MoveSel_A_to_B_Button As System.Windows.Forms.Button
    Friend WithEvents MoveAll_A_to_B_Button As System.Windows.Forms.Button
    Public WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents ListView_A As SyteTra.DragAndDropListView
    Public WithEvents ListView_B As SyteTra.DragAndDropListView

End Class
