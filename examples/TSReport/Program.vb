' Example caller of 009_TSReport: registers the call list as report data, answers the report's
' parameter, adds the template Calls.rsd, exports it (PDF and CSV into the folder given as first
' argument, if any), previews it in TS_ReportViewer and shows the same data in a TS_ChartViewer.
Imports TS_Report

Module Program
    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        Dim calls As New DataTable("Calls")
        calls.Columns.Add("Agent", GetType(String))
        calls.Columns.Add("Calls", GetType(Integer))
        calls.Columns.Add("Done", GetType(String))
        calls.Rows.Add("Alice", 7, "J")
        calls.Rows.Add("Bob", 5, "N")
        calls.Rows.Add("Carl", 8, "J")

        Dim manager As New TS_ReportManager
        manager.AddDataObject(New cReportDataObject("Calls", calls))
        AddHandler manager.GetParameter, Sub(s, e) e.Parameters("Title").ParamValue = "Anrufe am " & Date.Today.ToShortDateString()
        manager.AddReport(New cFileReportTemplate("Calls", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Calls.rsd")))

        If args.Length > 0 Then
            manager.ExportReport(TS_ReportManager.enExportFormat.PDF, "Calls", IO.Path.Combine(args(0), "Calls"))
            manager.ExportReport(TS_ReportManager.enExportFormat.CSV, "Calls", IO.Path.Combine(args(0), "Calls"))
        End If

        Dim chartForm As New Form With {.Text = "Anrufe je Agent", .Size = New Size(500, 300), .StartPosition = FormStartPosition.Manual, .Location = New Point(660, 0)}
        Dim chart As New TS_ChartViewer With {.Dock = DockStyle.Fill}
        chartForm.Controls.Add(chart)
        chart.DataSource = calls
        chartForm.Show()

        manager.RenderInExternalWindow("Calls")
        Application.Run(Application.OpenForms.OfType(Of Form)().Last())
    End Sub
End Module
