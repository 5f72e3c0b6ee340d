' Wraps one report engine instance so callers can register templates and data sources, then
' design, view, print or export reports by name. AddReport takes the engine slot out of a file,
' inline or URL template wrapper and adds it to the engine. ReportTemplates rebuilds the
' name-to-wrapper map from the engine's slot list on every read, and CheckReportExists consults
' that map before each design, render, print or export. Report parameters are filled at render
' time by forwarding the engine's parameter request through the GetParameter event. Disposing the
' viewer created here also disposes this manager.
Imports SyteTra.Logging

Imports PerpetuumSoft.Reporting.Data
Imports PerpetuumSoft.Reporting.Export
Imports PerpetuumSoft.Reporting.Components
Imports PerpetuumSoft.Reporting.Windows.Forms
Imports PerpetuumSoft.Reporting.Designer.RibbonUI

''' <summary>
''' Vereinfacht das Designen und Rendern von Reports mit verschiedenen Datenquellen
''' </summary>
Public Class TS_ReportManager
    Implements IDisposable

#Region "Types"
    ''' <summary>
    ''' Unterstützte Exportformate
    ''' </summary>
    Public Enum enExportFormat
        ''' <summary>Reportsourcedefinition als XML</summary>
        RSD
        ''' <summary>Exceldatei *.xls</summary>
        Excel
        ''' <summary>XML</summary>
        XML
        ''' <summary>Exceldatei in OpenXML *.xlsx</summary>
        OpenXML
        ''' <summary>CSV</summary>
        CSV
        ''' <summary>Rich-Text *.rtf</summary>
        RTF
        ''' <summary>Portable Document Format</summary>
        PDF
        ''' <summary>Hypertext Markup Language - Webseite</summary>
        HTML
        ''' <summary>Winows-Bitmap *.bmp</summary>
        BMP
        ''' <summary>Joint Photographics Expert Group  *.jpg</summary>
        JPG
        ''' <summary>Portable Network Grafics  *.png</summary>
        PNG
    End Enum
#End Region

#Region "Properties"
    ''' <summary>
    ''' Das aktive Ansichtsfenster zum Report
    ''' </summary>
    ''' <remarks>Das  Ansichtsfenster wird erzeugt, wenn RenderOnParentControl aufgerufen wird.</remarks>
    Private WithEvents _previewForm As TS_ReportViewer = Nothing
    ''' <summary>
    ''' Engine instance shared by every method here and handed to the viewers. It is declared
    ''' WithEvents so that its GetReportParameter event reaches the handler in the ReportManager
    ''' region. Dispose sets it to Nothing.
    ''' </summary>
    Friend WithEvents ReportManager1 As ReportManager = New ReportManager()

    ''' <summary>
    ''' Read-only view of the engine's slots, keyed by report name. A new dictionary and new wrapper
    ''' objects are built on every access, so changes made to a returned wrapper do not reach the
    ''' engine.
    ''' </summary>
    Public ReadOnly Property ReportTemplates() As Dictionary(Of String, iReportTemplate)
        Get
            Dim NewTemplates As New Dictionary(Of String, iReportTemplate)
            Dim Template As iReportTemplate
            For Each Report As IReportSource In ReportManager1.Reports
                ' Matching uses the exact full type name, so slots of any other type, including
                ' subclasses of these three, are left out of the map.
                Select Case Report.GetType.ToString
                    Case "PerpetuumSoft.Reporting.Components.FileReportSlot"
                        Dim ReportSlot = TryCast(Report, FileReportSlot)
                        Template = New cFileReportTemplate(ReportSlot.ReportName, ReportSlot.FilePath, ReportSlot.ExceptionMode)
                        ' Dictionary.Add throws if two engine slots share a report name, so every
                        ' read of this property fails while a duplicate exists.
                        NewTemplates.Add(Template.ReportName, Template)
                        ReportSlot = Nothing
                    Case "PerpetuumSoft.Reporting.Components.InlineReportSlot"
                        Dim ReportSlot = TryCast(Report, InlineReportSlot)
                        Template = New cInlineReportTemplate(ReportSlot.ReportName, ReportSlot.DocumentStream, ReportSlot.ExceptionMode)
                        NewTemplates.Add(Template.ReportName, Template)
                        ReportSlot = Nothing
                    Case "PerpetuumSoft.Reporting.Components.UrlReportSlot"
                        Dim ReportSlot = TryCast(Report, UrlReportSlot)
                        Template = New cUrlReportTemplate(ReportSlot.ReportName, ReportSlot.Url, ReportSlot.ExceptionMode)
                        NewTemplates.Add(Template.ReportName, Template)
                        ReportSlot = Nothing
                End Select
            Next
            Return NewTemplates
        End Get
    End Property

#End Region

#Region "Methodes"

#Region "Interface"
    Public Sub AddReport(ByRef Template As iReportTemplate)
        Try
            Dim Slot As IReportSource
            ' Any ExMode other than Fail or Ignore is stored back as Warning. For example, an
            ' undefined enum value ends up as Warning before the slot is taken.
            Dim enExMode As iReportTemplate.enExMode = Template.ExMode
            Select Case enExMode
                Case iReportTemplate.enExMode.Fail
                    Template.ExMode = iReportTemplate.enExMode.Fail
                Case iReportTemplate.enExMode.Ignore
                    Template.ExMode = iReportTemplate.enExMode.Ignore
                Case Else
                    Template.ExMode = iReportTemplate.enExMode.Warning
            End Select

            Slot = Nothing

            ' Matches the wrapper's exact runtime type name. Any other iReportTemplate
            ' implementation leaves Slot at Nothing, and nothing is added.
            Select Case Template.GetType.ToString
                Case "TS_Report.cFileReportTemplate"
                    Slot = CType(Template, cFileReportTemplate).TemplateSlot
                Case "TS_Report.cInlineReportTemplate"
                    Slot = CType(Template, cInlineReportTemplate).TemplateSlot
                Case "TS_Report.cUrlReportTemplate"
                    Slot = CType(Template, cUrlReportTemplate).TemplateSlot
            End Select

            If Not Slot Is Nothing Then
                ' Both handlers only re-raise the slot event as Report_RenderingError or
                ' Report_RenderCompleted. They are attached before the name check, so a slot whose
                ' name is already taken still gets handlers.
                AddHandler Slot.RenderingError, AddressOf slot_Rendering_Error
                AddHandler Slot.RenderCompleted, AddressOf slot_RenderCompleted

                ' A name that is already registered keeps its existing slot, and the new one is
                ' not added. DirectCast requires the slot to derive from ReportSlot.
                If Not ReportTemplates.ContainsKey(Template.ReportName) Then
                    ReportManager1.Reports.Add(DirectCast(Slot, ReportSlot))
                End If
            End If
        Catch ex As Exception
            ' Failures are only logged. The caller gets no exception and no return value.
            TraceError("Fehler beim Hinzufügen von Template " & Template.ReportName & ".", ex)
        End Try
    End Sub

    Public Sub AddDataObject(ReportDataObject As cReportDataObject)
        Try
            ' Removing first turns Add into an upsert, so adding an object under an existing name
            ' replaces the old data source instead of failing on a duplicate key.
            ReportManager1.DataSources.Remove(ReportDataObject.DataObjectName)
            ReportManager1.DataSources.Add(ReportDataObject.DataObjectName, ReportDataObject.DataObject)
        Catch ex As Exception
            TraceError("Fehler beim Hinzufügen von Datasource " & ReportDataObject.DataObjectName & ".", ex)
        End Try
    End Sub

    Public Sub RemoveDataObject(DataObjectName As String)
        Try
            ReportManager1.DataSources.Remove(DataObjectName)
        Catch ex As Exception
            TraceError("Fehler beim Löschen von Datasource " & DataObjectName & ".", ex)
        End Try
    End Sub

    Public Function GetDataObjectNames() As String()
        ' Returns whatever names the engine reports as known data sources, not only those added
        ' through AddDataObject.
        Return ReportManager1.GetKnownDataSourceNames()
    End Function

    Public Sub DesignNewTemplate()
        ' A blank file slot is registered in the engine first, so the designer works against the
        ' engine's data sources.
        Dim template = New FileReportSlot()
        ReportManager1.Reports.Add(template)
        template.DesignTemplate()
    End Sub

    ''' <summary>
    ''' Both are set only by DesignTemplate(String) for inline slots. Because _DesignerSave is
    ''' WithEvents, assigning it hooks Designer_Executing to that designer's Save action.
    ''' </summary>
    Private WithEvents _Designer As RibbonDesignerForm
    Private WithEvents _DesignerSave As PerpetuumSoft.Reporting.Windows.Forms.Action
    Public Sub DesignTemplate(ReportName As String)
        ' For a name that is unknown or whose template is missing, the method does nothing.
        If CheckReportExists(ReportName) Then
            Dim excelFilter As New PerpetuumSoft.Reporting.Export.Excel.ExcelExportFilter()
            Dim pdfFilter As New PerpetuumSoft.Reporting.Export.Pdf.PdfExportFilter()
            Dim rtfexportfilter As New PerpetuumSoft.Reporting.Export.Rtf.RtfExportFilter()
            Dim excelXMLFilter As New PerpetuumSoft.Reporting.Export.ExcelXml.ExcelXmlExportFilter()
            Dim htmlFilter As New PerpetuumSoft.Reporting.Export.Html.HtmlExportFilter()
            Dim csvFilter As New PerpetuumSoft.Reporting.Export.Csv.CsvExportFilter()
            Dim OpenxmlFilter As New PerpetuumSoft.Reporting.Export.OpenXML.ExcelExportFilter()

            Try
                If ReportTemplates.ContainsKey(ReportName) Then
                    ' Designing switches the slot to Warning mode, while viewing, printing and
                    ' exporting switch it to Ignore.
                    ReportManager1.Reports(ReportName).ExceptionMode = PerpetuumSoft.Reporting.Rendering.ExceptionMode.Warning
                    ' Inline slots hold their document as a string rather than a file, so they get
                    ' a modal ribbon designer whose Save action is intercepted. All other slot
                    ' types use the slot's own designer.
                    If ReportManager1.Reports(ReportName).GetType.Name = "InlineReportSlot" Then
                        _Designer = New RibbonDesignerForm()
                        Using _Designer
                            With _Designer
                                ' Setting the engine as DataSourceManager lets the designer list
                                ' the data sources registered through AddDataObject.
                                .Designer.DataSourceManager = ReportManager1
                                .Designer.AttachDocument(ReportManager1.Reports(ReportName), ReportManager1.Reports(ReportName).LoadReport)
                                _DesignerSave = .Designer.Actions("Save")
                                .ShowDialog()
                            End With
                        End Using
                    Else
                        ReportManager1.Reports(ReportName).DesignTemplate()
                    End If

                    ' Runs after the designer closes. It clears the preview form and engine
                    ' references of this manager, so later calls on this instance find no engine.
                    Dispose()
                End If
            Catch ex As Exception
                TraceError("Fehler beim Öffnen des Designers von Template " & ReportName & ".", ex)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Carries the serialized inline document string, so the caller decides where to persist the
    ''' edited template.
    ''' </summary>
    Public Event Designer_SaveButtonClicked(DocumentStream As String)

    ''' <summary>
    ''' Builds a fresh inline slot from the document currently open in the designer. SaveReport
    ''' serializes that document into DocumentStream, which is then raised to subscribers.
    ''' </summary>
    Public Sub Designer_Executing(sender As System.Object, e As ExecutingEventArgs) Handles _DesignerSave.Executing
        Dim newReport As New InlineReportSlot()
        Dim newDoc = _Designer.Designer.Document
        newReport.Document = newDoc
        newReport.SaveReport(newDoc)
        RaiseEvent Designer_SaveButtonClicked(newReport.DocumentStream)
    End Sub

    ''' <summary>
    ''' Öffnet den Report im Designer
    ''' </summary>
    ''' <param name="Report"></param>
    ''' <remarks>Der Report wird als Datei gespeichert und ist dann nicht in die DB eingebunden.</remarks>
    Public Sub DesignTemplate(Report As cFileReportTemplate)
        If CheckReportExists(Report) Then
            Dim excelFilter As New PerpetuumSoft.Reporting.Export.Excel.ExcelExportFilter()
            Dim pdfFilter As New PerpetuumSoft.Reporting.Export.Pdf.PdfExportFilter()
            Dim rtfexportfilter As New PerpetuumSoft.Reporting.Export.Rtf.RtfExportFilter()
            Dim excelXMLFilter As New PerpetuumSoft.Reporting.Export.ExcelXml.ExcelXmlExportFilter()
            Dim htmlFilter As New PerpetuumSoft.Reporting.Export.Html.HtmlExportFilter()
            Dim csvFilter As New PerpetuumSoft.Reporting.Export.Csv.CsvExportFilter()
            Dim OpenxmlFilter As New PerpetuumSoft.Reporting.Export.OpenXML.ExcelExportFilter()

            Try
                ' The slot is created locally and never added to the engine, so designing a
                ' template this way leaves ReportTemplates and any registered slot unchanged.
                Dim RS As New FileReportSlot

                RS.FilePath = Report.ReportPath
                RS.ReportName = Report.ReportName
                ' The same mapping as in AddReport: anything other than Fail or Ignore becomes
                ' Warning.
                Select Case Report.ExMode
                    Case iReportTemplate.enExMode.Fail
                        RS.ExceptionMode = PerpetuumSoft.Reporting.Rendering.ExceptionMode.Fail
                    Case iReportTemplate.enExMode.Ignore
                        RS.ExceptionMode = PerpetuumSoft.Reporting.Rendering.ExceptionMode.Ignore
                    Case Else
                        RS.ExceptionMode = PerpetuumSoft.Reporting.Rendering.ExceptionMode.Warning
                End Select
                RS.DesignTemplate()
            Catch ex As Exception
                TraceError("Fehler beim Öffnen des Designers von Template " & Report.ReportName & ".", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rendert den Report mit dem angegebenem Namen in einem neuem Fenster
    ''' </summary>
    ''' <param name="ReportName">Name des Reports</param>
    ''' <param name="ZoomMode">Anfänglicher ZoomMode, default = 1 (siehe TS_ReportViewer.enZoomMode)</param>    
    Public Sub RenderInExternalWindow(ReportName As String, Optional ZoomMode As Integer = 1)
        Try
            If Not CheckReportExists(ReportName) Then Exit Sub
            ' Each call replaces _previewForm, so the Disposed and Refresh handlers follow only
            ' the latest viewer.
            _previewForm = New TS_ReportViewer()
            _previewForm.ZoomMode = ZoomMode
            ' The viewer receives this whole manager, so its rendering goes through the same
            ' engine, data sources and parameter event.
            _previewForm.ReportManager = Me
            ReportManager1.Reports(ReportName).ExceptionMode = PerpetuumSoft.Reporting.Rendering.ExceptionMode.Ignore
            _previewForm.ViewForm(ReportName)

        Catch ex As Exception
            TraceError("Fehler beim Rendern des Reports von Template " & ReportName & ".", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Rendert den Report mit dem angegebenem Namen auf den ParentControl
    ''' </summary>
    ''' <param name="ReportName">Name des Reports</param>
    ''' <param name="ParentControl">Control auf dem der Report gerendert werden soll</param>
    ''' <param name="ZoomMode">Anfänglicher ZoomMode, default = 1 (siehe TS_ReportViewer.enZoomMode)</param>    
    Public Sub RenderOnParentControl(ReportName As String, ParentControl As Control, Optional ZoomMode As Integer = 1)
        Try
            If Not CheckReportExists(ReportName) Then Exit Sub

            ReportManager1.Reports(ReportName).ExceptionMode = PerpetuumSoft.Reporting.Rendering.ExceptionMode.Ignore
            ' An empty parent gets a new viewer docked to fill it. Otherwise the first child
            ' control is reused, so that child must be a TS_ReportViewer; any other control makes
            ' the assignment fail, and the failure is logged.
            If ParentControl.Controls.Count = 0 Then
                _previewForm = New TS_ReportViewer()

                _previewForm.Dock = DockStyle.Fill
                ParentControl.Controls.Add(_previewForm)
                ' Points the viewer's own manager at this engine, so both share one slot list and
                ' one set of data sources.
                _previewForm.ReportManager.ReportManager1 = ReportManager1
                _previewForm.RN = ReportName
                _previewForm.ZoomMode = ZoomMode
                _previewForm.ViewReport(ReportName)
            Else
                _previewForm = ParentControl.Controls(0)
                _previewForm.ReportManager.ReportManager1 = ReportManager1
                _previewForm.ZoomMode = ZoomMode
                _previewForm.ViewReport(ReportName)
            End If
        Catch ex As Exception
            TraceError("Fehler beim Rendern des Reports von Template " & ReportName & ".", ex)
        End Try
    End Sub

    ''' <summary>
    '''  Prüft ob die Template-Datei existiert
    ''' </summary>
    ''' <param name="ReportName">Name des Reports</param>
    ''' <returns>Ergebnis</returns>    
    Friend Function CheckReportExists(ReportName As String) As Boolean
        ' An unknown name returns False without a log entry. A known name whose template reports
        ' TemplateExists = False logs a warning and also returns False.
        Dim bResult As Boolean = True
        If ReportTemplates.ContainsKey(ReportName) Then
            If ReportTemplates(ReportName).TemplateExists = False Then
                SyteTra.Logging.TraceWarning("Das Template " & ReportName & " konnte nicht gefunden werden.")
                bResult = False
            Else
                bResult = True
            End If
        Else
            bResult = False
        End If

        Return bResult
    End Function

    ''' <summary>
    '''  Prüft ob die Template-Datei existiert
    ''' </summary>
    ''' <param name="FileReport">Report</param>
    ''' <returns>Ergebnis</returns>    
    Friend Function CheckReportExists(FileReport As cFileReportTemplate) As Boolean
        Dim bResult As Boolean = True

        ' Checks only the wrapper itself, because the file template passed to DesignTemplate need
        ' not be registered in the engine.
        If FileReport.TemplateExists = False Then
            SyteTra.Logging.TraceWarning("Das Template " & FileReport.ReportName & " konnte nicht gefunden werden.")
            bResult = False
        Else
            bResult = True
        End If
        Return bResult
    End Function

    Public Sub ExportReport(Format As enExportFormat, ReportName As String, ExportFullpath As String, Optional ShowDialog As Boolean = False)
        Try
            ' Trimming comes first, so the extension check below sees the real end of the path.
            ExportFullpath = ExportFullpath.Trim
            If CheckReportExists(ReportName) Then
                'Erzeuge ein "FilterObjekt" für das Lesen und schreiben der Exportparameter, sowie Exportieren selber
                Dim Filter As ExportFilter = Nothing

                Select Case Format
                    Case enExportFormat.Excel
                        Filter = PerpetuumSoft.Reporting.Export.Excel.ExcelExportFilterFactory.Factory.CreateFilter()
                    Case enExportFormat.OpenXML
                        Filter = New PerpetuumSoft.Reporting.Export.OpenXML.ExcelExportFilter()
                        ' These options export to Excel without page breaks and split the output
                        ' across sheets.
                        DirectCast(Filter, PerpetuumSoft.Reporting.Export.OpenXML.ExcelExportFilter).ExportWithoutPageDelimeters = True
                        DirectCast(Filter, PerpetuumSoft.Reporting.Export.OpenXML.ExcelExportFilter).SplitSettings = PerpetuumSoft.Reporting.Export.Tracing.SheetSplittingOptions.SheetSplitting
                    Case enExportFormat.XML
                        'Excel XML ist Veraltet und wird immerweniger Unterstützt 05.06.2017
                        Filter = PerpetuumSoft.Reporting.Export.ExcelXml.ExcelXmlExportFilterFactory.Factory.CreateFilter()
                    Case enExportFormat.CSV
                        Filter = PerpetuumSoft.Reporting.Export.Csv.CsvExportFilterFactory.Factory.CreateFilter()
                    Case enExportFormat.HTML
                        Filter = PerpetuumSoft.Reporting.Export.Html.HtmlExportFilterFactory.Factory.CreateFilter()
                        DirectCast(Filter, PerpetuumSoft.Reporting.Export.Html.HtmlExportFilter).ImagesFormat = PerpetuumSoft.Reporting.Export.Html.ImagesFormat.Png
                        ' HTML export writes its images as PNG at 96 dpi.
                        DirectCast(Filter, PerpetuumSoft.Reporting.Export.Html.HtmlExportFilter).ImagesResolution = 96
                    Case enExportFormat.PDF
                        Filter = PerpetuumSoft.Reporting.Export.Pdf.PdfExportFilterFactory.Factory.CreateFilter
                    Case enExportFormat.RTF
                        Filter = PerpetuumSoft.Reporting.Export.Rtf.RtfExportFilterFactory.Factory.CreateFilter()
                    Case enExportFormat.BMP
                        Filter = PerpetuumSoft.Reporting.Export.Graph.BitmapExportFilterFactory.Factory.CreateFilter
                    Case enExportFormat.JPG
                        Filter = PerpetuumSoft.Reporting.Export.Graph.JpgExportFilterFactory.Factory.CreateFilter
                    Case enExportFormat.PNG
                        Filter = PerpetuumSoft.Reporting.Export.Graph.PngExportFilterFactory.Factory.CreateFilter
                    Case enExportFormat.RSD
                        ' The RSD case renders the report and saves it as a template file at the
                        ' path plus ".rsd". It must exit here because Filter is still Nothing and
                        ' the extension and export code below would dereference it.
                        Dim RS As New FileReportSlot
                        RS.Document = ReportManager1.Reports(ReportName).RenderDocument
                        RS.FilePath = ExportFullpath & ".rsd"
                        RS.ReportName = ReportName
                        RS.SaveReport(RS.Document)
                        Exit Sub
                End Select
                ' Appends the filter's extension unless the path already ends with it, ignoring
                ' case. For example, with extension "pdf", the path "report1" becomes
                ' "report1.pdf", while "report1.PDF" is kept as it is, because Right(…, 4) lowered
                ' equals ".pdf".
                If Right(ExportFullpath, Filter.GetFilterFileExtension.Length + 1).ToLower <> "." & Filter.GetFilterFileExtension.ToLower Then
                    ExportFullpath = ExportFullpath & "." & Filter.GetFilterFileExtension
                End If

                ReportManager1.Reports(ReportName).ExceptionMode = PerpetuumSoft.Reporting.Rendering.ExceptionMode.Ignore

                ' Rendering must come before export, because Filter.Export reads the slot's
                ' Document, which RenderDocument fills.
                ReportManager1.Reports(ReportName).RenderDocument()

                Filter.Export(ReportManager1.Reports(ReportName).Document, ExportFullpath, ShowDialog)
            End If
        Catch ex As Exception
            TraceError("Fehler beim Export des Reports " & ReportName & ".", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Druckt den Report mit den angegebenen Settings
    ''' </summary>
    ''' <param name="ReportName">Name des Reports</param>
    ''' <param name="ps">PrinterSettings</param>
    ''' <param name="ShowDialog">Wenn True wird das Druckdialogfenster vor dem Drucken angezeigt</param> 
    Public Sub PrintReport(ReportName As String, ps As Printing.PrinterSettings, ShowDialog As Boolean, DoublePass As Boolean)
        Try
            If Not CheckReportExists(ReportName) Then Exit Sub
            'Wenn gewünscht, den kompletten Reportdruckdialog anzeigen, 
            'so können auch die Druckereigenschaften geändert werden
            If ShowDialog Then
                ' The dialog edits the passed settings. Anything other than OK logs the
                ' cancellation and prints nothing. On OK, the settings chosen in the dialog
                ' replace ps.
                Dim pd As New PrintDialog
                pd.PrinterSettings = ps
                If pd.ShowDialog <> Windows.Forms.DialogResult.OK Then
                    SyteTra.Logging.TraceInformation("Druckauftrag wurde vom Benutzer abgebrochen")
                    Exit Sub
                End If
                ps = pd.PrinterSettings
            End If

            ' The report is rendered before it becomes the print source, so the print document has
            ' pages to send.
            Dim pd2 As New ReportPrintDocument
            ReportManager1.Reports(ReportName).ExceptionMode = PerpetuumSoft.Reporting.Rendering.ExceptionMode.Ignore
            ReportManager1.Reports(ReportName).RenderDocument()
            pd2.Source = ReportManager1.Reports(ReportName)
            pd2.Document.DoublePass = DoublePass
            pd2.PrinterSettings = ps
            pd2.Print()
        Catch ex As Exception
            TraceError("Fehler beim Drucken des Reports " & ReportName & ".", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Druckt den Report und sendet die Ausgabe direkt an den Printport
    ''' </summary>
    ''' <param name="ReportName">Name des Reports</param>
    ''' <param name="ShowDialog">Wenn True wird das Druckdialogfenster vor dem Drucken angezeigt</param> 
    Public Sub PrintReport(ReportName As String, ShowDialog As Boolean, Optional DoublePass As Boolean = True)
        Try
            If Not CheckReportExists(ReportName) Then Exit Sub

            ' Rendering happens before the optional dialog because the dialog's page range is
            ' derived from the rendered page count.
            Dim pd2 As New ReportPrintDocument
            ReportManager1.Reports(ReportName).ExceptionMode = PerpetuumSoft.Reporting.Rendering.ExceptionMode.Ignore
            ReportManager1.Reports(ReportName).RenderDocument()
            pd2.Source = ReportManager1.Reports(ReportName)
            pd2.Document.DoublePass = DoublePass

            Dim Result As DialogResult = Windows.Forms.DialogResult.OK
            If ShowDialog Then
                Dim pd As New PrintDialog
                Dim ps As New Printing.PrinterSettings

                ' The page range offered is 1 to the page count. For example, with 7 rendered
                ' pages the dialog allows pages 1 to 7, and printing a partial range is enabled
                ' while current page and selection are not.
                ps.MaximumPage = pd2.Source.Document.Pages.Count
                ps.FromPage = 1
                ps.ToPage = pd2.Source.Document.Pages.Count

                pd.PrinterSettings = ps
                pd.AllowCurrentPage = False
                pd.AllowSelection = False
                pd.AllowSomePages = True

                Result = pd.ShowDialog
                pd2.PrinterSettings = pd.PrinterSettings
            End If
            ' Without the dialog Result stays OK, so with ShowDialog False the report is printed
            ' on the default printer.
            If (Result = Windows.Forms.DialogResult.OK) Then
                pd2.Print()
            End If
        Catch ex As Exception
            TraceError("Fehler beim Drucken des Reports " & ReportName & ".", ex)
        End Try
    End Sub
#End Region

#Region "ReportManager"

    Public Event Report_RenderCompleted(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event Report_RenderingError(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Delegate Sub GetParameterEventHandler(ByVal sender As Object, ByVal e As GetReportParameterEventArgs)
    Public Event GetParameter As GetParameterEventHandler

    Private Sub ReportManager1_GetReportParameter(sender As Object, e As PerpetuumSoft.Reporting.Components.GetReportParameterEventArgs) Handles ReportManager1.GetReportParameter
        'Füllen der Parameter-Dictionary
        Try

            ' Copies the engine's parameters into a dictionary keyed by name. Duplicate parameter
            ' names would make Add throw, which is logged, and in that case no values are written
            ' back.
            Dim params As New Dictionary(Of String, cReportParameter)
            For Each p As PerpetuumSoft.Reporting.DOM.Parameter In e.Parameters
                params.Add(p.Name, New cReportParameter(p.Name, p.ParameterType, p.Value, p.DefaultValue))
            Next

            'Parameter-Dictionary weitergeben
            RaiseEvent GetParameter(Me, New GetReportParameterEventArgs(params))

            'Gefüllte Parameter bei Report eintragen
            For Each prm As cReportParameter In params.Values
                ' Writes each entry back by name, so handlers change values in the dictionary's
                ' entries rather than adding new keys; a key the report does not have fails the
                ' lookup.
                e.Parameters(prm.ParamName).Value = prm.ParamValue
            Next
        Catch ex As Exception
            TraceError("Fehler beim Zuweisen der Parameter.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Attached to each slot in AddReport. It forwards the slot as sender.
    ''' </summary>
    Private Sub slot_RenderCompleted(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent Report_RenderCompleted(sender, e)
    End Sub

    Private Sub slot_Rendering_Error(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent Report_RenderingError(sender, e)
    End Sub

#End Region

#Region "TS_ReportEngine"
    Public Sub SetChartTemplatePath(Path As String)
        ' The three setters below write a folder path into a registry value under the shared
        ' software path, each under its own subkey and value name.
        Dim sKey = "SharpShooter Charts\Settings"
        Dim sSoftwarePath = "Software\Perpetuum Software\"

        SyteTra.Registry.SetKey(sKey, "TemplatesPath", Path, sSoftwarePath)
    End Sub
    Public Sub SetInstrumentTemplatePath(Path As String)
        Dim sKey = "SharpShooter Gauges\Settings"
        Dim sSoftwarePath = "Software\Perpetuum Software\"

        SyteTra.Registry.SetKey(sKey, "TemplatesPath", Path, sSoftwarePath)
    End Sub
    Public Sub SetStylesTemplatePath(Path As String)
        Dim sKey = "Settings"
        Dim sSoftwarePath = "Software\Perpetuum Software\"

        SyteTra.Registry.SetKey(sKey, "StyleSetFolder", Path, sSoftwarePath)
    End Sub

#End Region

#Region "_previewForm"
    ''' <summary>
    ''' Ties this manager's lifetime to its viewer. Closing or disposing the viewer disposes this
    ''' manager.
    ''' </summary>
    Private Sub _previewForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _previewForm.Disposed
        Me.Dispose()
    End Sub
    Public Event Refresh_ButtonClicked(ByVal sender As Object, ByVal ParentControl As Control)
    Private Sub _previewForm_Refresh_ButtonClicked(ByVal sender As Object, ByVal parentControl As Control) Handles _previewForm.Refresh_ButtonClicked
        RaiseEvent Refresh_ButtonClicked(sender, parentControl)
    End Sub
#End Region

    ' IDisposable
#Region "Disposing"
    ''' <summary>
    ''' Only clears the references to the preview form and the engine; neither object is disposed
    ''' here. disposedValue makes later calls do nothing, and the disposing flag is not read.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Me._previewForm = Nothing
            Me.ReportManager1 = Nothing
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

#Region "New"
    Public Sub New()
        ' Registers the custom check box control type with the report DOM each time a manager is
        ' constructed.
        PerpetuumSoft.Reporting.DOM.ReportControl.RegisterControlType(GetType(CustomControls.TS_CheckBoxReportControl))
    End Sub
#End Region

    ''' <summary>
    ''' Set by Dispose(Boolean) so that clearing runs once.
    ''' </summary>
    Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

#Region "Static Methods"
    ''' <summary>
    ''' Converts a template file into its inline string form. The file is loaded through a file
    ''' slot, handed to an inline slot, and serialized into DocumentStream. A missing file, when
    ''' checked, is logged and an empty string is returned, while load errors propagate to the
    ''' caller.
    ''' </summary>
    Public Shared Function SaveReportFromFileToStream(FullFilePath As String, Optional CheckIfFileExists As Boolean = True) As String
        If CheckIfFileExists AndAlso Not New System.IO.FileInfo(FullFilePath).Exists Then
            TraceError(New IO.FileNotFoundException("Abort GetDocumentStreamFromFile", FullFilePath))
            Return ""
        End If
        Dim fileReportSlot As New FileReportSlot
        Dim inlineReportSlot As New InlineReportSlot

        ' Setting FilePath is enough for LoadReport; no report name or engine registration is
        ' needed.
        fileReportSlot.FilePath = FullFilePath.ToString()
        Dim document = fileReportSlot.LoadReport
        inlineReportSlot.Document = document
        inlineReportSlot.SaveReport(document)
        Return inlineReportSlot.DocumentStream
    End Function

    Public Shared Sub SaveReportFromStreamToFile(DocumentStream As String, FullFilePath As String)
        Dim fileReportSlot As New FileReportSlot
        Dim inlineReportSlot As New InlineReportSlot
        Dim document As PerpetuumSoft.Reporting.DOM.Document

        ' Only the target directory is checked. An existing file at the path is overwritten by
        ' SaveReport.
        Dim objFileInfo = New IO.FileInfo(FullFilePath)
        If Not objFileInfo.Directory.Exists Then
            TraceError(New IO.DirectoryNotFoundException("Abort SaveReportFromStreamToFile - Directory not found: " & objFileInfo.DirectoryName))
            Exit Sub
        End If
        Try
            ' The reverse of SaveReportFromFileToStream: the string is deserialized by an inline
            ' slot and written out through a file slot. Errors in either step are logged, not
            ' thrown.
            inlineReportSlot.DocumentStream = DocumentStream
            document = inlineReportSlot.LoadReport

            fileReportSlot.FilePath = FullFilePath
            fileReportSlot.Document = document
            fileReportSlot.SaveReport(document)

        Catch ex As Exception
            TraceError("Error save Stream to File " & FullFilePath, ex)
        End Try
    End Sub

#End Region
End Class
