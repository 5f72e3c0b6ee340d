' Drives Word through COM interop to work with mail merges. It opens a template against a data
' source and either leaves it open for editing or runs the merge and can save the result. It can
' also report whether Word has an active document and save that document. The Word application is
' created on the first merge call unless one was assigned through the property, and later calls
' reuse it. Failures are logged through Logging.TraceError instead of being thrown. Dispose only
' drops the reference and does not quit Word.
Imports SyteTra

Public Class TS_WordFunctions
    Implements IDisposable

    Private _WordApplication As Microsoft.Office.Interop.Word.Application
    Public Property WordApplication() As Microsoft.Office.Interop.Word.Application
        Get
            Return _WordApplication
        End Get
        Set(value As Microsoft.Office.Interop.Word.Application)
            _WordApplication = value
        End Set
    End Property

    'Mail Merge
    Public Sub EditMailMerge(ByVal Template_FileName As String, ByVal DataSourceName As String)
        Try
            If _WordApplication Is Nothing Then
                ' A new instance is made only when none exists, so a caller-assigned or earlier
                ' instance is reused.
                _WordApplication = New Microsoft.Office.Interop.Word.ApplicationClass
            End If
            _WordApplication.Visible = True

            _WordApplication.Documents.Open(Template_FileName)
            ' ActiveDocument is taken to be the template that was just opened.
            _WordApplication.ActiveDocument.MailMerge.OpenDataSource(DataSourceName)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    Public Sub CreateMailMerge(ByVal Template_FileName As String, ByVal DataSourceName As String, Optional ByVal Destination_FileName As String = "")
        Try
            If _WordApplication Is Nothing Then
                _WordApplication = New Microsoft.Office.Interop.Word.ApplicationClass
            End If
            _WordApplication.Visible = True
            Dim doc As Microsoft.Office.Interop.Word.Document

            _WordApplication.Documents.Open(Template_FileName)
            doc = _WordApplication.ActiveDocument
            doc.MailMerge.OpenDataSource(DataSourceName)
            ' Errors from Execute onward are caught and logged here. The outer handler only
            ' sees errors from startup, Open and OpenDataSource.
            Try
                ' The template is closed without saving, passing False, so it is left unchanged.
                ' With it closed, ActiveDocument at the SaveAs below refers to the remaining
                ' document, which is normally the merge output.
                doc.MailMerge.Execute()
                doc.Close(False)
                doc = Nothing
                ' An empty destination skips the save and leaves the merged document open and
                ' unsaved in the visible Word window.
                If Destination_FileName <> "" Then
                    _WordApplication.ActiveDocument.SaveAs(Destination_FileName)
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Public ReadOnly Property IsDocumentInUse() As Boolean
        Get
            ' Reading ActiveDocument throws in Word when no document is open, and the Catch turns
            ' that into False.
            Try
                If _WordApplication IsNot Nothing Then
                    If _WordApplication.ActiveDocument IsNot Nothing Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when SaveAs succeeds. With no application or on an exception, it falls
    ''' through to the default False. Path and FileName are joined with a backslash, so "C:\Out" and
    ''' "a.doc" give "C:\Out\a.doc", while a Path ending in a backslash gives a doubled one.
    ''' </summary>
    Public Function SaveDocument(ByVal Path As String, ByVal FileName As String) As Boolean
        Try
            If _WordApplication IsNot Nothing Then
                If _WordApplication.ActiveDocument IsNot Nothing Then
                    _WordApplication.ActiveDocument.SaveAs(Path & "\" & FileName, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatDocument)
                    Return True
                End If
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Only the reference is cleared, so any Word instance started here keeps running.
                Me._WordApplication = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
