' Keeps the campaign toolbar buttons (preview record, campaign start, campaign stop) in step with
' the CCO interface and the agent's withdraw state. Contact-state, withdraw and wrap-up events can
' arrive on another thread, so each handler marshals to the form's UI thread with BeginInvoke. All
' of them end in one refresh routine that recomputes visibility and enabling from current state.
' The constructor runs that refresh once directly, and the form becoming visible runs it again.
' Closing the form disposes the object, which sets every WithEvents field to Nothing and so
' detaches all event handlers.
Imports System.Windows.Forms

Namespace TK
''' <summary>
''' Setzt die Buttons der CCO Toolbar
''' </summary>
Public Class CCO_StatusStrip : Implements IDisposable
    Private WithEvents Form As Form
    Private WithEvents PreviewRecordButton As ToolStripButton
    Private WithEvents CampaignStartButton As ToolStripItem
    Private WithEvents CampaignStopButton As ToolStripItem
    Private WithEvents StatusItem As ToolStripItem

    Private WithEvents TK_CCO As I_CCO
    Private WithEvents TK_AgentStatus As I_AgentStatus

    ''' <summary>
    ''' When False, any withdraw state disables the preview and start buttons; when True, the
    ''' withdraw cause's AllowOutbound flag decides.
    ''' </summary>
    Private AllowPreviewInWrapup As Boolean

    Public Sub New(ByVal PreviewRecordButton As ToolStripButton, _
                   ByVal CampaignStartButton As ToolStripItem, _
                    ByVal CampaignStopButton As ToolStripItem, _
                    ByVal StatusItem As ToolStripItem, _
                    ByVal Form As Form, _
                    ByVal TK_CCO As I_CCO, _
                    ByVal TK_AgentStatus As I_AgentStatus, _
                    ByVal AllowPreviewInWrapup As Boolean)
        Me.Form = Form
        Me.PreviewRecordButton = PreviewRecordButton
        Me.CampaignStartButton = CampaignStartButton
        Me.CampaignStopButton = CampaignStopButton
        Me.TK_AgentStatus = TK_AgentStatus
        Me.StatusItem = StatusItem
        Me.TK_CCO = TK_CCO
        Me.AllowPreviewInWrapup = AllowPreviewInWrapup
        ' Called directly rather than marshalled, so it assumes the constructor runs on the UI
        ' thread; if the form is not yet visible it does nothing, and the VisibleChanged handler
        ' refreshes later.
        Invoke_ContactStateChanged(Nothing)
    End Sub
    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Form.FormClosed
        Dispose()
    End Sub
    Private Sub Form_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Form.VisibleChanged
        If Me.Form.Visible = True Then
            ' Catches up on any state changes that were skipped while the form was hidden, because
            ' the refresh ignores hidden forms.
            Invoke_ContactStateChanged(Me)
        End If
    End Sub
    Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Assigning Nothing to a WithEvents field removes its Handles wiring, so no
                ' further events reach this object after disposal.
                Form = Nothing
                PreviewRecordButton = Nothing
                CampaignStartButton = Nothing
                CampaignStopButton = Nothing
                StatusItem = Nothing
                TK_CCO = Nothing
                TK_AgentStatus = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable-Unterstützung "
    ' Dieser Code wird von Visual Basic hinzugefügt, um einen neue Dispose-Funktion korrekt zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Code für Bereinigung in Dispose(ByVal disposing As Boolean) weiter oben einfügen.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    Private Delegate Sub DELEGATE_ContactStateChanged(ByVal Sender As Object)
    Public Sub TK_CCO_ContactStateChanged(ByVal Sender As Object) Handles TK_CCO.ContactStateChanged
        ' Copies the field into a local so a concurrent Dispose cannot null it between the check
        ' and BeginInvoke; BeginInvoke needs a created window handle, hence the Created test.
        Dim CurrentForm As Form = _Form
        If CurrentForm IsNot Nothing Then
            If CurrentForm.Created Then
                CurrentForm.BeginInvoke(New DELEGATE_ContactStateChanged(AddressOf Invoke_ContactStateChanged), Sender)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shared refresh for every trigger. It must run on the UI thread, and it reads current state
    ''' instead of event arguments, so the same result comes from any caller. It quits silently
    ''' after disposal, when TK_CCO or Form is Nothing.
    ''' </summary>
    Private Sub Invoke_ContactStateChanged(ByVal Sender As Object)
        Try
            If TK_CCO Is Nothing Then Exit Sub
            If Form Is Nothing Then Exit Sub
            If Form.Visible = True Then

                Dim EnabledWhenOutbound As Boolean = True
                Dim EnabledWhenInbound As Boolean = True

                ' Both flags start as True and only a non-null WithdrawCause lowers them. Example:
                ' in withdraw with AllowPreviewInWrapup True and AllowOutbound False, the preview
                ' and start buttons stay visible if possible but are disabled.
                If TK_AgentStatus IsNot Nothing Then
                    If TK_AgentStatus.WithdrawCause IsNot Nothing Then
                        EnabledWhenOutbound = False
                        If AllowPreviewInWrapup = False Then
                            EnabledWhenInbound = False
                        Else
                            EnabledWhenInbound = TK_AgentStatus.WithdrawCause.AllowOutbound
                        End If
                    End If
                End If

                If PreviewRecordButton IsNot Nothing Then
                    PreviewRecordButton.Visible = TK_CCO.IsPreviewRecordPossible
                    PreviewRecordButton.Enabled = EnabledWhenInbound
                End If
                If CampaignStartButton IsNot Nothing Then
                    CampaignStartButton.Visible = TK_CCO.IsCampaignStartPossible
                    CampaignStartButton.Enabled = EnabledWhenInbound
                End If
                If CampaignStopButton IsNot Nothing Then
                    ' When neither stop nor start is possible, the stop button is shown greyed out
                    ' rather than hidden. Example: stop False and start True hides it; stop True
                    ' shows it enabled.
                    If TK_CCO.IsCampaignStopPossible = False And TK_CCO.IsCampaignStartPossible = False Then
                        CampaignStopButton.Visible = True
                        CampaignStopButton.Enabled = False
                    Else
                        CampaignStopButton.Visible = TK_CCO.IsCampaignStopPossible
                        CampaignStopButton.Enabled = True
                    End If
                End If
                If StatusItem IsNot Nothing Then
                End If
            End If
        Catch ex As Exception
            ' Errors are logged only, so one failed refresh leaves the buttons in their previous
            ' state without breaking the event source.
            Logging.TraceError(ex)
        End Try
    End Sub
    Private Sub PreviewRecordButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PreviewRecordButton.Click
        TK_CCO.PreviewRecord()
    End Sub
    Private Sub CampaignStartButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CampaignStartButton.Click
        ' Calls StartCampaign with an empty string argument.
        TK_CCO.StartCampaign("")
    End Sub
    Private Sub CampaignStopButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CampaignStopButton.Click
        TK_CCO.StopCampaign()
    End Sub
    Private Delegate Sub DELEGATE_InWithdraw(ByVal TimeOrOFF As Integer, ByVal WithdrawCause As I_WithdrawCause)
    Private Sub TK_AgentStatus_InWithdraw(ByVal TimeOrOFF As Integer, ByVal WithdrawCause As I_WithdrawCause) Handles TK_AgentStatus.InWithdraw
        Dim CurrentForm As Form = Form
        If CurrentForm IsNot Nothing Then
            If CurrentForm.Created Then
                CurrentForm.BeginInvoke(New DELEGATE_InWithdraw(AddressOf INVOKE_InWithdraw), TimeOrOFF, WithdrawCause)
            End If
        End If
    End Sub
    Private Sub INVOKE_InWithdraw(ByVal TimeOrOFF As Integer, ByVal WithdrawCause As I_WithdrawCause)
        ' The event arguments are ignored; the refresh rereads TK_AgentStatus.WithdrawCause
        ' itself.
        Invoke_ContactStateChanged(Me)
    End Sub
    Private Delegate Sub DELEGATE_InWrapUp(ByVal TimeOrOFF As Integer)
    Private Sub TK_AgentStatus_InWrapUp(ByVal TimeOrOFF As Integer) Handles TK_AgentStatus.InWrapUp
        Dim CurrentForm As Form = Form
        If CurrentForm IsNot Nothing Then
            If CurrentForm.Created Then
                CurrentForm.BeginInvoke(New DELEGATE_InWrapUp(AddressOf INVOKE_InWrapUp), TimeOrOFF)
            End If
        End If
    End Sub
    Private Sub INVOKE_InWrapUp(ByVal TimeOrOFF As Integer)
        Try
            ' Same full refresh as for a withdraw; wrap-up time is not shown on the toolbar.
            Invoke_ContactStateChanged(Me)
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
