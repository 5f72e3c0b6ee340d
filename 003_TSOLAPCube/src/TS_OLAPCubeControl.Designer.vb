<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_OLAPCubeControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TS_OLAPCubeControl))
        Dim StyleSheet2 As PerpetuumSoft.Olap.StyleSheet = New PerpetuumSoft.Olap.StyleSheet
        Dim CellStyle1 As PerpetuumSoft.Olap.CellStyle = New PerpetuumSoft.Olap.CellStyle
        Dim CellStyle2 As PerpetuumSoft.Olap.CellStyle = New PerpetuumSoft.Olap.CellStyle
        Dim CellBorder1 As PerpetuumSoft.Olap.CellBorder = New PerpetuumSoft.Olap.CellBorder
        Dim CellStyle3 As PerpetuumSoft.Olap.CellStyle = New PerpetuumSoft.Olap.CellStyle
        Dim CellStyle4 As PerpetuumSoft.Olap.CellStyle = New PerpetuumSoft.Olap.CellStyle
        Dim CellStyle5 As PerpetuumSoft.Olap.CellStyle = New PerpetuumSoft.Olap.CellStyle
        Dim CellStyle6 As PerpetuumSoft.Olap.CellStyle = New PerpetuumSoft.Olap.CellStyle
        Dim CellStyle7 As PerpetuumSoft.Olap.CellStyle = New PerpetuumSoft.Olap.CellStyle
        Dim CellStyle8 As PerpetuumSoft.Olap.CellStyle = New PerpetuumSoft.Olap.CellStyle
        Dim CellStyle9 As PerpetuumSoft.Olap.CellStyle = New PerpetuumSoft.Olap.CellStyle
        Dim CellStyle10 As PerpetuumSoft.Olap.CellStyle = New PerpetuumSoft.Olap.CellStyle
        Me.DataCube1 = New PerpetuumSoft.Olap.DataCube
        Me.DataCubeGrid1 = New PerpetuumSoft.Olap.Windows.Forms.DataCubeGrid
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btnSave = New System.Windows.Forms.ToolStripButton
        Me.btnSaveNew = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.cboLayouts = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.btn_ClearFilters = New System.Windows.Forms.ToolStripButton
        Me.cboGenerateContactHandler = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataCube1
        '
        Me.DataCube1.Footer = Nothing
        Me.DataCube1.Header = Nothing
        Me.DataCube1.Layout = resources.GetString("DataCube1.Layout")
        Me.DataCube1.PageFooter = Nothing
        Me.DataCube1.PageHeader = Nothing
        Me.DataCube1.ShowSingleFact = True
        CellStyle1.BackColor = System.Drawing.Color.Black
        CellStyle1.ForeColor = System.Drawing.Color.White
        StyleSheet2.ActiveCellStyle = CellStyle1
        CellStyle2.Font = New System.Drawing.Font("Arial", 10.0!)
        StyleSheet2.EvenRowFactStyle = CellStyle2
        StyleSheet2.FactBorder = CellBorder1
        CellStyle3.Font = New System.Drawing.Font("Arial", 10.0!)
        StyleSheet2.FieldCaptionStyle = CellStyle3
        CellStyle4.Font = New System.Drawing.Font("Arial", 10.0!)
        StyleSheet2.GroupTotalStyle = CellStyle4
        CellStyle5.Font = New System.Drawing.Font("Arial", 10.0!)
        StyleSheet2.MainTotalStyle = CellStyle5
        StyleSheet2.Name = ""
        StyleSheet2.OddRowFactStyle = CellStyle6
        StyleSheet2.TableCaptionStyle = CellStyle7
        CellStyle8.Font = New System.Drawing.Font("Arial", 10.0!)
        StyleSheet2.TotalStyle = CellStyle8
        CellStyle9.Font = New System.Drawing.Font("Arial", 10.0!)
        StyleSheet2.XDimensionStyle = CellStyle9
        CellStyle10.Font = New System.Drawing.Font("Arial", 10.0!)
        StyleSheet2.YDimensionStyle = CellStyle10
        Me.DataCube1.StyleSheet = StyleSheet2
        '
        'DataCubeGrid1
        '
        Me.DataCubeGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataCubeGrid1.AutoScroll = True
        Me.DataCubeGrid1.AutoScrollMargin = New System.Drawing.Size(10, 10)
        Me.DataCubeGrid1.Cursor = System.Windows.Forms.Cursors.Default
        Me.DataCubeGrid1.Location = New System.Drawing.Point(0, 28)
        Me.DataCubeGrid1.Name = "DataCubeGrid1"
        Me.DataCubeGrid1.Size = New System.Drawing.Size(747, 475)
        Me.DataCubeGrid1.Source = Me.DataCube1
        Me.DataCubeGrid1.TabIndex = 0
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSave, Me.btnSaveNew, Me.ToolStripSeparator1, Me.cboLayouts, Me.ToolStripSeparator2, Me.btn_ClearFilters, Me.cboGenerateContactHandler})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(750, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(35, 22)
        Me.btnSave.Text = "Save"
        '
        'btnSaveNew
        '
        Me.btnSaveNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSaveNew.Image = CType(resources.GetObject("btnSaveNew.Image"), System.Drawing.Image)
        Me.btnSaveNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSaveNew.Name = "btnSaveNew"
        Me.btnSaveNew.Size = New System.Drawing.Size(76, 22)
        Me.btnSaveNew.Text = "Save as New"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'cboLayouts
        '
        Me.cboLayouts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLayouts.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboLayouts.Name = "cboLayouts"
        Me.cboLayouts.Size = New System.Drawing.Size(240, 25)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'btn_ClearFilters
        '
        Me.btn_ClearFilters.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btn_ClearFilters.Image = CType(resources.GetObject("btn_ClearFilters.Image"), System.Drawing.Image)
        Me.btn_ClearFilters.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_ClearFilters.Name = "btn_ClearFilters"
        Me.btn_ClearFilters.Size = New System.Drawing.Size(81, 22)
        Me.btn_ClearFilters.Text = "Filter löschen"
        '
        'cboGenerateContactHandler
        '
        Me.cboGenerateContactHandler.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.cboGenerateContactHandler.Name = "cboGenerateContactHandler"
        Me.cboGenerateContactHandler.Size = New System.Drawing.Size(68, 22)
        Me.cboGenerateContactHandler.Text = "Aktionen"
        '
        'TS_OLAPCubeControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.DataCubeGrid1)
        Me.Name = "TS_OLAPCubeControl"
        Me.Size = New System.Drawing.Size(750, 506)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataCube1 As PerpetuumSoft.Olap.DataCube
    Friend WithEvents DataCubeGrid1 As PerpetuumSoft.Olap.Windows.Forms.DataCubeGrid
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSaveNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents cboLayouts As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btn_ClearFilters As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cboGenerateContactHandler As System.Windows.Forms.ToolStripDropDownButton

End Class
