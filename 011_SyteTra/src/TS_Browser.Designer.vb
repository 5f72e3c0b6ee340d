<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_Browser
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TS_Browser))
        Me.URIBar = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboURI = New System.Windows.Forms.ComboBox
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser
        Me.TS_ToolStrip1 = New SyteTra.TS_ToolStrip
        Me.btnBack = New System.Windows.Forms.ToolStripButton
        Me.btnForward = New System.Windows.Forms.ToolStripButton
        Me.btnRefresh = New System.Windows.Forms.ToolStripButton
        Me.btnStop = New System.Windows.Forms.ToolStripButton
        Me.btnHome = New System.Windows.Forms.ToolStripButton
        Me.btnSearch = New System.Windows.Forms.ToolStripButton
        Me.btnFileOpen = New System.Windows.Forms.ToolStripButton
        Me.btnSave = New System.Windows.Forms.ToolStripButton
        Me.btnPrint = New System.Windows.Forms.ToolStripButton
        Me.cboZoom = New System.Windows.Forms.ToolStripComboBox
        Me.btnExplorerViewStyle = New System.Windows.Forms.ToolStripDropDownButton
        Me.DetailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LargeIconsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.TileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.btn_Aktion1 = New System.Windows.Forms.ToolStripButton
        Me.btn_Aktion2 = New System.Windows.Forms.ToolStripButton
        Me.btn_Aktion3 = New System.Windows.Forms.ToolStripButton
        Me.URIBar.SuspendLayout()
        Me.TS_ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'URIBar
        '
        Me.URIBar.Controls.Add(Me.Label1)
        Me.URIBar.Controls.Add(Me.cboURI)
        Me.URIBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.URIBar.Location = New System.Drawing.Point(0, 25)
        Me.URIBar.Name = "URIBar"
        Me.URIBar.Size = New System.Drawing.Size(344, 27)
        Me.URIBar.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Adresse:"
        '
        'cboURI
        '
        Me.cboURI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboURI.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboURI.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.AllUrl
        Me.cboURI.Location = New System.Drawing.Point(57, 3)
        Me.cboURI.Name = "cboURI"
        Me.cboURI.Size = New System.Drawing.Size(287, 21)
        Me.cboURI.TabIndex = 0
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 52)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.ScriptErrorsSuppressed = False
        Me.WebBrowser1.Size = New System.Drawing.Size(344, 221)
        Me.WebBrowser1.TabIndex = 4
        '
        'TS_ToolStrip1
        '
        Me.TS_ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnBack, Me.btnForward, Me.btnRefresh, Me.btnStop, Me.btnHome, Me.btnSearch, Me.btnFileOpen, Me.btnSave, Me.btnPrint, Me.cboZoom, Me.btnExplorerViewStyle, Me.btn_Aktion1, Me.btn_Aktion2, Me.btn_Aktion3})
        Me.TS_ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.TS_ToolStrip1.Name = "TS_ToolStrip1"
        Me.TS_ToolStrip1.Size = New System.Drawing.Size(344, 25)
        Me.TS_ToolStrip1.TabIndex = 1
        Me.TS_ToolStrip1.Text = "TS_ToolStrip1"
        '
        'btnBack
        '
        Me.btnBack.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBack.Image = My.Resources.Resources.arrow_180_medium
        Me.btnBack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(23, 22)
        Me.btnBack.Text = "ToolStripButton1"
        '
        'btnForward
        '
        Me.btnForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnForward.Image = My.Resources.Resources.arrow_000_medium
        Me.btnForward.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnForward.Name = "btnForward"
        Me.btnForward.Size = New System.Drawing.Size(23, 22)
        Me.btnForward.Text = "ToolStripButton2"
        '
        'btnRefresh
        '
        Me.btnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRefresh.Image = My.Resources.Resources.arrow_circle_double_135
        Me.btnRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(23, 22)
        Me.btnRefresh.Text = "ToolStripButton1"
        '
        'btnStop
        '
        Me.btnStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStop.Image = My.Resources.Resources.cross_circle
        Me.btnStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(23, 22)
        Me.btnStop.Text = "ToolStripButton1"
        '
        'btnHome
        '
        Me.btnHome.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnHome.Image = My.Resources.Resources.home
        Me.btnHome.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHome.Name = "btnHome"
        Me.btnHome.Size = New System.Drawing.Size(23, 22)
        Me.btnHome.Text = "ToolStripButton1"
        '
        'btnSearch
        '
        Me.btnSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSearch.Image = My.Resources.Resources.magnifier
        Me.btnSearch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(23, 22)
        Me.btnSearch.Text = "ToolStripButton1"
        '
        'btnFileOpen
        '
        Me.btnFileOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFileOpen.Image = My.Resources.Resources.folder_horizontal_open
        Me.btnFileOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFileOpen.Name = "btnFileOpen"
        Me.btnFileOpen.Size = New System.Drawing.Size(23, 22)
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSave.Image = My.Resources.Resources.disk_black
        Me.btnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(23, 22)
        Me.btnSave.Text = "ToolStripButton1"
        '
        'btnPrint
        '
        Me.btnPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPrint.Image = My.Resources.Resources.printer
        Me.btnPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(23, 22)
        '
        'cboZoom
        '
        Me.cboZoom.Items.AddRange(New Object() {"25%", "50%", "75%", "100%", "125%", "150%", "200%", "400%"})
        Me.cboZoom.Name = "cboZoom"
        Me.cboZoom.Size = New System.Drawing.Size(75, 25)
        Me.cboZoom.Text = "100%"
        '
        'btnExplorerViewStyle
        '
        Me.btnExplorerViewStyle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExplorerViewStyle.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DetailsToolStripMenuItem, Me.LargeIconsToolStripMenuItem, Me.ToolStripMenuItem1, Me.TileToolStripMenuItem})
        Me.btnExplorerViewStyle.Image = My.Resources.Resources.application_icon
        Me.btnExplorerViewStyle.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExplorerViewStyle.MergeAction = System.Windows.Forms.MergeAction.Replace
        Me.btnExplorerViewStyle.Name = "btnExplorerViewStyle"
        Me.btnExplorerViewStyle.Size = New System.Drawing.Size(29, 22)
        Me.btnExplorerViewStyle.Text = "ToolStripDropDownButton1"
        '
        'DetailsToolStripMenuItem
        '
        Me.DetailsToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.DetailsToolStripMenuItem.Name = "DetailsToolStripMenuItem"
        Me.DetailsToolStripMenuItem.Size = New System.Drawing.Size(125, 22)
        Me.DetailsToolStripMenuItem.Text = "Details"
        '
        'LargeIconsToolStripMenuItem
        '
        Me.LargeIconsToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LargeIconsToolStripMenuItem.Name = "LargeIconsToolStripMenuItem"
        Me.LargeIconsToolStripMenuItem.Size = New System.Drawing.Size(125, 22)
        Me.LargeIconsToolStripMenuItem.Text = "Symbole"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(125, 22)
        Me.ToolStripMenuItem1.Text = "Liste"
        '
        'TileToolStripMenuItem
        '
        Me.TileToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TileToolStripMenuItem.Name = "TileToolStripMenuItem"
        Me.TileToolStripMenuItem.Size = New System.Drawing.Size(125, 22)
        Me.TileToolStripMenuItem.Text = "Kacheln"
        '
        'btn_Aktion1
        '
        Me.btn_Aktion1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btn_Aktion1.Image = My.Resources.Resources.Right1
        Me.btn_Aktion1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_Aktion1.Name = "btn_Aktion1"
        Me.btn_Aktion1.Size = New System.Drawing.Size(47, 17)
        Me.btn_Aktion1.Text = "Aktion1"
        Me.btn_Aktion1.Visible = False
        '
        'btn_Aktion2
        '
        Me.btn_Aktion2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btn_Aktion2.Image = CType(resources.GetObject("btn_Aktion2.Image"), System.Drawing.Image)
        Me.btn_Aktion2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_Aktion2.Name = "btn_Aktion2"
        Me.btn_Aktion2.Size = New System.Drawing.Size(47, 17)
        Me.btn_Aktion2.Text = "Aktion2"
        Me.btn_Aktion2.Visible = False
        '
        'btn_Aktion3
        '
        Me.btn_Aktion3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btn_Aktion3.Image = CType(resources.GetObject("btn_Aktion3.Image"), System.Drawing.Image)
        Me.btn_Aktion3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_Aktion3.Name = "btn_Aktion3"
        Me.btn_Aktion3.Size = New System.Drawing.Size(47, 17)
        Me.btn_Aktion3.Text = "Aktion3"
        Me.btn_Aktion3.Visible = False
        '
        'TS_Browser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.URIBar)
        Me.Controls.Add(Me.TS_ToolStrip1)
        Me.Name = "TS_Browser"
        Me.Size = New System.Drawing.Size(344, 273)
        Me.URIBar.ResumeLayout(False)
        Me.URIBar.PerformLayout()
        Me.TS_ToolStrip1.ResumeLayout(False)
        Me.TS_ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnBack As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnForward As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnHome As System.Windows.Forms.ToolStripButton
    Friend WithEvents URIBar As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboURI As System.Windows.Forms.ComboBox
    Friend WithEvents btnSearch As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents btnPrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents cboZoom As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnFileOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents TS_ToolStrip1 As SyteTra.TS_ToolStrip
    Friend WithEvents btnExplorerViewStyle As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LargeIconsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DetailsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btn_Aktion1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_Aktion2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_Aktion3 As System.Windows.Forms.ToolStripButton

End Class
