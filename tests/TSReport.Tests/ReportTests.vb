Imports TS_Report
Imports TS_Report.CustomControls
Imports PerpetuumSoft.Reporting.DOM
Imports PerpetuumSoft.Reporting.View

Public Class ReportTests

    ''' <summary>
    ''' Inline template: a title bound to the Title parameter (default "Anrufe"), and a data band
    ''' that repeats once per row of the Calls source, showing Agent, Calls and a checkbox whose
    ''' value "J" maps to checked and "N" to unchecked.
    ''' </summary>
    Private Const Template As String =
        "<Document Name=""Calls"">" &
        "  <Parameters><Parameter Name=""Title"" DefaultValue=""Anrufe"" /></Parameters>" &
        "  <Page>" &
        "    <TextBox Left=""40"" Top=""40"" Width=""500"" Height=""24"" Text=""[Parameters.Title]"" />" &
        "    <DataBand DataSource=""Calls"" Top=""80"" Height=""20"">" &
        "      <TextBox Left=""40"" Width=""200"" Text=""[Agent]"" />" &
        "      <TextBox Left=""260"" Width=""100"" Text=""[Calls]"" />" &
        "      <TS_CheckBoxReportControl Left=""380"" Width=""16"" Height=""16"" PenWidth=""2"" Value=""[Done]"" TrueValue=""J"" FalseValue=""N"" CheckedStyle=""Cross"" />" &
        "    </DataBand>" &
        "  </Page>" &
        "</Document>"

    ''' <summary>
    ''' The two Done values match the template's TrueValue and FalseValue, so the checkbox test
    ''' expects one checked box and one unchecked box.
    ''' </summary>
    Private Shared Function Calls() As DataTable
        Dim t As New DataTable("Calls")
        t.Columns.Add("Agent", GetType(String))
        t.Columns.Add("Calls", GetType(Integer))
        t.Columns.Add("Done", GetType(String))
        t.Rows.Add("Alice", 3, "J")
        t.Rows.Add("Bob", 5, "N")
        Return t
    End Function

    ''' <summary>
    ''' The data object and the report share the name "Calls": the template's DataSource finds the
    ''' table by that name, and the tests render and export by the report name. The optional
    ''' argument lets a test supply an altered template.
    ''' </summary>
    Private Shared Function Manager(Optional template As String = Template) As TS_ReportManager
        Dim m As New TS_ReportManager
        m.AddDataObject(New cReportDataObject("Calls", Calls()))
        m.AddReport(New cInlineReportTemplate("Calls", template))
        Return m
    End Function

    ''' <summary>
    ''' Flattens the document page by page, then line by line, joining each line's cells with "|";
    ''' the first data row becomes "Alice|3".
    ''' </summary>
    Private Shared Function Lines(doc As Document) As String()
        Return doc.GetTextLines().SelectMany(Function(p) p).Select(Function(l) String.Join("|", l)).ToArray()
    End Function

    <Fact>
    Public Sub Report_is_filled_from_data_and_parameters_and_previewed_in_the_viewer()
        Dim m = Manager()
        ' The viewer is placed in the host before rendering, so the rendered document is read back
        ' from this same viewer instance.
        Dim host As New Panel
        Dim viewer As New TS_ReportViewer
        host.Controls.Add(viewer)
        ' Overrides the template's default title, which is why the first line is "Anrufe heute"
        ' and not "Anrufe".
        AddHandler viewer.GetParameter, Sub(s, e) e.Parameters("Title").ParamValue = "Anrufe heute"

        m.RenderOnParentControl("Calls", host)

        ' The TS_ReportViewer holds exactly one inner ReportViewer, and that viewer's Source
        ' carries the rendered document.
        Dim shown = viewer.Controls.OfType(Of ReportViewer)().Single().Source.Document
        Assert.Equal({"Anrufe heute", "Alice|3", "Bob|5"}, Lines(shown))
    End Sub

    <Fact>
    Public Sub Report_is_exported_in_every_format_the_manager_offers()
        ' A fresh directory per run keeps the file listing limited to this test's output.
        Dim dir = Path.Combine(Path.GetTempPath(), "tsreport_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim m = Manager()
        For Each f As TS_ReportManager.enExportFormat In [Enum].GetValues(GetType(TS_ReportManager.enExportFormat))
            ' Only a base name is passed; the expected list shows the manager adds one extension
            ' per format.
            m.ExportReport(f, "Calls", Path.Combine(dir, "calls_" & f.ToString()))
        Next
        Dim files = Directory.GetFiles(dir).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n).ToArray()
        Assert.Equal({"calls_BMP.bmp", "calls_CSV.csv", "calls_Excel.xls", "calls_HTML.html", "calls_JPG.jpg", "calls_OpenXML.xlsx",
                      "calls_PDF.pdf", "calls_PNG.png", "calls_RSD.rsd", "calls_RTF.rtf", "calls_XML.xml"}, files)
        ' The CSV uses ";" between cells and keeps the title line. No GetParameter handler is
        ' attached here, so the title is the default value.
        Assert.Equal({"Anrufe", "Alice;3", "Bob;5"}, File.ReadAllLines(Path.Combine(dir, "calls_CSV.csv")))
        Assert.StartsWith("%PDF", File.ReadAllText(Path.Combine(dir, "calls_PDF.pdf")))
        ' the RSD file is the rendered document as a template: it renders again to the same lines
        Dim again = New TS_ReportManager
        ' The RSD written above is loaded as a file template under a new report name, with no data
        ' object added.
        again.AddReport(New cFileReportTemplate("Again", Path.Combine(dir, "calls_RSD.rsd")))
        again.ExportReport(TS_ReportManager.enExportFormat.CSV, "Again", Path.Combine(dir, "again"))
        Assert.Equal({"Anrufe", "Alice;3", "Bob;5"}, File.ReadAllLines(Path.Combine(dir, "again.csv")))
        ' Runs only when every assertion passes, so a failed run leaves its directory behind.
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub Printing_without_the_dialog_sends_the_report_to_the_printer()
        ' No printer is installed here, so the job sent to the default printer fails and the
        ' manager logs that failure; a report that is not sent logs nothing.
        Dim log As New StringWriter
        Dim listener As New System.Diagnostics.TextWriterTraceListener(log)
        ' The listener is attached only for the print call and is removed in Finally, so trace
        ' output from other tests does not reach this log.
        System.Diagnostics.Trace.Listeners.Add(listener)
        Try
            ' False skips the print dialog, so the job goes straight to the default printer.
            Manager().PrintReport("Calls", False)
        Finally
            System.Diagnostics.Trace.Listeners.Remove(listener)
        End Try
        ' The logged text combines the report name with the exception message in parentheses.
        Assert.Contains("Fehler beim Drucken des Reports Calls.(No printers are installed.)", log.ToString())
    End Sub

    <Fact>
    Public Sub Rendering_error_is_reported_once_and_the_report_still_renders()
        ' Points the second cell at a column the table lacks, so every band row raises a rendering
        ' error.
        Dim m = Manager(Template.Replace("[Calls]", "[Unknown]"))
        Dim errors = 0
        AddHandler m.Report_RenderingError, Sub(s, e) errors += 1
        Dim host As New Panel
        m.RenderOnParentControl("Calls", host)
        Assert.Equal(2, errors)          ' one per data row
        ' The host started empty, so the manager added the TS_ReportViewer itself.
        Dim shown = host.Controls.OfType(Of TS_ReportViewer)().Single().Controls.OfType(Of ReportViewer)().Single().Source.Document
        ' The unknown field renders as an empty cell, giving "Alice|" and not a missing line.
        Assert.Equal({"Anrufe", "Alice|", "Bob|"}, Lines(shown))
    End Sub

    <Fact>
    Public Sub CheckBox_element_renders_checked_and_unchecked_from_its_value()
        Dim m = Manager()
        Dim host As New Panel
        m.RenderOnParentControl("Calls", host)
        Dim doc = host.Controls.OfType(Of TS_ReportViewer)().Single().Controls.OfType(Of ReportViewer)().Single().Source.Document
        ' Only the first page is checked; two data rows give exactly two boxes.
        Dim boxes = doc.Pages(0).Controls.OfType(Of TS_CheckBoxReportControl)().ToList()
        Assert.Equal({True, False}, boxes.Select(Function(b) b.Checked).ToArray())

        ' Each box is painted onto a white bitmap, and the non-white pixels inside the box's
        ' bounds are counted.
        Dim inked = boxes.Select(Function(b)
                                     Using bmp As New Bitmap(800, 200), g = Graphics.FromImage(bmp)
                                         g.Clear(Color.White)
                                         b.Paint(g)
                                         Dim n = 0
                                         ' The bounds are truncated to Integer, and the "- 1"
                                         ' keeps x and y inside the box: Left 380 and Width 16
                                         ' give x from 380 to 395.
                                         For x = CInt(b.Left) To CInt(b.Left + b.Width) - 1
                                             For y = CInt(b.Top) To CInt(b.Top + b.Height) - 1
                                                 If bmp.GetPixel(x, y).ToArgb() <> Color.White.ToArgb() Then n += 1
                                             Next
                                         Next
                                         Return n
                                     End Using
                                 End Function).ToArray()
        Assert.True(inked(0) > 0)        ' checked: a black cross
        Assert.Equal(0, inked(1))        ' unchecked: style None draws nothing
    End Sub

    <Fact>
    Public Sub ChartViewer_shows_its_data_source()
        Dim t As New DataTable("QueueInfos")
        t.Columns.Add("Queue", GetType(String))
        t.Columns.Add("Waiting", GetType(Integer))
        t.Rows.Add("Sales", 4)
        t.Rows.Add("Support", 8)
        Dim cv As New TS_ChartViewer
        ' Setting ChartStream and then reading it back checks that the resource text has replaced
        ' the empty string.
        cv.ChartStream = ""              ' falls back to the DefaultChart.cmk resource
        Assert.StartsWith("<Chart", cv.ChartStream)
        cv.DataSource = t
        ' The same table instance is returned, not a copy.
        Assert.Same(t, cv.DataSource)

        Dim chart = cv.Controls.OfType(Of PerpetuumSoft.Charts.Windows.Forms.ChartViewer)().Single()
        ' Categories come from the string column. The integer column is read back as Double
        ' values.
        Assert.Equal({"Sales", "Support"}, chart.Data.Categories.ToArray())
        Assert.Equal({4.0, 8.0}, chart.Data.Series.Single().Value)
    End Sub
End Class
