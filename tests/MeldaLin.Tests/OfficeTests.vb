Imports System.Globalization
Imports ClosedXML.Excel
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports MeldaLin.Reporting

''' <summary>The Excel template report and the Word mail merge on the Office stand-ins.</summary>
Public Class OfficeTests
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName

    <Fact>
    Public Sub TheExcelReportFillsOneBlockOfRowsPerRecordAndIsSaved()
        Dim template = Path.Combine(dir, "Vorlage.xlsx")
        Using book As New XLWorkbook
            Dim sheet = book.Worksheets.Add("Vorlage")
            sheet.Cell("A1").Value = "Kundenliste"
            ' A marker cell; in the saved report it comes back empty.
            sheet.Cell("A2").Value = "<KOPFENDE>"
            sheet.Cell("A3").Value = "Name / Ort"
            sheet.Cell("A5").Value = "<ENDE>"
            ' Defined names tie the table's columns to template cells: column Name to B4, column
            ' Ort to C4.
            book.DefinedNames.Add("Name", "Vorlage!$B$4")
            book.DefinedNames.Add("Ort", "Vorlage!$C$4")
            book.SaveAs(template)
        End Using
        Dim records As New DataTable
        records.Columns.Add("Name")
        records.Columns.Add("Ort")
        records.Rows.Add("Müller", "Stuttgart")
        records.Rows.Add("Meier", "Berlin")
        Dim group As New FormTableGroup
        ' ReplaceFieldsInText reads the current record of this binding source.
        group.TabGroubHandler.Source.Binding_Source.DataSource = records

        Dim culture = CultureInfo.DefaultThreadCurrentCulture
        ' The report is built on other threads, so German culture is set as the default for new
        ' threads and restored once the report is saved.
        CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("de-DE")
        Dim saved = Path.Combine(dir, "Report.xlsx")
        Using report As New Report_Excel
            report.CreateReport(template, False, group, "KONTAKT", Nothing)
            ' CreateReport returns before the sheet is complete, so the test waits before
            ' SaveWorksheet.
            report.WaitForCompleted()
            report.SaveWorksheet(saved)
        End Using
        CultureInfo.DefaultThreadCurrentCulture = culture

        Using book As New XLWorkbook(saved)
            Dim sheet = book.Worksheet(1)
            ' The saved sheet is renamed with an "Export " prefix.
            Assert.StartsWith("Export ", sheet.Name)
            ' Markers are cleared in column A while the header texts stay.
            Assert.Equal({"Kundenliste", "", "Name / Ort", "", ""}, Enumerable.Range(1, 5).Select(Function(r) sheet.Cell(r, 1).GetString()))
            ' The two records land two rows apart, in rows 2 and 4, each in the columns of its
            ' defined names.
            Assert.Equal({"Müller", "Stuttgart", "Meier", "Berlin"}, {sheet.Cell("B2").GetString(), sheet.Cell("C2").GetString(), sheet.Cell("B4").GetString(), sheet.Cell("C4").GetString()})
        End Using
    End Sub

    <Fact>
    Public Sub TheWordMailMergeIsExecutedAndSaved()
        Dim template = Path.Combine(dir, "Brief.docx")
        Using doc = WordprocessingDocument.Create(template, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            ' The first paragraph holds a simple merge field; the second holds the same kind of
            ' field written with begin, separate and end characters, so both forms must be merged.
            doc.AddMainDocumentPart().Document = New Document(New Body(
                New Paragraph(New Run(New Text("Sehr geehrte/r ") With {.Space = DocumentFormat.OpenXml.SpaceProcessingModeValues.Preserve}),
                              New SimpleField(New Run(New Text("«Name»"))) With {.Instruction = " MERGEFIELD Name "}),
                New Paragraph(New Run(New FieldChar With {.FieldCharType = FieldCharValues.Begin}), New Run(New FieldCode(" MERGEFIELD Ort ")),
                              New Run(New FieldChar With {.FieldCharType = FieldCharValues.Separate}), New Run(New Text("«Ort»")),
                              New Run(New FieldChar With {.FieldCharType = FieldCharValues.End}))))
        End Using
        Dim data = Path.Combine(dir, "Adressen.csv")
        ' Semicolon-separated data with a header row; the quoted second name contains a semicolon
        ' that must stay part of the value.
        File.WriteAllText(data, "Name;Ort" & vbCrLf & "Frau Müller;Stuttgart" & vbCrLf & """Herr Meier; jun."";Berlin" & vbCrLf)
        Dim merged = Path.Combine(dir, "Serienbrief.docx")

        Using word As New TS_WordFunctions
            ' No document is open before the merge, and the merge leaves its result open.
            Assert.False(word.IsDocumentInUse)
            word.CreateMailMerge(template, data, merged)
            Assert.True(word.IsDocumentInUse)
            ' Saves the open merged document under a second name in the same folder.
            word.SaveDocument(dir, "Kopie.doc")
        End Using

        For Each file In {merged, Path.Combine(dir, "Kopie.doc")}
            Using doc = WordprocessingDocument.Open(file, False)
                ' Empty paragraphs are skipped; both files must hold the letter once per data row.
                Dim paragraphs = doc.MainDocumentPart.Document.Body.Elements(Of Paragraph).Select(Function(p) p.InnerText).Where(Function(t) t <> "")
                Assert.Equal({"Sehr geehrte/r Frau Müller", "Stuttgart", "Sehr geehrte/r Herr Meier; jun.", "Berlin"}, paragraphs)
            End Using
        Next
    End Sub
End Class
