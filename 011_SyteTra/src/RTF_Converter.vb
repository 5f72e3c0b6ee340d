''' <summary>
''' Returns the plain text of a string that starts with an RTF header (case-insensitive) by loading
''' it into one shared, lazily created RichTextBox; non-RTF input, or RTF that fails to load, comes
''' back unchanged.
''' </summary>
Public Class RTF_Converter
    Private Shared RTF_Control As RichTextBox

    Public Shared Function GetText(ByVal RTF_or_Text As String) As String
        If RTF_or_Text.ToLower.StartsWith("{\rtf1") = True Then
            If RTF_Control Is Nothing Then RTF_Control = New RichTextBox
            With RTF_Control
                Try
                    .Rtf = RTF_or_Text
                    Return .Text
                Catch ex As Exception
                    TraceError(ex)
                    Return RTF_or_Text
                End Try
            End With
        Else
            Return RTF_or_Text
        End If

    End Function

End Class
