' Builds an Excel report from a template workbook by filling the template's named cells record by
' record and stacking copies of the filled row block into a separate print sheet. CreateReport
' stores its arguments in fields and starts a background worker. The worker then opens the
' template read-only, maps the defined names to data fields (ReadNames) and copies the template
' sheet into a new workbook (CreatePrintSheet). For every record of the bound source it calls
' FillFields, which pastes the template rows between the header marker and the end marker at the
' row cursor Zeile. SaveWorksheet stores the result, and Dispose cancels the worker, closes the
' template and, outside desktop mode, closes Excel.
Imports SyteTra
Imports Microsoft.Office.Interop

Namespace Reporting
''' <summary>
''' Erstellt ein Report aus einer Excel-Vorlage, 
''' </summary>
''' <remarks>Wird von der Form_Tabelle aufgerufen zuerst OpenTemplate() und dann CreateReport()
''' Das Ergebnis wird in die PrintWorksheet Kopiert (Als neues leeres Tabellenblatt,
''' von dort muss es in eine SaveAs gespeichert werden.
''' </remarks>
Public Class Report_Excel
    Implements IDisposable

    ''' <summary>
    ''' Declared WithEvents so the DoWork and RunWorkerCompleted handlers follow whichever instance
    ''' is assigned, including the new one CreateReport creates on each call.
    ''' </summary>
    Private WithEvents Worker As New TS_BackgroundWorker()
    Private m_save_file As String = ""
    ''' <summary>
    ''' HeadRow is the row after the &lt;KOPFENDE&gt; marker, EndRow is the row of the
    ''' &lt;ZEILENUMBRUCH&gt; or &lt;ENDE&gt; marker, and Zeile is the next print-sheet row to paste
    ''' into; all three are set in Worker_DoWork and advanced by FillFields.
    ''' </summary>
    Private HeadRow, EndRow, Zeile As Int64

    Public ExcelApplication As Excel.Application
    Public PrintWorkSheet As Excel.Worksheet
    Public TemplateWorkbook As Excel.Workbook
    Public TemplateWorksheet As Excel.Worksheet
    Public ExcelTemplateName As String
    ''' <summary>
    ''' Built by ReadNames, read by FillFields for every record, released by ClearNameFields.
    ''' </summary>
    Private NameFields As List(Of NameField)
    Private MainAlias As String
    Public DesktopInteraction As Boolean
    ''' <summary>
    ''' Late bound, so ReplaceFieldsInText and TabGroubHandler are resolved at run time.
    ''' </summary>
    Private FormTableGroup As Object 'Form_TabGroup_object


    ''' <summary>
    ''' Field is non-Nothing only when the name matched a data field at read time, and FillFields
    ''' re-reads the value per record; Special selects a phone-number split mode.
    ''' </summary>
    Private Class NameField
        Public Field As String
        Public Cell As Excel.Range
        Public Special As String
        Public name As String
    End Class

