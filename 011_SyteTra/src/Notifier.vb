''' <summary>
''' Shows balloon messages through one shared tray icon, created on first use with the resource
''' icon, and clears them directly or after a timeout run by one shared timer. While
''' HideNotifyIconAfterTimeout is set, clearing also hides the icon. Once a caller supplies its own
''' icon through the property, that flag turns off, and clearing only empties the balloon while the
''' icon stays visible. The timed overload schedules Hide through the timer, and Tick disposes the
''' timer before hiding.
''' </summary>
Public Class Notifier

    Private Shared WithEvents _ErrorNotifiery As NotifyIcon
    Private Shared WithEvents _TimerHide As Timer
    Public Shared HideNotifyIconAfterTimeout As Boolean = True

    Public Shared Property ErrorNotifiery As NotifyIcon
        Get

            If _ErrorNotifiery Is Nothing Then
                _ErrorNotifiery = New NotifyIcon
                _ErrorNotifiery.Icon = My.Resources.Notify_Icon
            End If
            Return _ErrorNotifiery
        End Get

        Set(value As NotifyIcon)
            _ErrorNotifiery = value
            HideNotifyIconAfterTimeout = False
        End Set
    End Property


#Region "Invoke Code"

    ''' <summary>
    ''' A positive delay restarts the single timer from zero; zero or less disposes it and cancels
    ''' any pending hide.
    ''' </summary>
    Private Shared Sub NotifierHideIn(ByVal InMilliseconds As Int32)
        If InMilliseconds > 0 Then
            If _TimerHide Is Nothing Then _TimerHide = New Timer
            With _TimerHide
                .Stop()
                .Interval = InMilliseconds
                .Start()
            End With
        Else
            If _TimerHide IsNot Nothing Then
                _TimerHide.Dispose()
            End If
            _TimerHide = Nothing
        End If
    End Sub

#End Region

#Region "Nofify public"


    ''' <summary>
    ''' Hides the icon only while auto-hiding is on; otherwise it clears the balloon through
    ''' Notify(Nothing) and leaves the icon shown.
    ''' </summary>
    Public Shared Sub Hide()
        If HideNotifyIconAfterTimeout Then
            ErrorNotifiery.Visible = False
        Else
            Notify(Nothing)
        End If
    End Sub


    Public Shared Sub Notify(ByVal Message As Log.TraceMessage)
        ' Any failing step is skipped and the next one runs, so this overload does not raise.
        On Error Resume Next
        With ErrorNotifiery
            If Message Is Nothing Then
                ' An already empty balloon is left alone; otherwise the icon is hidden, and it is
                ' shown again only when auto-hiding is off.
                If .BalloonTipText = "" Then
                Else
                    .BalloonTipText = ""
                    .Visible = False
                    If Not HideNotifyIconAfterTimeout Then .Visible = True
                End If
                .Tag = Nothing
            Else
                If Not String.IsNullOrEmpty(Message.NotifierText) Then
                    .BalloonTipTitle = Message.Titel
                    ' The text is cut to its first 500 characters; a message with empty
                    ' NotifierText changes nothing at all.
                    .BalloonTipText = Left(Message.NotifierText, 500)
                    .Visible = True
                    Select Case Message.Level
                        Case TraceLevel.Error : .BalloonTipIcon = ToolTipIcon.Error
                        Case TraceLevel.Warning : .BalloonTipIcon = ToolTipIcon.Warning
                        Case TraceLevel.Info : .BalloonTipIcon = ToolTipIcon.Info
                        Case Else : .BalloonTipIcon = ToolTipIcon.None
                    End Select
                    .Tag = Message
                    .ShowBalloonTip(2000)

                End If
            End If
        End With

    End Sub

    Public Shared Sub Notify(ByVal Titel As String, ByVal ex As Exception, Optional ByVal AdditionalInfo As String = "", Optional ByVal TipIcon As ToolTipIcon = ToolTipIcon.Error)
        With ErrorNotifiery
            If ex Is Nothing Then
                If HideNotifyIconAfterTimeout Then .Visible = False
                .Tag = Nothing
            Else
                .BalloonTipTitle = Titel
                .BalloonTipText = ex.Message & vbNewLine & AdditionalInfo
                .Visible = True
                .BalloonTipIcon = TipIcon
                .Tag = Nothing
                .ShowBalloonTip(2000)
            End If
        End With
    End Sub

    Public Shared Sub Notify(ByVal Titel As String, ByVal Info As String, Optional ByVal TipIcon As ToolTipIcon = ToolTipIcon.Info, Optional ByVal HideIn As Int32 = 0)
        With ErrorNotifiery

            If Info = "" Then
                If HideNotifyIconAfterTimeout Then .Visible = False
                .Tag = Nothing
            Else
                .BalloonTipTitle = Titel
                .BalloonTipText = Info
                .Visible = True
                .BalloonTipIcon = TipIcon
                .Tag = Nothing
                .ShowBalloonTip(2000)
            End If

        End With
        ' Runs even for empty Info, so a call with the default HideIn of 0 also cancels an earlier
        ' scheduled hide.
        NotifierHideIn(HideIn)
    End Sub

#End Region

#Region "Event Handler"

    Private Shared Sub _TimerOff_Tick(sender As Object, e As EventArgs) Handles _TimerHide.Tick
        NotifierHideIn(0)
        Hide()
    End Sub


    Private Shared Sub _ErrorNotifiery_BalloonTipClicked(sender As Object, e As EventArgs) Handles _ErrorNotifiery.BalloonTipClicked
        If ErrorNotifiery.Tag Is Nothing Then
        Else
        End If

    End Sub

    Private Shared Sub _ErrorNotifiery_DoubleClick(sender As Object, e As EventArgs) Handles _ErrorNotifiery.DoubleClick
        If ErrorNotifiery.Tag Is Nothing Then
        Else
        End If

    End Sub

#End Region

End Class
