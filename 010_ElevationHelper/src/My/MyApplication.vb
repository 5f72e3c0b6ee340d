' Startup runs as a launcher that never opens a form: OnStartup either restarts a process given by
' id or starts the program named in its first argument, then cancels startup. With exactly two
' arguments beginning RESTARTPROCESS (in any case), RestartProcess waits for that process to exit
' and then starts its executable again. Otherwise the first argument is the program and the rest
' become quoted arguments, run elevated on Windows NT 6 or later. Errors are written to Trace
' instead of stopping the app.
Imports System.Diagnostics
Imports System.Threading
Imports Microsoft.VisualBasic.ApplicationServices

Namespace My
    Partial Friend Class MyApplication

        Protected Overrides Function OnStartup(ByVal eventArgs As StartupEventArgs) As Boolean
            Try
                Dim i As Integer = 0
                Dim strApp = ""
                Dim strParam = ""
                ' A non-numeric id makes CInt throw, which the Catch logs; Exit Try skips the
                ' launch below.
                If eventArgs.CommandLine.Count = 2 AndAlso eventArgs.CommandLine(0).ToUpper = "RESTARTPROCESS" Then
                    RestartProcess(CInt(eventArgs.CommandLine(1)))
                    Exit Try
                End If
                For Each item In eventArgs.CommandLine
                    If i = 0 Then
                        strApp = item
                    Else
                        ' For example, the arguments a and b c become "a" "b c" plus a trailing
                        ' space, which Trim removes before use.
                        strParam += String.Format("""{0}"" ", item)
                    End If
                    i += 1
                Next
                If Not String.IsNullOrEmpty(strApp) Then
                    Dim startp As New Process()

                    startp.StartInfo.FileName = strApp
                    If Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major >= 6 Then
                        ' The runas verb asks Windows to start the program elevated, showing a UAC
                        ' prompt.
                        startp.StartInfo.Verb = "runas"
                    End If
                    If Not String.IsNullOrEmpty(strParam) Then
                        startp.StartInfo.Arguments = strParam.Trim
                    End If

                    startp.Start()
                End If


            Catch ex As Exception
                Trace.TraceError(ex.Message)

            End Try

            ' Cancelling and returning False ends the application before any main form loads.
            eventArgs.Cancel = True


            Return False
        End Function

        Private Sub RestartProcess(ByVal PId As Integer)
            Try

                Dim p As Process = Process.GetProcessById(PId)

                If p IsNot Nothing Then
                    Dim strPath = p.MainModule.FileName
                    ' Under Mono the main module is the runtime, as for this helper; the program is
                    ' the assembly named on the process's command line.
                    If strPath = Process.GetCurrentProcess.MainModule.FileName Then
                        ' Entries in cmdline are NUL-separated; if none ends in .exe, First throws
                        ' and the error is logged.
                        strPath = IO.File.ReadAllText("/proc/" & PId & "/cmdline").Split(ChrW(0)).First(Function(a) a.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))
                    End If
                    Dim timeElapsed = Now
                    ' Polls once a second and stops waiting after about 30 seconds.
                    Do Until p.HasExited Or Now.Subtract(timeElapsed).TotalSeconds > 30
                        Thread.Sleep(1000)
                        p.Refresh()
                    Loop
                    Thread.Sleep(2000)
                    p.Refresh()
                    ' The program is restarted only if the process has exited by now, so one still
                    ' running after the wait is not started twice.
                    If p.HasExited Then
                        Process.Start(strPath)
                    End If
                End If

            Catch ex As Exception
                Trace.TraceError(ex.Message)
            End Try
        End Sub
    End Class
End Namespace
