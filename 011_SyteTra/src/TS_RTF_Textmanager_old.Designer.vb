<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_RTF_Textmanager_old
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TS_RTF_Textmanager_old))
        Me._RTF_Box = New System.Windows.Forms.RichTextBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AusschneidenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KopierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EinfügenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.UnDO_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReDo_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Delete_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New SyteTra.TS_ToolStrip()
        Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.NewToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PrintToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.CutToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.CopyToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PasteToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Font_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ForeColor_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Alignment_Left_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Alignment_Center_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Alignment_Right_ToolStripButtonToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_RTF_Box
        '
        Me._RTF_Box.AcceptsTab = True
        Me._RTF_Box.ContextMenuStrip = Me.ContextMenuStrip1
        Me._RTF_Box.Dock = System.Windows.Forms.DockStyle.Fill
        Me._RTF_Box.Location = New System.Drawing.Point(0, 25)
        Me._RTF_Box.Name = "_RTF_Box"
        Me._RTF_Box.Size = New System.Drawing.Size(474, 242)
        Me._RTF_Box.TabIndex = 1
        Me._RTF_Box.Text = ""
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AusschneidenToolStripMenuItem, Me.KopierenToolStripMenuItem, Me.EinfügenToolStripMenuItem, Me.ToolStripMenuItem1, Me.UnDO_ToolStripMenuItem, Me.ReDo_ToolStripMenuItem, Me.ToolStripMenuItem2, Me.Delete_ToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(164, 148)
        '
        'AusschneidenToolStripMenuItem
        '
        Me.AusschneidenToolStripMenuItem.Name = "AusschneidenToolStripMenuItem"
        Me.AusschneidenToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.AusschneidenToolStripMenuItem.Text = "Ausschneiden"
        '
        'KopierenToolStripMenuItem
        '
        Me.KopierenToolStripMenuItem.Name = "KopierenToolStripMenuItem"
        Me.KopierenToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.KopierenToolStripMenuItem.Text = "Kopieren"
        '
        'EinfügenToolStripMenuItem
        '
        Me.EinfügenToolStripMenuItem.Name = "EinfügenToolStripMenuItem"
        Me.EinfügenToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.EinfügenToolStripMenuItem.Text = "Einfügen"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(160, 6)
        '
        'UnDO_ToolStripMenuItem
        '
        Me.UnDO_ToolStripMenuItem.Name = "UnDO_ToolStripMenuItem"
        Me.UnDO_ToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.UnDO_ToolStripMenuItem.Text = "Rückgänig machen"
        '
        'ReDo_ToolStripMenuItem
        '
        Me.ReDo_ToolStripMenuItem.Name = "ReDo_ToolStripMenuItem"
        Me.ReDo_ToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.ReDo_ToolStripMenuItem.Text = "Wiederherstellen"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(160, 6)
        '
        'Delete_ToolStripMenuItem
        '
        Me.Delete_ToolStripMenuItem.Name = "Delete_ToolStripMenuItem"
        Me.Delete_ToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.Delete_ToolStripMenuItem.Text = "Löschen"
        Me.Delete_ToolStripMenuItem.Visible = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveToolStripButton, Me.NewToolStripButton, Me.OpenToolStripButton, Me.PrintToolStripButton, Me.toolStripSeparator, Me.CutToolStripButton, Me.CopyToolStripButton, Me.PasteToolStripButton, Me.toolStripSeparator1, Me.HelpToolStripButton, Me.ToolStripSeparator2, Me.Font_ToolStripButton, Me.ForeColor_ToolStripButton, Me.ToolStripSeparator3, Me.Alignment_Left_ToolStripButton, Me.Alignment_Center_ToolStripButton, Me.Alignment_Right_ToolStripButtonToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(474, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'SaveToolStripButton
        '
        Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveToolStripButton.Image = CType(resources.GetObject("SaveToolStripButton.Image"), System.Drawing.Image)
        Me.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripButton.Name = "SaveToolStripButton"
        Me.SaveToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.SaveToolStripButton.Text = "Speichern"
        Me.SaveToolStripButton.Visible = False
        '
        'NewToolStripButton
        '
        Me.NewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NewToolStripButton.Image = CType(resources.GetObject("NewToolStripButton.Image"), System.Drawing.Image)
        Me.NewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NewToolStripButton.Name = "NewToolStripButton"
        Me.NewToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.NewToolStripButton.Text = "Neu"
        Me.NewToolStripButton.Visible = False
        '
        'OpenToolStripButton
        '
        Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenToolStripButton.Image = CType(resources.GetObject("OpenToolStripButton.Image"), System.Drawing.Image)
        Me.OpenToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripButton.Name = "OpenToolStripButton"
        Me.OpenToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.OpenToolStripButton.Text = "Öffnen"
        Me.OpenToolStripButton.Visible = False
        '
        'PrintToolStripButton
        '
        Me.PrintToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PrintToolStripButton.Image = CType(resources.GetObject("PrintToolStripButton.Image"), System.Drawing.Image)
        Me.PrintToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintToolStripButton.Name = "PrintToolStripButton"
        Me.PrintToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.PrintToolStripButton.Text = "Drucken"
        Me.PrintToolStripButton.Visible = False
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'CutToolStripButton
        '
        Me.CutToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CutToolStripButton.Image = CType(resources.GetObject("CutToolStripButton.Image"), System.Drawing.Image)
        Me.CutToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CutToolStripButton.Name = "CutToolStripButton"
        Me.CutToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.CutToolStripButton.Text = "Ausschneiden"
        '
        'CopyToolStripButton
        '
        Me.CopyToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CopyToolStripButton.Image = CType(resources.GetObject("CopyToolStripButton.Image"), System.Drawing.Image)
        Me.CopyToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyToolStripButton.Name = "CopyToolStripButton"
        Me.CopyToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.CopyToolStripButton.Text = "Kopieren"
        '
        'PasteToolStripButton
        '
        Me.PasteToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PasteToolStripButton.Image = CType(resources.GetObject("PasteToolStripButton.Image"), System.Drawing.Image)
        Me.PasteToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PasteToolStripButton.Name = "PasteToolStripButton"
        Me.PasteToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.PasteToolStripButton.Text = "Einfügen"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        Me.toolStripSeparator1.Visible = False
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpToolStripButton.Image = CType(resources.GetObject("HelpToolStripButton.Image"), System.Drawing.Image)
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.HelpToolStripButton.Text = "Hilfe"
        Me.HelpToolStripButton.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'Font_ToolStripButton
        '
        Me.Font_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Font_ToolStripButton.Image = CType(resources.GetObject("Font_ToolStripButton.Image"), System.Drawing.Image)
        Me.Font_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Font_ToolStripButton.Name = "Font_ToolStripButton"
        Me.Font_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.Font_ToolStripButton.Text = "Schriftart"
        '
        'ForeColor_ToolStripButton
        '
        Me.ForeColor_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ForeColor_ToolStripButton.Image = CType(resources.GetObject("ForeColor_ToolStripButton.Image"), System.Drawing.Image)
        Me.ForeColor_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ForeColor_ToolStripButton.Name = "ForeColor_ToolStripButton"
        Me.ForeColor_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ForeColor_ToolStripButton.Text = "Schriftfarbe"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'Alignment_Left_ToolStripButton
        '
        Me.Alignment_Left_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Alignment_Left_ToolStripButton.Image = CType(resources.GetObject("Alignment_Left_ToolStripButton.Image"), System.Drawing.Image)
        Me.Alignment_Left_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Alignment_Left_ToolStripButton.Name = "Alignment_Left_ToolStripButton"
        Me.Alignment_Left_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.Alignment_Left_ToolStripButton.Text = "Linksbündig"
        '
        'Alignment_Center_ToolStripButton
        '
        Me.Alignment_Center_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Alignment_Center_ToolStripButton.Image = CType(resources.GetObject("Alignment_Center_ToolStripButton.Image"), System.Drawing.Image)
        Me.Alignment_Center_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Alignment_Center_ToolStripButton.Name = "Alignment_Center_ToolStripButton"
        Me.Alignment_Center_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.Alignment_Center_ToolStripButton.Text = "Zentriert"
        '
        'Alignment_Right_ToolStripButtonToolStripButton
        '
        Me.Alignment_Right_ToolStripButtonToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Alignment_Right_ToolStripButtonToolStripButton.Image = CType(resources.GetObject("Alignment_Right_ToolStripButtonToolStripButton.Image"), System.Drawing.Image)
        Me.Alignment_Right_ToolStripButtonToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Alignment_Right_ToolStripButtonToolStripButton.Name = "Alignment_Right_ToolStripButtonToolStripButton"
        Me.Alignment_Right_ToolStripButtonToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.Alignment_Right_ToolStripButtonToolStripButton.Text = "Rechtsbündig"
        '
        'TS_RTF_Textmanager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._RTF_Box)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "TS_RTF_Textmanager"
        Me.Size = New System.Drawing.Size(474, 267)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NewToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CutToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CopyToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PasteToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HelpToolStripButton As System.Windows.Forms.ToolStripButton
    Public WithEvents _RTF_Box As System.Windows.Forms.RichTextBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AusschneidenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KopierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EinfügenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Delete_ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStrip1 As TS_ToolStrip
    Friend WithEvents Font_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ForeColor_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Alignment_Left_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Alignment_Center_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Alignment_Right_ToolStripButtonToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents UnDO_ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReDo_ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator

End Class
