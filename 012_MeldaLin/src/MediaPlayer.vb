' Wraps a Windows Media Player control so that a file can wait behind a silence.wav placeholder
' and be loaded later. While Loading is set, PlayStateChange ignores the URL and stop calls made
' here. When the player changes state while the placeholder is loaded, a one-shot timer loads the
' stored file name on the UI thread.
Imports AxWMPLib
Public Class MediaPlayer
    Private _FileName As String
    Private Loading As Boolean

    ''' <summary>
    ''' SetFileName loads this placeholder, and PlayStateChange compares the player's URL with this
    ''' exact path.
    ''' </summary>
    Private SilenceWav As String = My.Application.Info.DirectoryPath & "\silence.wav"

    Private WithEvents TimerSetFileName As New Timers.Timer

    Public Sub SetFileName(ByVal FileName As String)
        Loading = True
        AxWindowsMediaPlayer1.Ctlcontrols.stop()
        _FileName = FileName
        AxWindowsMediaPlayer1.URL = SilenceWav
        AxWindowsMediaPlayer1.Ctlcontrols.stop()
        Loading = False
    End Sub
    Public Sub PlayFileName(ByVal FileName As String)
        Loading = True
        AxWindowsMediaPlayer1.Ctlcontrols.stop()
        _FileName = FileName
        AxWindowsMediaPlayer1.URL = _FileName
        Loading = False
    End Sub

    Private Sub AxWindowsMediaPlayer1_PlayStateChange(ByVal sender As Object, ByVal e As _WMPOCXEvents_PlayStateChangeEvent) Handles AxWindowsMediaPlayer1.PlayStateChange
        If Loading = False Then
            If AxWindowsMediaPlayer1.URL = SilenceWav Then
                TimerSetFileName.Interval = 1
                ' Raising Elapsed on the form's thread lets the handler use the ActiveX control,
                ' and the 1 ms delay moves the swap out of the event.
                TimerSetFileName.SynchronizingObject = Me
                TimerSetFileName.Start()
            End If
        End If
    End Sub

    Private Sub TimerSetFileName_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerSetFileName.Elapsed
        TimerSetFileName.Stop()
        Loading = True
        AxWindowsMediaPlayer1.Ctlcontrols.stop()
        AxWindowsMediaPlayer1.URL = _FileName
        Loading = False
    End Sub

    Private Sub MediaPlayer_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            TimerSetFileName.Dispose()
            AxWindowsMediaPlayer1.Dispose()
        Catch ex As Exception
            Return
        End Try
    End Sub

End Class