#Region " Report /  Template "

    ''' <summary>
    ''' Returns False for an empty or missing path or any error, which is logged; one Excel instance
    ''' is created lazily and reused.
    ''' </summary>
    Public Function OpenTemplate(ExcelTemplateName As String) As Boolean
        Try
            If ExcelTemplateName <> "" AndAlso System.IO.File.Exists(ExcelTemplateName) Then
                If ExcelApplication Is Nothing Then ExcelApplication = New Excel.ApplicationClass()

                ' Any previously opened template is closed first, so only one template workbook is
                ' held at a time.
                CloseTemplate()
                ' Opened without updating links and read-only; only the first worksheet is used.
                TemplateWorkbook = ExcelApplication.Workbooks.Open(ExcelTemplateName, False, True)
                TemplateWorksheet = DirectCast(TemplateWorkbook.Worksheets(1), Excel.Worksheet)
                Return True
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return False
    End Function

    Public Sub CloseTemplate()
        'Clipboard: Aktuell immer Clear, da evt. darin zuletzt etwas kopiert.
        Try
            ' FillFields moves data through the clipboard, so leftovers are cleared; clipboard
            ' errors are swallowed so closing still proceeds.
            Windows.Forms.Clipboard.Clear()
        Catch ex As Exception
        End Try
        If TemplateWorkbook IsNot Nothing Then
            ClearNameFields()
            TemplateWorksheet = Nothing
            ' FillFields writes record values into the template cells, so the workbook is closed
            ' without saving to leave the template file unchanged.
            TemplateWorkbook.Close(False)
            TemplateWorkbook = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Speicher einen Report unter dem angegebenen Name (neu oder überschreiben oder Abbrechen)
    ''' </summary>
    ''' <remarks>Fragt Vorher nach, ob etwas unter dem Name schon gespeichert ist.
    ''' </remarks>
    Public Function SaveWorksheet(ByVal Filename As String) As Boolean
        If PrintWorkSheet IsNot Nothing Then
            Try
                ' With alerts off an existing file is overwritten silently; in desktop mode Excel
                ' may ask the user, and an error raised by SaveAs is logged and yields False.
                ExcelApplication.DisplayAlerts = DesktopInteraction
                PrintWorkSheet.SaveAs(Filename)
                Return True
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Kopiert das Worksheet der Vorlage in ein neues Workbook
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CreatePrintSheet() As Boolean
        Try
            If TemplateWorkbook IsNot Nothing Then
                If PrintWorkSheet IsNot Nothing Then
                    ' A print workbook from an earlier run is discarded unsaved before a new one
                    ' is made.
                    PrintWorkSheet.Parent.Close(False)
                End If

                ' Copy with no target puts the sheet into a new workbook that becomes active,
                ' which is why ActiveSheet picks it up.
                TemplateWorksheet.Copy()
                PrintWorkSheet = DirectCast(ExcelApplication.ActiveSheet, Excel.Worksheet)

                PrintWorkSheet.Name = "Export " & DateValue(Now())
                Return True
            Else
                Logging.TraceWarning("Kein Excel-Template geöffnet")
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Erstellt den Excel Report aufgrund der ausgefüllten Daten in einem Thread
    ''' </summary>
    ''' <remarks>Die Daten werden aus dem DB geladen und in ein neues leeres Worksheet geschrieben.
    ''' Das Worksheet muss für das Speichern in eine SaveAs kopiert werden.</remarks>
    ''' <returns>BackroundWorker Objekt</returns>
    Public Function CreateReport(ExcelTemplateName As String, DesktopInteraction As Boolean, FormTableGroup As Object, MainAlias As String, Rows As DataRow()) As System.ComponentModel.BackgroundWorker
        ' Worker_DoWork reads these values from the fields, not from parameters, so they must be
        ' set before RunWorkerAsync.
        Me.FormTableGroup = FormTableGroup
        Me.MainAlias = MainAlias
        Me.DesktopInteraction = DesktopInteraction

        Me.ExcelTemplateName = ExcelTemplateName
        Worker = New TS_BackgroundWorker

        Worker.WorkerSupportsCancellation = True
        Worker.WorkerReportsProgress = True

        If DesktopInteraction Then
            ' The delay is in milliseconds; without desktop interaction the progress display
            ' appears immediately.
            Worker.ShowProgressAfter = 3000 'Statusbereich erscheint nach 3s
        Else
            Worker.ShowProgressAfter = 0 'Direkt
        End If


        Worker.RunWorkerAsync()
        ' The worker is returned so the caller can watch progress or cancel.
        Return Worker
    End Function


#Region " Fill NameFields "
    'Liste wird aufgebaut mit allen Namens-Bereichen der Vorlage, zu denen ein Feld gefunden wird.
    Private Sub ReadNames()
        Try
            ClearNameFields()
            NameFields = New List(Of NameField)
            For Each Found As Excel.Name In TemplateWorkbook.Names
                Try
                    Dim Field As String = Nothing
                    ' Errors are suppressed here because most names in a template need not be
                    ' fields.
                    Field = GetField(Found.Name(), True)
                    If Field Is Nothing And Found.Name.Length >= 3 AndAlso UCase(Found.Name.Substring(0, 3)) = "FR_" Then
                        ' Retries "FR_" names with underscores removed, e.g. "FR_Ort" is looked up
                        ' as "FROrt", matching the fallback in FillFields.
                        Field = GetField(Found.Name.Replace("_", ""))
                    End If


                    Dim Special As String
                    ' Phone names override any earlier match: the Vorwahl/Rufnummer variants all
                    ' read the same source field and are split later by the Special mode.
                    Select Case UCase(Found.Name())
                        Case "VORWAHL"
                            Field = GetField("Telefon")
                            Special = "VORWAHL"
                        Case "RUFNUMMER"
                            Field = GetField("Telefon")
                            Special = "RUFNUMMER"
                        Case "VORWAHL_2"
                            Field = GetField("Telefon2")
                            Special = "VORWAHL_2"
                        Case "RUFNUMMER_2"
                            Field = GetField("Telefon2")
                            Special = "RUFNUMMER_2"
                        Case "VORWAHL_DURCHWAHL"
                            Field = GetField("DURCHWAHL")
                            Special = "VORWAHL_DURCHWAHL"
                        Case "RUFNUMMER_DURCHWAHL"
                            Field = GetField("DURCHWAHL")
                            Special = "RUFNUMMER_DURCHWAHL"
                        Case "VORWAHL_MOBIL"
                            Field = GetField("MOBIL")
                            Special = "VORWAHL_MOBIL"
                        Case "RUFNUMMER_MOBIL"
                            Field = GetField("MOBIL")
                            Special = "RUFNUMMER_MOBIL"
                        Case "VORWAHL_FAX"
                            Field = GetField("FAX")
                            Special = "VORWAHL_FAX"
                        Case "RUFNUMMER_FAX"
                            Field = GetField("FAX")
                            Special = "RUFNUMMER_FAX"
                        Case Else
                            Special = ""
                    End Select

                    ' Names whose reference is broken (#REF!, or #BEZUG! in German Excel) are
                    ' skipped, as is any name with no matching field.
                    If Field IsNot Nothing And New String(Found.RefersTo).IndexOf("#BEZUG!") = -1 And New String(Found.RefersTo).IndexOf("#REF!") = -1 Then
                        Dim F As New NameField
                        ' The reference is resolved on the first template sheet, where FillFields
                        ' writes values before copying rows.
                        F.Cell = TemplateWorksheet.Range(Found.RefersTo)
                        F.Field = Field
                        F.Special = Special
                        F.name = Found.Name
                        NameFields.Add(F)
                    End If
                Catch ex As Exception
                    ' An error in one name is logged and the loop continues with the next.
                    Logging.TraceError(ex)
                End Try
            Next
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Function GetField(name As String, Optional IgnoreError As Boolean = False) As String
        Try
            If name.Length > 1 Then
                ' Strips a sheet prefix, e.g. "Tabelle1!Kunde" becomes "Kunde".
                If name.Contains("!") Then
                    name = name.Substring(name.IndexOf("!") + 1)
                End If
            End If

            ' Builds the placeholder text, e.g. "Adresse\Ort" becomes "[Adresse.Ort]".
            name = "[" & name.Replace("\", ".") & "]"

            Dim tname As String = FormTableGroup.ReplaceFieldsInText(name, "CCL")
            ' An unchanged result means no field matched the placeholder, so Nothing is returned
            ' instead of the placeholder.
            If tname <> name Then
                Return tname
            Else
                Return Nothing
            End If

        Catch ex As Exception
            If IgnoreError = False Then
                Logging.TraceWarning("", ex, Log.TraceMessage.DisplayTypes.StatusBar)
            End If
            Return Nothing
        End Try
    End Function

    Private Sub FillFields()
        Try
            Dim Value As String = ""

            For Each Item As NameField In Me.NameFields
                If Item.Field IsNot Nothing Then
                    If Item.Special = "" Then
                        ' Values are re-resolved here because the record changed since ReadNames;
                        ' the fallback mirrors the "FR_" handling there.
                        Value = GetField(Item.name, True)
                        If Value Is Nothing Then
                            Value = GetField(Item.name.Replace("_", ""))
                        End If
                    Else
                        Select Case Item.Special
                            Case "VORWAHL"
                                Value = Vorwahl(GetField("Telefon"))
                            Case "RUFNUMMER"
                                Value = Rufnummer(GetField("Telefon"))
                            Case "VORWAHL_2"
                                Value = Vorwahl(GetField("Telefon2"))
                            Case "RUFNUMMER_2"
                                Value = Rufnummer(GetField("Telefon2"))

                            Case "VORWAHL_DURCHWAHL"
                                Value = Vorwahl(GetField("Durchwahl"))
                            Case "RUFNUMMER_DURCHWAHL"
                                Value = Rufnummer(GetField("Durchwahl"))

                            Case "VORWAHL_MOBIL"
                                Value = Vorwahl(GetField("Mobil"))
                            Case "RUFNUMMER_MOBIL"
                                Value = Rufnummer(GetField("Mobil"))

                            Case "VORWAHL_FAX"
                                Value = Vorwahl(GetField("Fax"))
                            Case "RUFNUMMER_FAX"
                                Value = Rufnummer(GetField("Fax"))
                        End Select
                    End If

                End If

                ' Missing values become empty cells rather than leaving an earlier value in the
                ' template.
                If Value Is Nothing Then Value = ""

                If Value IsNot Nothing AndAlso Value.StartsWith("{\rtf1\") Then
                    ' RTF-formatted field content is reduced to plain text before it goes into the
                    ' cell.
                    Value = RTF_Converter.GetText(Value)
                End If

                If InStr(1, Value, vbCr) > 0 Then
                    ' Removes CR so CRLF line ends become LF only, which Excel uses as an in-cell
                    ' line break.
                    Value = Replace(Value, vbCr, "")
                End If

                Item.Cell.value = Value
            Next

            ' Copies the filled block between the markers, e.g. HeadRow 6 and EndRow 10 copy rows
            ' 7:9 and move Zeile on by 4; with HeadRow 0 and EndRow 4, rows 1:3 are copied and
            ' Zeile moves on by 4.
            Me.TemplateWorksheet.Rows(HeadRow + 1 & ":" & EndRow - 1).Copy()
            Me.PrintWorkSheet.Paste(Me.PrintWorkSheet.Rows(Zeile & ":" & Zeile))
            Zeile = Zeile + (EndRow - HeadRow)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text before the first "/", trimmed and prefixed with an apostrophe so Excel
    ''' keeps leading zeros as text, e.g. "0711 / 123456" gives "'0711"; a number without "/" or
    ''' starting with it gives "".
    ''' </summary>
    Function Vorwahl(ByVal TelNr As String)
        Dim p As Int32
        p = InStr(1, TelNr, "/")
        If p > 1 Then
            Return "'" & Trim(TelNr.Substring(0, p - 1))
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns the trimmed text after the first "/", e.g. "0711 / 123456" gives "123456"; without
    ''' "/" the whole number (or Nothing) is returned.
    ''' </summary>
    Function Rufnummer(ByVal TelNr As String)
        Dim p As Int32
        p = InStr(1, TelNr, "/")
        If p > 1 Then
            Return Trim(TelNr.Substring(p))
        Else
            Return TelNr
        End If
    End Function

    Private Sub ClearNameFields()
        If NameFields IsNot Nothing Then
            For Each item As NameField In Me.NameFields
                ' Drops each Range reference before the list is discarded, so no cell of the
                ' closing workbook stays referenced.
                item.Cell = Nothing
            Next
            NameFields.Clear()
            NameFields = Nothing
        End If
    End Sub

