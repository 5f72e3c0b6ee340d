Imports System.IO
Imports SyteTra.ABC_Support

''' <summary>
''' Update steps run on a TS_BackgroundWorker while the calling thread waits; Worker_DoWork sets
''' MustRestart and ConfigUdated, and the public entry points read them once the worker has
''' finished.
''' </summary>
Public Class Application_Updater
  Public Enum UpdateResults
    NoUpdate
    FilesUpdated
    Failure
    NeedRestart
  End Enum
  ''' <summary>
  ''' Set when an overwrite failed and the old file was renamed aside. Nothing in this class resets
  ''' it to False, so a later run still sees the value from an earlier run.
  ''' </summary>
  Public MustRestart As Boolean = False
  ''' <summary>
  ''' Set when a file whose name contains ".exe.config" or ".dll.config" is replaced.
  ''' </summary>
  Public ConfigUdated As Boolean = False
  Public UpdatePath As String
  Public UpdateServer As String
  Public AutoUpdate As Boolean
  ''' <summary>
  ''' Read in Worker_DoWork. The startup path sets it to True, which leads to a countdown and a
  ''' restart or a prompt to the user. The shutdown path sets it to False, which only shows "Fertig"
  ''' briefly.
  ''' </summary>
  Public AutoRestart As Boolean
  ''' <summary>
  ''' Declared WithEvents so the Worker_* handlers below are wired. It is created at startup, and
  ''' the shutdown path reuses it if it exists.
  ''' </summary>
  Private WithEvents Worker As TS_BackgroundWorker


  Public Sub New(ByVal UpdatePath As String, ByVal UpdateServer As String, ByVal AutoUpdate As Boolean)
    Me.UpdatePath = UpdatePath
    Me.UpdateServer = UpdateServer
    Me.AutoUpdate = AutoUpdate
  End Sub


  ''' <summary>
  ''' Blocks the caller until the worker ends. NeedRestart is returned only if a file was swapped
  ''' aside or a config file was replaced; in that case the assembly folder is cleaned first.
  ''' </summary>
  Public Function UpdateAtApplicationStartup() As UpdateResults
    AutoRestart = True
    Worker = New TS_BackgroundWorker
    Worker.WorkerSupportsCancellation = False
    Worker.ShowProgressAfter = 2000
    Worker.WorkerReportsProgress = True
    Worker.Titel1 = "Aktualisierung " & My.Application.Info.ProductName


    Worker.RunWorkerAsync()

    While Worker.IsBusy
      ' Pumps messages so the UI stays responsive during the busy-wait.
      Application.DoEvents()
    End While
    If MustRestart Or ConfigUdated Then
      CleanUp_Assemlbys()
      Return UpdateResults.NeedRestart
    Else
      Return UpdateResults.NoUpdate
    End If
  End Function

  Public Sub UpdateAtApplicationShutDown()
    AutoRestart = False
    If Worker Is Nothing Then Worker = New TS_BackgroundWorker
    Worker.WorkerSupportsCancellation = False
    Worker.ShowProgressAfter = 2000
    Worker.WorkerReportsProgress = True
    Worker.Titel1 = "Aktualisierung " & My.Application.Info.ProductName

    Worker.RunWorkerAsync()

    While Worker.IsBusy
      Application.DoEvents()
    End While

  End Sub


  ''' <summary>
  ''' The parameters shadow the fields of the same name, and Worker_DoWork passes those fields in.
  ''' Files are copied in two stages: the source goes into a local staging folder, then the staging
  ''' folder goes into the application directory.
  ''' </summary>
  Public Sub UpdateAllFolders(ByVal UpdatePath As String, ByVal UpdateServer As String, ByVal AutoUpdate As Boolean)
    If AutoUpdate Then
      Try
        If Not String.IsNullOrEmpty(UpdateServer) Then 'Ohne UpdateServer kein Update
          ' Pings with a 300 ms timeout. An unreachable server ends the run before anything is
          ' copied.
          If Not My.Computer.Network.Ping(UpdateServer, 300) Then
            Logging.TraceWarning("Autoupdate:: Not Possible to reach UpdateServer: " & UpdateServer, Nothing, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only)
            Exit Sub
          End If
        End If

        Dim UpdateDestination = My.Application.Info.DirectoryPath

        If Not String.IsNullOrEmpty(UpdateServer) Then
          'Hauptupdate-Pfad
          Try
            ' This is the staging folder, under local application data and scoped by product name.
            Dim LocalTMPPath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Eldetia\" & My.Application.Info.ProductName & "\Update"
            Dim LocalTMPDir As New DirectoryInfo(LocalTMPPath)
            If Not LocalTMPDir.Exists Then LocalTMPDir.Create()
            Worker.Titel2 = "Dateien werden heruntergeladen ..."
            UpdateFolder(UpdatePath, LocalTMPPath)
            Worker.Titel2 = "Dateien werden aktualisiert..."
            UpdateFolder(LocalTMPPath, UpdateDestination)
          Catch ex As Exception
            Logging.TraceError(ex)
            ' Errors from the main stages are logged and shown, but execution still continues to
            ' the Syntax subfolder update.
            MsgBox(ex.ToString)
          End Try

          'Syntax - Pfad
          UpdateFolder(UpdatePath & "\Syntax", UpdateDestination & "\Syntax")
        Else
          Logging.TraceWarning("Autoupdate:: Not Possible because UpdatePath is empty ", Nothing, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only)
        End If
      Catch ex As Exception
        Logging.TraceError(ex)
      End Try
    Else
      Logging.TraceInformation("Autoupdate is deactivated!")
    End If
  End Sub

  Public Sub CleanUp_Assemlbys()
    Try
      ' Deletes only top-level files in the shared Assembly folder whose last write time is before
      ' the fixed cutoff.
      DeleteFiles(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\EldeTia\" & My.Application.Info.ProductName & "\Assembly", New Date(2012, 3, 6), "*.*")
    Catch ex As Exception
      Logging.TraceError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Copies only top-level files, without recursing. A missing source directory does nothing, and
  ''' an empty path only logs a message.
  ''' </summary>
  Public Sub UpdateFolder(ByVal UpdatePath As String, ByVal DestinationPath As String)
    Try
      If Not UpdatePath = "" Then
        Logging.TraceInformation("Start Autoupdate from: " & UpdatePath)

        'Update PAth existiert?
        Dim UpdateDir As New DirectoryInfo(UpdatePath)
        If UpdateDir.Exists Then

          Dim destination_dir As New DirectoryInfo(DestinationPath)
          If Not destination_dir.Exists Then destination_dir.Create()

          'Alte Dateien löschen
          For Each fi As FileInfo In destination_dir.GetFiles("*.*_tmp")
            ' Removes "_tmp" files left by earlier renames (see the fallback below). A file that
            ' is still locked is only logged.
            Try
              fi.Delete()
            Catch ex As Exception
              Logging.TraceError("Error in Update, delete _tmp Files ", "", ex, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only)
            End Try
          Next

          Dim Dateien_Total As Integer = UpdateDir.GetFiles.Length
          Dim Size_Total As Integer = 0

          For Each f As FileInfo In UpdateDir.GetFiles
            Size_Total = Size_Total + f.Length
          Next

          Dim Datei_Nr As Integer = 0
          Dim Bytes_kopiert As Integer = 0

          For Each fromFile As FileInfo In UpdateDir.GetFiles
            Dim toFile As New FileInfo(DestinationPath & "\" & fromFile.Name)
            ' The percentage is the bytes handled before this file divided by the total. For
            ' example, with files of 300 and 700 bytes the reports are 0% then 30%. Datei_Nr is
            ' zero-based, so the text reads "Datei 0 von 2" first.
            Worker.ReportProgress(CInt(Bytes_kopiert / Size_Total * 100), "Datei " & Datei_Nr & " von " & Dateien_Total & " (" & fromFile.Name & ")")


            ''Update if
            ''- Previous File not exist OR
            ''- Previous File is older than the new File OR
            ''- Previous File is exact date like the new file AND has a different size
            If toFile.Exists Then
              ' For example, if the target was written earlier than the source, it is copied. If
              ' both have the same time but sizes of 10 and 12 bytes, it is also copied. If the
              ' target is newer, it is kept.
              If toFile.LastWriteTime < fromFile.LastWriteTime Or (toFile.LastWriteTime = fromFile.LastWriteTime And toFile.Length <> fromFile.Length) Then
                Try
                  If fromFile.Name.ToLower.Contains(".exe.config") Then ConfigUdated = True
                  If fromFile.Name.ToLower.Contains(".dll.config") Then ConfigUdated = True

                  fromFile.CopyTo(toFile.FullName, True)
                  Logging.WriteLine("Updating File to: " & toFile.FullName)
                Catch eu As Exception
                  ' Runs when the overwrite throws. The existing file is renamed to its name + "_"
                  ' + HHmmss + "_tmp", the new file is copied to the original name, and a restart
                  ' is flagged.
                  Try
                    MustRestart = True
                    Dim s_name = toFile.FullName
                    Dim x = Format(Now, "HHmmss")
                    toFile.MoveTo(toFile.FullName & "_" & x & "_tmp")
                    fromFile.CopyTo(s_name, True)
                    MustRestart = True
                    Logging.WriteLine("Updating File to: " & toFile.FullName)
                  Catch eu2 As Exception
                    Logging.WriteLine("Fehler in Update, FileUpdate " & eu2.Message)
                  End Try

                End Try
              End If
            Else
              Try
                ' New files are copied without the overwrite flag.
                fromFile.CopyTo(toFile.FullName)
                Logging.WriteLine("Copy new File to: " & toFile.FullName)
              Catch e As Exception
                Logging.TraceError("Error in Update, FileCopy ", e)
              End Try
            End If

            Datei_Nr = Datei_Nr + 1
            Bytes_kopiert = Bytes_kopiert + fromFile.Length
          Next
          Logging.WriteLine("AutoUpdate done")
        End If
      Else
        Logging.TraceInformation("Ignore Autopudate: No Update Path")

      End If
    Catch ex As Exception
      Logging.TraceError("Error in AutoUpdate: ", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Only files directly in Path that match SearchPattern and were last written before OlderThan
  ''' are deleted. Failures on a single file are logged and skipped, and the count is logged at the
  ''' end.
  ''' </summary>
  Public Sub DeleteFiles(ByVal Path As String, ByVal OlderThan As Date, ByVal SearchPattern As String)
    If Path = "" Then Exit Sub
    Logging.TraceInformation("Delete Files in: " & Path & " Seach: " & SearchPattern & " older than: ")

    Dim Deleted As Integer = 0
    Try
      Dim Dir As New IO.DirectoryInfo(Path)

      If Dir.Exists Then
        For Each fi As FileInfo In Dir.GetFiles(SearchPattern, SearchOption.TopDirectoryOnly)
          Try
            If fi.LastWriteTime < OlderThan Then
              fi.Delete()
              Deleted = Deleted + 1
            End If
          Catch ex2 As Exception
            Logging.TraceError("Error in DeleteFiles: ", "", ex2, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only)
          End Try
        Next
      End If
    Catch ex As Exception
      Logging.TraceError("Error in DeleteFiles: ", "", ex, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only)
    End Try

    Logging.TraceInformation("Deleted Files in: " & Path & " Count: " & Deleted)
  End Sub


#Region "Worker"

  ''' <summary>
  ''' First runs the update, then decides what to do about a restart from AutoRestart and the two
  ''' flags. Nothing happens afterwards if no update flag is set.
  ''' </summary>
  Private Sub Worker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
    UpdateAllFolders(UpdatePath, UpdateServer, AutoUpdate)
    Worker.Titel2 = "Softwareaktualisierung wurde durchgeführt"

    If AutoRestart And (MustRestart Or ConfigUdated) Then
      Dim helper As String = My.Application.Info.DirectoryPath & "\ElevationHelper.exe"
      If System.IO.File.Exists(helper) Then
        ' Passes the current process id to the helper.
        Dim args As String = ("RestartProcess " & System.Diagnostics.Process.GetCurrentProcess.Id)
        Logging.TraceWarning("Softwareupdate need Restart - " & helper & " " & args, Nothing, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only)
        ' Cancellation is enabled only here, so a cancel during the countdown exits before the
        ' helper starts.
        Worker.WorkerSupportsCancellation = True
        Dim c = 10
        For i = 1 To c
          System.Threading.Thread.Sleep(1000)
          ' After i seconds the progress is i/10*100. For example, at i=3 it reports 30% and "in 7
          ' Sekunden".
          Worker.ReportProgress(CInt(i / c * 100), My.Application.Info.ProductName & " wird in " & c - i & " Sekunden gestartet.")
          If Worker.CancellationPending Then Exit Sub
        Next
        Dim prc As New Process
        prc.StartInfo.FileName = helper
        prc.StartInfo.Arguments = args
        prc.Start()
        Worker.ReportProgress(100, My.Application.Info.ProductName & " wird jetzt neu gestartet.")
        System.Threading.Thread.Sleep(1000)
      Else
        Worker.ReportProgress(100, "Fertig")
        ' If the helper executable is missing, the user is asked to restart manually.
        MsgBox("Ein Software-Update wurde durchgeführt. Bitte starten Sie diese Applikation erneut!", MsgBoxStyle.Information, My.Application.Info.ProductName)
      End If
    ElseIf Not AutoRestart And (MustRestart Or ConfigUdated) Then
      Worker.ReportProgress(100, "Fertig")
      ' On the shutdown path, the final status is only held on screen for two seconds.
      System.Threading.Thread.Sleep(2000)
    End If
  End Sub

  Private Sub Worker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles Worker.ProgressChanged

  End Sub


  Private Sub Worker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted


  End Sub

#End Region

End Class
