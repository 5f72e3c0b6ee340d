<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Calender
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Calender))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ViewType_ToolStripButton = New System.Windows.Forms.ToolStripSplitButton()
        Me.TagesansichtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PlaneransichtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AuftragsansichtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowAuftragList_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.View31_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.View7_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.View1_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Back_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripLabel()
        Me.ToDay_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Next_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Save_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.Planer_TableView1 = New TELVOVAN.planer_TableView()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewType_ToolStripButton, Me.ShowAuftragList_ToolStripButton, Me.View31_ToolStripButton, Me.View7_ToolStripButton, Me.View1_ToolStripButton, Me.ToolStripSeparator1, Me.Back_ToolStripButton, Me.ToolStripSeparator3, Me.ToDay_ToolStripButton, Me.Next_ToolStripButton, Me.ToolStripSeparator2, Me.Save_ToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(580, 25)
        Me.ToolStrip1.TabIndex = 24
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ViewType_ToolStripButton
        '
        Me.ViewType_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ViewType_ToolStripButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TagesansichtToolStripMenuItem, Me.PlaneransichtToolStripMenuItem, Me.AuftragsansichtToolStripMenuItem})
        Me.ViewType_ToolStripButton.Image = CType(resources.GetObject("ViewType_ToolStripButton.Image"), System.Drawing.Image)
        Me.ViewType_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ViewType_ToolStripButton.Name = "ViewType_ToolStripButton"
        Me.ViewType_ToolStripButton.Size = New System.Drawing.Size(32, 22)
        Me.ViewType_ToolStripButton.Text = "k"
        Me.ViewType_ToolStripButton.Visible = False
        '
        'TagesansichtToolStripMenuItem
        '
        Me.TagesansichtToolStripMenuItem.Image = CType(resources.GetObject("TagesansichtToolStripMenuItem.Image"), System.Drawing.Image)
        Me.TagesansichtToolStripMenuItem.Name = "TagesansichtToolStripMenuItem"
        Me.TagesansichtToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.TagesansichtToolStripMenuItem.Tag = "1"
        Me.TagesansichtToolStripMenuItem.Text = "Kalenderansicht"
        '
        'PlaneransichtToolStripMenuItem
        '
        Me.PlaneransichtToolStripMenuItem.Image = CType(resources.GetObject("PlaneransichtToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PlaneransichtToolStripMenuItem.Name = "PlaneransichtToolStripMenuItem"
        Me.PlaneransichtToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.PlaneransichtToolStripMenuItem.Tag = "2"
        Me.PlaneransichtToolStripMenuItem.Text = "Planeransicht / Personen"
        '
        'AuftragsansichtToolStripMenuItem
        '
        Me.AuftragsansichtToolStripMenuItem.Image = CType(resources.GetObject("AuftragsansichtToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AuftragsansichtToolStripMenuItem.Name = "AuftragsansichtToolStripMenuItem"
        Me.AuftragsansichtToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.AuftragsansichtToolStripMenuItem.Tag = "3"
        Me.AuftragsansichtToolStripMenuItem.Text = "Planeransicht / Aufträge "
        '
        'ShowAuftragList_ToolStripButton
        '
        Me.ShowAuftragList_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShowAuftragList_ToolStripButton.Image = CType(resources.GetObject("ShowAuftragList_ToolStripButton.Image"), System.Drawing.Image)
        Me.ShowAuftragList_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShowAuftragList_ToolStripButton.Name = "ShowAuftragList_ToolStripButton"
        Me.ShowAuftragList_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ShowAuftragList_ToolStripButton.Text = "Liste der Aufträge anzeigen"
        Me.ShowAuftragList_ToolStripButton.Visible = False
        '
        'View31_ToolStripButton
        '
        Me.View31_ToolStripButton.CheckOnClick = True
        Me.View31_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.View31_ToolStripButton.Image = My.Resources.Resources.icon_16x16_calendar_view_month
        Me.View31_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.View31_ToolStripButton.Name = "View31_ToolStripButton"
        Me.View31_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.View31_ToolStripButton.Text = "31"
        Me.View31_ToolStripButton.ToolTipText = "Monatsansicht"
        '
        'View7_ToolStripButton
        '
        Me.View7_ToolStripButton.CheckOnClick = True
        Me.View7_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.View7_ToolStripButton.Image = My.Resources.Resources.icon_16x16_calendar_view_week_7
        Me.View7_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.View7_ToolStripButton.Name = "View7_ToolStripButton"
        Me.View7_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.View7_ToolStripButton.Text = "7"
        Me.View7_ToolStripButton.ToolTipText = "Wochenansicht"
        '
        'View1_ToolStripButton
        '
        Me.View1_ToolStripButton.CheckOnClick = True
        Me.View1_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.View1_ToolStripButton.Image = My.Resources.Resources.icon_16x16_calendar_view_day
        Me.View1_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.View1_ToolStripButton.Name = "View1_ToolStripButton"
        Me.View1_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.View1_ToolStripButton.Text = "1"
        Me.View1_ToolStripButton.ToolTipText = "Tagesansicht"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'Back_ToolStripButton
        '
        Me.Back_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Back_ToolStripButton.Image = My.Resources.Resources.icon_16x16_zurueck
        Me.Back_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Back_ToolStripButton.Name = "Back_ToolStripButton"
        Me.Back_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.Back_ToolStripButton.Text = "Zurück"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(200, 25)
        '
        'ToDay_ToolStripButton
        '
        Me.ToDay_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToDay_ToolStripButton.Image = My.Resources.Resources.icon_16x16_heute1
        Me.ToDay_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToDay_ToolStripButton.Name = "ToDay_ToolStripButton"
        Me.ToDay_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ToDay_ToolStripButton.Text = "Heute"
        '
        'Next_ToolStripButton
        '
        Me.Next_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Next_ToolStripButton.Image = My.Resources.Resources.icon_16x16_vorwaerts
        Me.Next_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Next_ToolStripButton.Name = "Next_ToolStripButton"
        Me.Next_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.Next_ToolStripButton.Text = "Vor"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'Save_ToolStripButton
        '
        Me.Save_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Save_ToolStripButton.Image = CType(resources.GetObject("Save_ToolStripButton.Image"), System.Drawing.Image)
        Me.Save_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Save_ToolStripButton.Name = "Save_ToolStripButton"
        Me.Save_ToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.Save_ToolStripButton.Text = "Speichern"
        Me.Save_ToolStripButton.Visible = False
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Location = New System.Drawing.Point(351, 3)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(185, 20)
        Me.DateTimePicker1.TabIndex = 26
        '
        'Planer_TableView1
        '
        Me.Planer_TableView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Planer_TableView1.Location = New System.Drawing.Point(0, 25)
        Me.Planer_TableView1.Name = "Planer_TableView1"
        Me.Planer_TableView1.Size = New System.Drawing.Size(580, 344)
        Me.Planer_TableView1.TabIndex = 25
        '
        'Calender
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DateTimePicker1)
        Me.Controls.Add(Me.Planer_TableView1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "Calender"
        Me.Size = New System.Drawing.Size(580, 369)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ViewType_ToolStripButton As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents TagesansichtToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PlaneransichtToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AuftragsansichtToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowAuftragList_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents View31_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents View7_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents View1_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Back_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToDay_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Next_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Save_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Planer_TableView1 As TELVOVAN.planer_TableView
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripLabel

End Class
