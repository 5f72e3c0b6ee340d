' Extends BackgroundWorker with a modal progress window that opens only if the work is still
' running a short delay after start. RunWorkerAsync starts the work and a UI timer. When the timer
' ticks and the worker is still busy, the tick handler fills in Form_Progress and shows it with
' ShowDialog, blocking until the window closes. The progress and completion overrides marshal
' their updates onto that window with BeginInvoke, and completion closes and releases it.
Imports System.ComponentModel

Public Class TS_BackgroundWorker
    Inherits System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Created on the first timer tick that finds the worker busy; it is Nothing before that and
    ''' again after completion or disposal.
    ''' </summary>
    Private _ProgressForm As Form_Progress
    Private WithEvents _TimerDelay As System.Windows.Forms.Timer
    ''' <summary>
    ''' Delay in milliseconds, used as the timer interval; a value of zero or less means the window
    ''' is never shown.
    ''' </summary>
    Private _ShowProgressAfter As Integer = 5
    Private _Titel1 As String = "Fortschrittanzeige"
    Private _Titel2 As String = ""

#Region "Load Events"
    Public Delegate Sub DELEGATE_ProgressChanged(ByVal e As ProgressChangedEventArgs)
    Protected Overrides Sub OnProgressChanged(e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            If _ProgressForm IsNot Nothing AndAlso _ProgressForm.Created Then
                ' BeginInvoke runs the update on the window's thread and needs a created handle,
                ' hence the Created check; the base call below still raises ProgressChanged for
                ' subscribers.
                _ProgressForm.BeginInvoke(New DELEGATE_ProgressChanged(AddressOf INVOKE_ProgressChanged), New Object() {e})
            End If
        Catch ex As Exception

        End Try
        MyBase.OnProgressChanged(e)
    End Sub
    Private Sub INVOKE_ProgressChanged(ByVal e As ProgressChangedEventArgs)
        Try
            If _ProgressForm IsNot Nothing Then
                _ProgressForm.Text = e.ProgressPercentage & "% " & Titel1
                ' A percentage outside 0 to 100 makes this setter throw; the catch below swallows
                ' it, so the labels after it keep their old text.
                _ProgressForm.ProgressBar.Value = e.ProgressPercentage
                _ProgressForm.LabelTitel1.Text = Titel1
                _ProgressForm.LabelTitel2.Text = Titel2
                ' Only string UserState values change the detail line; any other value leaves the
                ' previous text.
                If TypeOf e.UserState Is String Then
                    _ProgressForm.LabelDetail.Text = e.UserState.ToString
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Delegate Sub DELEGATE_RunWorkerCompleted(ByVal e As RunWorkerCompletedEventArgs)
    Protected Overrides Sub OnRunWorkerCompleted(ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            If _ProgressForm IsNot Nothing AndAlso _ProgressForm.Created Then
                _ProgressForm.BeginInvoke(New DELEGATE_RunWorkerCompleted(AddressOf INVOKE_RunWorkerCompleted), New Object() {e})
            End If
        Catch ex As Exception

        End Try
        MyBase.OnRunWorkerCompleted(e)
    End Sub
    Private Sub INVOKE_RunWorkerCompleted(ByVal e As RunWorkerCompletedEventArgs)
        Try
            If _ProgressForm IsNot Nothing Then
                ' Closing the window ends the ShowDialog call in the tick handler, where IsBusy
                ' is by then false.
                _ProgressForm.Close()
                _ProgressForm.Dispose()
                _ProgressForm = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Because this member is Shadows rather than Overrides, the delay timer starts only when it is
    ''' called through a TS_BackgroundWorker reference, not through a BackgroundWorker one.
    ''' </summary>
    Public Shadows Sub RunWorkerAsync()
        MyBase.RunWorkerAsync()
        If _ShowProgressAfter > 0 Then
            _TimerDelay = New System.Windows.Forms.Timer()
            _TimerDelay.Interval = _ShowProgressAfter
            _TimerDelay.Start()
        End If
    End Sub
    Private Sub TS_BackgroundWorker_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If _TimerDelay IsNot Nothing Then
            _TimerDelay.Dispose()
            _TimerDelay = Nothing
        End If
        If _ProgressForm IsNot Nothing Then
            _ProgressForm.Dispose()
            _ProgressForm = Nothing
        End If
    End Sub
    Private Sub _TimerDelay_Tick(sender As Object, e As System.EventArgs) Handles _TimerDelay.Tick
        _TimerDelay.Stop()
        ' If the work finished within the delay, no window appears at all.
        If Me.IsBusy Then
            If _ProgressForm Is Nothing Then
                _ProgressForm = New Form_Progress
            End If
            _ProgressForm.TopMost = True
            _ProgressForm.ProgressBar.Value = 0
            _ProgressForm.ProgressBar.Maximum = 100
            _ProgressForm.Text = Titel1
            _ProgressForm.LabelDetail.Text = ""
            _ProgressForm.LabelTitel1.Text = Titel1
            _ProgressForm.LabelTitel2.Text = Titel2
            _ProgressForm.PanelCancel.Visible = Me.WorkerSupportsCancellation
            If Me.WorkerSupportsCancellation Then
            Else
                ' Without a cancel button, the window is narrowed and placed in the screen corner
                ' instead of its default position.
                _ProgressForm.Width = 290
                _ProgressForm.StartPosition = System.Windows.Forms.FormStartPosition.Manual
                Dim rcWorkingArea As Rectangle = Screen.GetWorkingArea(rcWorkingArea) ' primaries working area
                ' Example: for a working area at 0,0 sized 1920 by 1040 and the 290 width, x =
                ' 1920 + 0 - 290 - 20 = 1610, and y is 1040 minus the window height minus 20.
                _ProgressForm.Location = New Point(rcWorkingArea.Width + rcWorkingArea.Left - _ProgressForm.Width - 20, rcWorkingArea.Height + rcWorkingArea.Top - _ProgressForm.Height - 20) ' attached to bottom right corner
            End If
            ' This call blocks here while the message loop keeps running, so marshalled progress
            ' and completion calls still reach the window.
            _ProgressForm.ShowDialog()
            ' Progress Dialog wurde durch Cancel geschlossen
            If Me.IsBusy AndAlso Me.WorkerSupportsCancellation Then
                ' Reaching this line while still busy means the window closed before completion,
                ' so that close is turned into a cancellation request.
                Me.CancelAsync()
            End If
        End If
    End Sub

    Public Shadows Property WorkerSupportsCancellation As Boolean
        Get
            Return MyBase.WorkerSupportsCancellation
        End Get
        Set(value As Boolean)
            MyBase.WorkerSupportsCancellation = value
            If _ProgressForm IsNot Nothing AndAlso _ProgressForm.Created Then
                ' Switches the cancel panel on the window's own thread when the setting changes
                ' while the dialog is open.
                _ProgressForm.BeginInvoke(New DELEGATE_ToForm(AddressOf ShowCancelButton))
            End If
        End Set
    End Property
    Private Sub ShowCancelButton()
        If _ProgressForm IsNot Nothing Then
            _ProgressForm.PanelCancel.Visible = MyBase.WorkerSupportsCancellation
        End If
    End Sub
    Public Delegate Sub DELEGATE_ToForm()

    Public Property ShowProgressAfter As Integer
        Get
            Return _ShowProgressAfter
        End Get
        Set(value As Integer)
            _ShowProgressAfter = value
        End Set
    End Property

    ''' <summary>
    ''' Read on every progress update, so a change during the run shows up with the next report.
    ''' </summary>
    Public Property Titel1 As String
        Get
            Return _Titel1
        End Get
        Set(value As String)
            _Titel1 = value
        End Set
    End Property

    Public Property Titel2 As String
        Get
            Return _Titel2
        End Get
        Set(value As String)
            _Titel2 = value
        End Set
    End Property
#End Region

End Class
