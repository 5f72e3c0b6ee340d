''' <summary>
''' Runs ElevationHelper.exe as its callers do (011's Application_Updater, UacHelper).
''' </summary>
Public Class ElevationHelperTests

    Private Shared Function RunHelper(ParamArray args As String()) As String()
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ElevationHelper.exe")
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p = Process.Start(psi)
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
End Class
