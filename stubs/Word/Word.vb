' Stand-in for Word's object model (Microsoft.Office.Interop.Word), called members only. Documents
' are .docx files held in memory and worked on with DocumentFormat.OpenXml. The mail merge fills
' the MERGEFIELDs of the main document once per record of a delimited text data source (first
' line the field names, ";" "," or tab between values) and opens the result as a new document.
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing

Namespace Microsoft.Office.Interop.Word
    ''' <summary>
    ''' Only Word's binary .doc format is named here, but SaveAs ignores the format it is given and
    ''' writes the .docx bytes it holds, where Word would convert to that format.
    ''' </summary>
    Public Enum WdSaveFormat
        wdFormatDocument = 0
    End Enum

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Documents As New Documents

        ''' <summary>The document opened last; Word raises an error when none is open.</summary>
        Public ReadOnly Property ActiveDocument As Document
            Get
                If Documents.Count = 0 Then Throw New Global.System.Runtime.InteropServices.COMException("Dieser Befehl ist nicht verfügbar, weil kein Dokument geöffnet ist.")
                Return Documents.Last()
            End Get
        End Property
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Documents
        Inherits List(Of Document)

        Public Function Open(FileName As Object) As Document
            ' A missing or unreadable file raises the .NET file exception here, where Word raises
            ' a COMException.
            Dim doc As New Document(Me, IO.File.ReadAllBytes(CStr(FileName)))
            Add(doc)
            Return doc
        End Function
    End Class

    Public Class Document
        Friend ReadOnly Owner As Documents
        Friend ReadOnly Data As Byte()

        Friend Sub New(owner As Documents, data As Byte())
            Me.Owner = owner
            Me.Data = data
            MailMerge = New MailMerge(Me)
        End Sub

        Public ReadOnly Property MailMerge As MailMerge

        ''' <summary>
        ''' SaveChanges is ignored and nothing is written back, unlike Word, which saves changes
        ''' when told to.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            Owner.Remove(Me)
        End Sub

        Public Sub SaveAs(FileName As Object, Optional FileFormat As Object = Nothing)
            IO.File.WriteAllBytes(CStr(FileName), Data)
        End Sub
    End Class

    Public Class MailMerge
        Private ReadOnly doc As Document
        Private dataSource As String

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public Sub OpenDataSource(Name As String)
            If Not IO.File.Exists(Name) Then Throw New Global.System.Runtime.InteropServices.COMException("Die Datenquelle '" & Name & "' wurde nicht gefunden.")
            dataSource = Name
        End Sub

        ''' <summary>One copy of the body per record, with a page break between; the result is the new active document.</summary>
        Public Sub Execute()
            Dim records = ReadRecords(dataSource)
            Using stream As New IO.MemoryStream
                stream.Write(doc.Data, 0, doc.Data.Length)
                Using word = WordprocessingDocument.Open(stream, True)
                    Dim body = word.MainDocumentPart.Document.Body
                    Dim section = body.Elements(Of SectionProperties)().LastOrDefault()
                    section?.Remove()
                    Dim template = body.ChildElements.Select(Function(e) e.CloneNode(True)).ToList()
                    body.RemoveAllChildren()
                    For i = 0 To records.Count - 1
                        ' Records are parted by a page break in a paragraph of its own; Word's
                        ' merge to a new document parts them by next-page section breaks.
                        If i > 0 Then body.Append(New Paragraph(New Run(New Break With {.Type = BreakValues.Page})))
                        For Each element In template
                            Dim copy = element.CloneNode(True)
                            Fill(copy, records(i))
                            body.Append(copy)
                        Next
                    Next
                    If section IsNot Nothing Then body.Append(section)
                End Using
                doc.Owner.Add(New Document(doc.Owner, stream.ToArray()))
            End Using
        End Sub

        Private Shared Function ReadRecords(file As String) As List(Of Dictionary(Of String, String))
            Dim records As New List(Of Dictionary(Of String, String))
            Dim header = IO.File.ReadLines(file).First()
            Using parser As New FileIO.TextFieldParser(file)
                parser.SetDelimiters(If(header.Contains(";"), ";", If(header.Contains(vbTab), vbTab, ",")))
                parser.HasFieldsEnclosedInQuotes = True
                Dim names = parser.ReadFields()
                Do Until parser.EndOfData
                    Dim values = parser.ReadFields()
                    Dim record As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For i = 0 To names.Length - 1
                        record(names(i)) = If(i < values.Length, values(i), "")
                    Next
                    records.Add(record)
                Loop
            End Using
            Return records
        End Function

        Private Shared Function FieldValue(instruction As String, record As Dictionary(Of String, String)) As String
            ' Only the field name is taken; switches such as \* or \@ are not applied and the raw
            ' value goes in, unlike Word, which formats by them.
            Dim m = Regex.Match(instruction, "^\s*MERGEFIELD\s+""?([^""\s\\]+)", RegexOptions.IgnoreCase)
            If Not m.Success Then Return Nothing
            Dim value As String = ""
            record.TryGetValue(m.Groups(1).Value, value)
            Return If(value, "")
        End Function

        Private Shared Function NewRun(from As Run, text As String) As Run
            Dim run As New Run
            If from?.RunProperties IsNot Nothing Then run.Append(from.RunProperties.CloneNode(True))
            run.Append(New Text(text) With {.Space = SpaceProcessingModeValues.Preserve})
            Return run
        End Function

        ''' <summary>Replaces simple and complex MERGEFIELDs by runs with the record's values.</summary>
        Private Shared Sub Fill(element As OpenXmlElement, record As Dictionary(Of String, String))
            For Each field In element.Descendants(Of SimpleField)().ToList()
                Dim value = FieldValue(field.Instruction, record)
                If value Is Nothing Then Continue For
                field.InsertBeforeSelf(NewRun(field.Descendants(Of Run)().FirstOrDefault(), value))
                field.Remove()
            Next
            For Each paragraph In If(TypeOf element Is Paragraph, {CType(element, Paragraph)}, element.Descendants(Of Paragraph)()).ToList()
                Dim runs As New List(Of Run), instruction = ""
                For Each run In paragraph.Elements(Of Run)().ToList()
                    Dim mark = run.GetFirstChild(Of FieldChar)()
                    If mark IsNot Nothing AndAlso mark.FieldCharType.Value = FieldCharValues.Begin Then
                        runs.Clear()
                        instruction = ""
                    End If
                    runs.Add(run)
                    instruction &= String.Concat(run.Elements(Of FieldCode)().Select(Function(c) c.Text))
                    If mark IsNot Nothing AndAlso mark.FieldCharType.Value = FieldCharValues.End Then
                        Dim value = FieldValue(instruction, record)
                        If value IsNot Nothing Then
                            runs(0).InsertBeforeSelf(NewRun(runs.FirstOrDefault(Function(r) r.GetFirstChild(Of Text)() IsNot Nothing), value))
                            runs.ForEach(Sub(r) r.Remove())
                        End If
                        runs.Clear()
                    End If
                Next
            Next
        End Sub
    End Class
End Namespace
