<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_ReportViewer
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
        Dim ExtraParameters4 As PerpetuumSoft.Reporting.Export.ExtraParameters = New PerpetuumSoft.Reporting.Export.ExtraParameters
        Dim ExtraParameters1 As PerpetuumSoft.Reporting.Export.ExtraParameters = New PerpetuumSoft.Reporting.Export.ExtraParameters
        Dim ExtraParameters5 As PerpetuumSoft.Reporting.Export.ExtraParameters = New PerpetuumSoft.Reporting.Export.ExtraParameters
        Dim ExtraParameters8 As PerpetuumSoft.Reporting.Export.ExtraParameters = New PerpetuumSoft.Reporting.Export.ExtraParameters
        Dim ExtraParameters9 As PerpetuumSoft.Reporting.Export.ExtraParameters = New PerpetuumSoft.Reporting.Export.ExtraParameters
        Dim ExtraParameters2 As PerpetuumSoft.Reporting.Export.ExtraParameters = New PerpetuumSoft.Reporting.Export.ExtraParameters
        Dim ExtraParameters6 As PerpetuumSoft.Reporting.Export.ExtraParameters = New PerpetuumSoft.Reporting.Export.ExtraParameters
        Dim ExtraParameters7 As PerpetuumSoft.Reporting.Export.ExtraParameters = New PerpetuumSoft.Reporting.Export.ExtraParameters
        Me.ReportViewer1 = New PerpetuumSoft.Reporting.View.ReportViewer
        Me.ExcelExportFilter1 = New PerpetuumSoft.Reporting.Export.Excel.ExcelExportFilter(Me.components)
        Me.HtmlExportFilter1 = New PerpetuumSoft.Reporting.Export.Html.HtmlExportFilter(Me.components)
        Me.PdfExportFilter1 = New PerpetuumSoft.Reporting.Export.Pdf.PdfExportFilter(Me.components)
        Me.ExcelXmlExportFilter1 = New PerpetuumSoft.Reporting.Export.ExcelXml.ExcelXmlExportFilter(Me.components)
        Me.CsvExportFilter1 = New PerpetuumSoft.Reporting.Export.Csv.CsvExportFilter(Me.components)
        Me.RtfExportFilter1 = New PerpetuumSoft.Reporting.Export.Rtf.RtfExportFilter(Me.components)
        Me.XpsExportFilter1 = New PerpetuumSoft.Reporting.Export.Xps.XpsExportFilter(Me.components)
        Me.ExcelOpenXMLExportFilter = New PerpetuumSoft.Reporting.Export.OpenXML.ExcelExportFilter(Me.components)
        Me.SuspendLayout()
        '
        'ReportViewer1
        '
        Me.ReportViewer1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportViewer1.BackColor = System.Drawing.SystemColors.Control
        Me.ReportViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportViewer1.Location = New System.Drawing.Point(0, 0)
        Me.ReportViewer1.Name = "ReportViewer1"
        Me.ReportViewer1.PageIndex = 0
        Me.ReportViewer1.Size = New System.Drawing.Size(901, 527)
        Me.ReportViewer1.SplashForm = Nothing
        Me.ReportViewer1.TabIndex = 0
        Me.ReportViewer1.ViewMode = PerpetuumSoft.Reporting.View.ViewMode.ContinuousPage
        '
        'ExcelExportFilter1
        '
        Me.ExcelExportFilter1.ExtraParameters = ExtraParameters4
        Me.ExcelExportFilter1.WithoutPageBreaks = False
        '
        'HtmlExportFilter1
        '
        Me.HtmlExportFilter1.ExtraParameters = ExtraParameters1
        '
        'PdfExportFilter1
        '
        Me.PdfExportFilter1.ChangePermissionsPassword = Nothing
        Me.PdfExportFilter1.Compress = True
        Me.PdfExportFilter1.ExtraParameters = ExtraParameters5
        Me.PdfExportFilter1.UserPassword = Nothing
        '
        'ExcelXmlExportFilter1
        '
        Me.ExcelXmlExportFilter1.ExtraParameters = ExtraParameters8
        '
        'CsvExportFilter1
        '
        Me.CsvExportFilter1.ExtraParameters = ExtraParameters9
        '
        'RtfExportFilter1
        '
        Me.RtfExportFilter1.ExtraParameters = ExtraParameters2
        '
        'XpsExportFilter1
        '
        Me.XpsExportFilter1.ExtraParameters = ExtraParameters6
        '
        'ExcelOpenXMLExportFilter
        '
        Me.ExcelOpenXMLExportFilter.ExportInLargePage = True
        Me.ExcelOpenXMLExportFilter.ExportInOnePage = True
        Me.ExcelOpenXMLExportFilter.ExportWithoutPageDelimeters = True
        Me.ExcelOpenXMLExportFilter.ExtraParameters = ExtraParameters7
        Me.ExcelOpenXMLExportFilter.SplitSettings = PerpetuumSoft.Reporting.Export.Tracing.SheetSplittingOptions.OnePage
        '
        'TS_ReportViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ReportViewer1)
        Me.Name = "TS_ReportViewer"
        Me.Size = New System.Drawing.Size(901, 527)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ReportViewer1 As PerpetuumSoft.Reporting.View.ReportViewer
    Friend WithEvents ExcelExportFilter1 As PerpetuumSoft.Reporting.Export.Excel.ExcelExportFilter
    Friend WithEvents HtmlExportFilter1 As PerpetuumSoft.Reporting.Export.Html.HtmlExportFilter
    Friend WithEvents PdfExportFilter1 As PerpetuumSoft.Reporting.Export.Pdf.PdfExportFilter
    Friend WithEvents ExcelXmlExportFilter1 As PerpetuumSoft.Reporting.Export.ExcelXml.ExcelXmlExportFilter
    Friend WithEvents CsvExportFilter1 As PerpetuumSoft.Reporting.Export.Csv.CsvExportFilter
    Friend WithEvents RtfExportFilter1 As PerpetuumSoft.Reporting.Export.Rtf.RtfExportFilter
    Friend WithEvents XpsExportFilter1 As PerpetuumSoft.Reporting.Export.Xps.XpsExportFilter
    Friend WithEvents ExcelOpenXMLExportFilter As PerpetuumSoft.Reporting.Export.OpenXML.ExcelExportFilter

End Class
