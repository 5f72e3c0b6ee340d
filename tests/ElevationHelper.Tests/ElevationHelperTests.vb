''' <summary>
''' Runs ElevationHelper.exe as its callers do (011's Application_Updater, UacHelper).
''' </summary>
Public Class ElevationHelperTests

    ''' <summary>
    ''' Starts ElevationHelper.exe under mono and returns its standard output and standard error, in
    ''' that order, for the tests to check. The first test expects a named program to run with the
    ''' arguments given. The RESTARTPROCESS tests pass a process id and expect the helper to wait
    ''' for that process to end and then start its executable again without arguments. The last of
    ''' them does this for a program that mono itself runs.
    ''' </summary>
    Private Shared Function RunHelper(ParamArray args As String()) As String()
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ElevationHelper.exe")
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p = Process.Start(psi)
            ' Standard error is drained in the background while output is read, so a full pipe
            ' cannot stall the child.
            Dim errTask = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(60000))
            Return {out, errTask.Result}
        End Using
    End Function

    <Fact>
    Public Sub StartsTheProgramWithItsArguments()
        Dim result = RunHelper("/bin/echo", "hello", "world")
        Assert.Equal("hello world", result(0).Trim())
    End Sub

    <Fact>
    Public Sub RestartProcessWaitsForTheEndThenStartsTheExecutableAgain()
        Dim target = Process.Start(New ProcessStartInfo("/bin/sleep", "2") With {.UseShellExecute = False})
        Dim started = Now
        Dim result = RunHelper("RESTARTPROCESS", target.Id.ToString())
        Assert.True(target.HasExited)
        Assert.True(Now.Subtract(started).TotalSeconds >= 2)
        ' sleep started again without arguments complains on the inherited stderr
        Assert.Contains("sleep", result(1))
    End Sub

    <Fact>
    Public Sub RestartProcessStartsAMonoProgramAgainNotTheRuntime()
        ' The program to restart is itself run by Mono: a helper that waits for a short sleep.
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ElevationHelper.exe")
        Dim sleeper = Process.Start(New ProcessStartInfo("/bin/sleep", "1") With {.UseShellExecute = False})
        Dim program = Process.Start(New ProcessStartInfo("mono", """" & exe & """ RESTARTPROCESS " & sleeper.Id) With {.UseShellExecute = False})
        Dim run = Threading.Tasks.Task.Run(Function() RunHelper("RESTARTPROCESS", program.Id.ToString()))
        ' Restarted, the program runs without arguments: its command line ends with its own name.
        Dim restarted = False
        While Not run.IsCompleted
            For Each d In Directory.GetDirectories("/proc").Where(Function(f) IsNumeric(Path.GetFileName(f)))
                Try
                    Dim args = File.ReadAllText(Path.Combine(d, "cmdline")).TrimEnd(ChrW(0)).Split(ChrW(0))
                    ' Only the restarted copy has exactly two entries, mono and the exe path; it
                    ' may live briefly, so /proc is polled every 10 ms.
                    If args.Last = exe AndAlso args.Length = 2 AndAlso CInt(Path.GetFileName(d)) <> program.Id Then restarted = True
                Catch ex As Exception
                End Try
            Next
            Threading.Thread.Sleep(10)
        End While
        Assert.True(program.HasExited)
        ' Had the bare runtime been restarted, mono's usage text would show on the inherited
        ' standard error.
        Assert.DoesNotContain("Usage is: mono", run.Result(1))
        Assert.True(restarted)
    End Sub
End Class