#End Region

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' A running worker is cancelled and waited for before its Excel objects are
                ' released.
                If Worker IsNot Nothing Then
                    If Worker.IsBusy Then
                        Worker.CancelAsync()
                        WaitForCompleted()
                    End If
                    Worker.Dispose()
                    Worker = Nothing
                End If

                CloseTemplate()
                FormTableGroup = Nothing

                ' In desktop mode the print workbook and Excel stay open for the user; only the
                ' references are dropped.
                If PrintWorkSheet IsNot Nothing And DesktopInteraction = False Then PrintWorkSheet.Parent.close(False)
                PrintWorkSheet = Nothing

                If ExcelApplication IsNot Nothing And DesktopInteraction = False Then ExcelApplication.Quit()
                ExcelApplication = Nothing

                CompleteArgumets = Nothing

            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


#Region " Worker "

    ''' <summary>
    ''' Runs on the worker thread; an exception escaping here reaches Worker_RunWorkerCompleted as
    ''' e.Error.
    ''' </summary>
    Private Sub Worker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
        'Datensätze laden
        Dim TabSource As Object = FormTableGroup.TabGroubHandler.Tab_Source(MainAlias)
        Dim Count As Integer = TabSource.Binding_Source.Count
        If Count = 0 Then
            Logging.TraceWarning("Kein Datensatz gefunden!")
            ' With no records the run ends as cancelled, before any Excel work.
            e.Result = "NoRecord"
            e.Cancel = True
            Exit Sub
        End If

        If OpenTemplate(ExcelTemplateName) Then
            ReadNames()
            If CreatePrintSheet() Then

                ' Desktop mode shows Excel while it fills; otherwise screen updating is off to
                ' speed up the many pastes.
                If Me.DesktopInteraction Then
                    ExcelApplication.visible = True
                    ExcelApplication.ScreenUpdating = True
                Else
                    ExcelApplication.ScreenUpdating = False
                End If

                If DesktopInteraction Then
                    ExcelApplication.ScreenUpdating = True
                Else
                    ExcelApplication.ScreenUpdating = False
                End If

                ' A <ZEILENUMBRUCH> marker in column A ends the record block and turns on a page
                ' break per record; otherwise <ENDE> ends it, and one of the two must exist
                ' because EndRow reads Rep.Row.
                Dim Rep As Excel.Range = TemplateWorksheet.Range("A:A").Find("<ZEILENUMBRUCH>", , , , , Excel.XlSearchDirection.xlNext, , False)
                Dim Multi As Boolean
                If Rep Is Nothing Then
                    Rep = TemplateWorksheet.Range("A:A").Find("<ENDE>", , , , , Excel.XlSearchDirection.xlNext, , False)
                Else
                    Multi = True
                End If

                Dim Cell As Excel.Range
                Try
                    Cell = TemplateWorksheet.Range("A:A").Find("<KOPFENDE>", , , , , Excel.XlSearchDirection.xlNext, , False)
                    If Cell IsNot Nothing Then
                        ' The header ends at the marker row; without <KOPFENDE> HeadRow is 0, so
                        ' no header is copied and the record block starts at row 1.
                        HeadRow = Cell.Row + 1
                    Else
                        HeadRow = 0
                    End If
                Catch ex As Exception
                    HeadRow = 2 'Wenn zu verwendenden Spalten nicht angegeben sind wird 2 eingesetzt
                End Try

                EndRow = Rep.Row
                Zeile = 1


                If HeadRow > 1 Then
                    Me.TemplateWorksheet.Rows("1:" & HeadRow - 1).Copy()
                    Try
                        ' Paste errors are ignored so a failed header copy does not stop the
                        ' records.
                        Me.PrintWorkSheet.Rows(Zeile & ":" & Zeile).Select()
                        Me.PrintWorkSheet.Paste()
                    Catch ex As Exception
                    End Try

                    ' E.g. HeadRow 6 copies rows 1:5 and sets Zeile to 5, so the first record
                    ' overwrites the pasted <KOPFENDE> row.
                    Zeile = Zeile + HeadRow - 2 'Ohne HEAD-ZEILE
                End If


                'FILLE DOCUMENT
                Dim Indes As Integer = 0
                For Indes = 0 To Count - 1
                    ' Moving the position and calling CurrentChanged makes ReplaceFieldsInText in
                    ' GetField see this record.
                    TabSource.Binding_Source.Position = Indes
                    FormTableGroup.TabGroubHandler.CurrentChanged()
                    FillFields()

                    If Multi Then
                        ' The break goes at Zeile, the start of the next block, so each record
                        ' begins a printed page.
                        PrintWorkSheet.HPageBreaks.Add(PrintWorkSheet.Range("A" & Zeile))
                    End If
                    ' Progress is reported after each record starting at 0, e.g. 4 records report
                    ' 0, 25, 50 and 75.
                    Worker.ReportProgress(Indes / Count * 100, "Datenstatz " & Indes & " von " & Count)
                    ' Cancellation is checked only between records; rows already pasted stay in
                    ' the print sheet.
                    If Worker.CancellationPending Then
                        e.Cancel = True
                        Exit For
                    End If

                Next

                ' Clears marker text that was copied into the print sheet along with the rows.
                RemoveText("<ENDE>")
                RemoveText("<ZEILENUMBRUCH>")
                RemoveText("<KOPFENDE>")

                If DesktopInteraction Then
                    ExcelApplication.visible = True
                    ExcelApplication.ScreenUpdating = True
                End If

            End If
        End If
    End Sub

    Public Sub RemoveText(Text As String)
        ' Only the first match in column A is cleared.
        Dim Rep As Excel.Range = PrintWorkSheet.Range("A:A").Find(Text, , , , , Excel.XlSearchDirection.xlNext, , False)
        If Rep IsNot Nothing Then
            Rep.Value = ""
        End If
    End Sub

    ''' <summary>
    ''' Holds the arguments of the last completed run for WaitForCompleted; cleared in Dispose.
    ''' </summary>
    Dim CompleteArgumets As System.ComponentModel.RunWorkerCompletedEventArgs
    Private Sub Worker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        ' Stored before logging so WaitForCompleted can return the outcome.
        CompleteArgumets = e

        If e.Cancelled Then
            Logging.TraceInformation("Cancelled")
        ElseIf e.Error IsNot Nothing Then
            Logging.TraceWarning("Error: " & e.Error.Message)
        Else
            Logging.TraceInformation("Fertig")
        End If
    End Sub

    Public Function WaitForCompleted() As System.ComponentModel.RunWorkerCompletedEventArgs
        ' DoEvents keeps the message loop running while waiting, so the completion handler that
        ' fills CompleteArgumets can run on this thread.
        Do While Worker.IsBusy
            Windows.Forms.Application.DoEvents()
        Loop

        Return CompleteArgumets
    End Function
#End Region



End Class
End Namespace
