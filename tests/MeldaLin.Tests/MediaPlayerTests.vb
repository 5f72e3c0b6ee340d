Imports AxWMPLib

''' <summary>The audio player control with the Windows Media Player stand-in.</summary>
Public Class MediaPlayerTests
    <Fact>
    Public Sub ThePlayerLoadsAndPlaysAFile()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".wav")
        ' A copy under a fresh name, so the URL the player reports can be compared with this path.
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "silence.wav"), file)
        Using control As New MediaPlayer
            Dim player = control.Controls.OfType(Of AxWindowsMediaPlayer).Single()
            Dim played As New List(Of String)
            AddHandler player.PlayStateChange, Sub(s, e)
                                                   ' State 3 is Windows Media Player's playing state;
                                                   ' the lock guards the list that WaitFor reads.
                                                   If e.newState = 3 Then
                                                       SyncLock played
                                                           played.Add(player.URL)
                                                       End SyncLock
                                                   End If
                                               End Sub
            ' Loading a file already starts it playing once.
            control.SetFileName(file)
            Assert.True(WaitFor(Function() played.Contains(file)))
            ' Playing the same file again adds a second entry.
            control.PlayFileName(file)
            Assert.True(WaitFor(Function() played.Where(Function(u) u = file).Count() = 2))
        End Using
    End Sub
End Class
