' Stand-in for the Windows Media Player control (AxInterop.WMPLib, namespace AxWMPLib), called
' members only. Setting URL loads the file and plays it (wave files through SoundPlayer where the
' machine has sound); the play states are raised in order on a worker, as the player reports them
' after the call: 9 transitioning, 3 playing, 8 media ended, 1 stopped, 10 ready when the file is
' missing.
Imports System.Threading.Tasks
Imports System.Windows.Forms

Namespace AxWMPLib
    Public Class _WMPOCXEvents_PlayStateChangeEvent
        Public newState As Integer

        Public Sub New(newState As Integer)
            Me.newState = newState
        End Sub
    End Class

    Public Class AxWindowsMediaPlayer
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private _URL As String = ""
        Private playing As Integer
        Private queue As Task = Task.FromResult(0)
        Private sound As Media.SoundPlayer

        Public Event PlayStateChange(sender As Object, e As _WMPOCXEvents_PlayStateChangeEvent)

        ''' <summary>The persisted control state of the designer; the stand-in keeps no state in it.</summary>
        Public Property OcxState As AxHost.State
        Public ReadOnly Property Ctlcontrols As New WMPControls(Me)
        Private playState As Integer

        Public Property URL As String
            Get
                Return _URL
            End Get
            Set(value As String)
                _URL = value
                Dim run = Threading.Interlocked.Increment(playing)
                Report(9)
                queue = queue.ContinueWith(Sub() Play(value, run))
            End Set
        End Property

        Private Sub Play(file As String, run As Integer)
            If run <> playing Then Return
            If Not IO.File.Exists(file) Then
                Raise(10)
                Return
            End If
            Dim data = IO.File.ReadAllBytes(file)
            ' A wave file's length is its data size over its bytes per second.
            Dim seconds = If(data.Length > 44, (data.Length - 44) / Math.Max(1, BitConverter.ToInt32(data, 28)), 0)
            Raise(3)
            Try
                sound = New Media.SoundPlayer(New IO.MemoryStream(data))
                sound.Play()
            Catch ex As Exception
            End Try
            Threading.Thread.Sleep(CInt(seconds * 1000))
            If run <> playing Then Return
            Raise(8)
            Raise(1)
        End Sub

        Friend Sub [Stop]()
            Threading.Interlocked.Increment(playing)
            Try
                If sound IsNot Nothing Then sound.Stop()
            Catch ex As Exception
            End Try
            Report(1)
        End Sub

        Private Sub Report(state As Integer)
            queue = queue.ContinueWith(Sub() Raise(state))
        End Sub

        Private Sub Raise(state As Integer)
            playState = state
            RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent(state))
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf Invalidate))
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            e.Graphics.DrawString(IO.Path.GetFileName(_URL) & " (" & playState & ")", Font, Drawing.Brushes.Black, 2, 2)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class WMPControls
        Private ReadOnly player As AxWindowsMediaPlayer

        Friend Sub New(player As AxWindowsMediaPlayer)
            Me.player = player
        End Sub

        Public Sub [stop]()
            player.Stop()
        End Sub
    End Class
End Namespace
