''' <summary>
''' Hilfsfunktionen für Namen
''' </summary>
''' <remarks></remarks>
Public Class Names

    ''' <summary>
    ''' Ersetzt in einem Dateinamen alle ungültigen Zeichen
    ''' </summary>
    ''' <param name="FileName">Dateiname</param>
    ''' <returns>gültiger Dateiname</returns>
    ''' <remarks></remarks>
    Public Shared Function GetValidFileName(ByVal FileName As String) As String
        ' Characters that are invalid in file names become "_", a space, or, for the double quote,
        ' an apostrophe. Runs of doubled spaces and underscores are then collapsed. For example,
        ' "a//b" becomes "a__b" and then "a_b", and "x: y" becomes "x  y" and then "x y". If
        ' anything throws, the error is logged and the text replaced so far is returned.
        Try
            If FileName Is Nothing Then Return ""
            FileName = FileName.Replace("/", "_")
            FileName = FileName.Replace("[", "_")
            FileName = FileName.Replace("]", "_")
            FileName = FileName.Replace("{", "_")
            FileName = FileName.Replace("}", "_")
            FileName = FileName.Replace("\", "_")
            FileName = FileName.Replace("*", " ")
            FileName = FileName.Replace("""", "'")
            FileName = FileName.Replace("?", "_")
            FileName = FileName.Replace(":", " ")
            FileName = FileName.Replace(">", " ")
            FileName = FileName.Replace("<", " ")
            FileName = FileName.Replace("|", " ")
            ' Each Replace pass only halves a run, so the loop repeats until no pair is left. For
            ' example, four spaces become two, then one.
            Do While FileName.Contains("  ")
                FileName = FileName.Replace("  ", " ")
            Loop
            Do While FileName.Contains("__")
                FileName = FileName.Replace("__", "_")
            Loop
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return FileName
    End Function

    ''' <summary>
    ''' Versionstext Major.Minor.Build
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TS_VersionText() As String
        Return My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
    End Function

End Class
