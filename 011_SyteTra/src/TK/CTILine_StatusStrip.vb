' Binds a set of WinForms tool strip items (call buttons, a phone number field and a status label)
' to an I_CTI line. It shows only the buttons whose action the line reports as possible, and it
' forwards clicks to the line's call methods. Line events only resolve the owning form and
' BeginInvoke the real refresh onto its thread. That refresh is skipped while the form, or the
' parent control when there is no form, is hidden, so a later visibility change triggers it again.
' Replacing the line through CTI_Line rewires the WithEvents handlers, moves the line's context
' menu onto the tool strip and refreshes. Closing the form disposes the instance, which drops its
' references.
Imports SyteTra.TK

Namespace TK
Public Class CTILine_StatusStrip
    Implements IDisposable

    ' To detect redundant calls
    Private disposedValue As Boolean

#Region "Variables"
    ''' <summary>
    ''' Every refresh is posted to this form's thread. When it is Nothing, the event handlers fill
    ''' it from _Parent.FindForm. Its FormClosed event disposes this object, and its VisibleChanged
    ''' event triggers a refresh.
    ''' </summary>
    Private WithEvents _Form As Form
    ''' <summary>
    ''' Used instead of _Form as the visibility gate when no form is known, and as the source for
    ''' finding one.
    ''' </summary>
    Private WithEvents _Parent As Control
    Private WithEvents MakeCallButton As ToolStripButton
    Private WithEvents ReleaseCallButton As ToolStripButton
    Private WithEvents TransferCallButton As ToolStripButton
    Private WithEvents ConferenceCallButton As ToolStripButton
    Private WithEvents HoldButton As ToolStripButton
    Private WithEvents UnHoldButton As ToolStripButton
    Private WithEvents SwapHoldButton As ToolStripButton

    Private WithEvents TakeCallButton As ToolStripButton
    Private WithEvents MakeCallPhoneNumber As ToolStripComboBox
    ''' <summary>
    ''' Set only by the second constructor. When both number fields are set, MakeCallButton_Click
    ''' reads this one last, so its text wins.
    ''' </summary>
    Private WithEvents MakeCallPhoneNumberTextBox As Control
    Private WithEvents DialPadButton As ToolStripButton
    Private WithEvents StatusItem As ToolStripItem
    ''' <summary>
    ''' Assigning this WithEvents field unhooks CallStateChanged, LineStateChanged and
    ''' ActiveLineChanged from the old line and hooks them to the new one.
    ''' </summary>
    Private WithEvents TK_CTILine As I_CTI
    ''' <summary>
    ''' The constructor's context menu choice uses its parameter directly. This field is stored at
    ''' the end of the first constructor, and the second constructor leaves it at True. Later
    ''' CTI_Line assignments consult it.
    ''' </summary>
    Private ShowTapiContextMenu As Boolean = True
#End Region

    ''' <summary>
    ''' Setting Nothing removes the tool strip's context menu and queues a refresh with no line.
    ''' That refresh falls into the logged-out branch: MakeCall is shown disabled and every other
    ''' button is hidden.
    ''' </summary>
    Public Property CTI_Line As I_CTI
        Get
            Return TK_CTILine
        End Get
        Set(value As I_CTI)
            TK_CTILine = value

            If MakeCallButton IsNot Nothing Then
                If ShowTapiContextMenu AndAlso TK_CTILine IsNot Nothing Then
                    If MakeCallButton.Owner IsNot Nothing Then MakeCallButton.Owner.ContextMenuStrip = TK_CTILine.CTI_ContextMenu
                Else
                    If MakeCallButton.Owner IsNot Nothing Then MakeCallButton.Owner.ContextMenuStrip = Nothing
                End If
            End If
            TK_CTILine_CallStateChanged(TK_CTILine, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Full toolbar variant. When a line and MakeCallButton are given, MakeCallButton.Owner is
    ''' dereferenced directly, so the button must already sit on a tool strip.
    ''' </summary>
    Sub New(MakeCallButton As ToolStripButton, ReleaseCallButton As ToolStripButton, TransferCallButton As ToolStripButton,
            ConferenceCallButton As ToolStripButton, HoldButton As ToolStripButton, UnHoldButton As ToolStripButton,
            SwapHoldButton As ToolStripButton, TakeCallButton As ToolStripButton, MakeCallPhoneNumber As ToolStripItem, DialPadButton As ToolStripButton, StatusItem As ToolStripItem, Form As Form, TK_CTILine As I_CTI, Optional ShowTapiContextMenu As Boolean = True)

        _Form = Form

        Me.MakeCallButton = MakeCallButton
        Me.ReleaseCallButton = ReleaseCallButton
        Me.TransferCallButton = TransferCallButton
        Me.ConferenceCallButton = ConferenceCallButton
        Me.HoldButton = HoldButton
        Me.UnHoldButton = UnHoldButton
        Me.SwapHoldButton = SwapHoldButton
        Me.TakeCallButton = TakeCallButton
        Me.MakeCallPhoneNumber = MakeCallPhoneNumber
        Me.DialPadButton = DialPadButton
        Me.StatusItem = StatusItem
        Me.TK_CTILine = TK_CTILine
        If TK_CTILine IsNot Nothing Then
            If MakeCallButton IsNot Nothing Then
                If ShowTapiContextMenu Then
                    MakeCallButton.Owner.ContextMenuStrip = TK_CTILine.CTI_ContextMenu
                Else
                    MakeCallButton.Owner.ContextMenuStrip = Nothing
                End If
            End If

            ' The initial refresh is queued only while the form is visible. Otherwise
            ' Form_VisibleChanged performs it when the form is first shown.
            If Form.Visible Then
                TK_CTILine_CallStateChanged(TK_CTILine, TK_CTILine.ActiveCall)
            End If
        Else
            ' With no line, a refresh with a Nothing CTI is queued, which puts the toolbar into
            ' its disabled layout.
            TK_CTILine_CallStateChanged(Nothing, Nothing)
        End If
        Me.ShowTapiContextMenu = ShowTapiContextMenu
    End Sub

    ''' <summary>
    ''' Compact variant with four buttons and any Control as the number field. The hold, unhold,
    ''' swap, conference, dial pad and status fields stay Nothing, so the refresh skips them.
    ''' </summary>
    Sub New(MakeCallButton As ToolStripButton, ReleaseCallButton As ToolStripButton, TransferCallButton As ToolStripButton, TakeCallButton As ToolStripButton, MakeCallPhoneNumberTextBox As Control, Form As Form, TK_CTILine As I_CTI, Optional ShowTapiContextMenu As Boolean = True)
        _Form = Form
        Me.MakeCallButton = MakeCallButton
        Me.ReleaseCallButton = ReleaseCallButton
        Me.TransferCallButton = TransferCallButton
        Me.TakeCallButton = TakeCallButton
        Me.MakeCallPhoneNumberTextBox = MakeCallPhoneNumberTextBox
        Me.TK_CTILine = TK_CTILine
        If TK_CTILine IsNot Nothing And ShowTapiContextMenu Then
            If MakeCallButton IsNot Nothing Then MakeCallButton.Owner.ContextMenuStrip = TK_CTILine.CTI_ContextMenu
        Else
            If MakeCallButton IsNot Nothing Then MakeCallButton.Owner.ContextMenuStrip = Nothing
        End If

        ' Queues the same refresh that a line state change would, with the bound line as sender.
        TK_CTILine_LineStateChanged(TK_CTILine)
    End Sub

    ''' <summary>
    ''' Raised synchronously before dialing. A handler may rewrite any ByRef argument, and the
    ''' rewritten values are the ones read when MakeCall is invoked.
    ''' </summary>
    Public Event NeedMakeCallInformations(ByRef PhoneNumber As String, ByRef ProjectCode As String, ByRef CallingNumber As String, ByRef CallingAs As String, ByRef StartVoiceRecording As Boolean, ByRef RecordingSuffix As String)
    ''' <summary>
    ''' Default project code offered to handlers. A local copy is passed, so a handler's change
    ''' affects that one call only and leaves this field unchanged.
    ''' </summary>
    Public ProjectCode As String = ""
    Private Sub MakeCallButton_Click(sender As Object, e As EventArgs) Handles MakeCallButton.Click

        If MakeCallPhoneNumber IsNot Nothing Or MakeCallPhoneNumberTextBox IsNot Nothing Then
            Dim PhoneNumber As String = ""
            Dim StartVoiceRecording As Boolean = False
            Dim RecordingSuffix As String = ""

            If MakeCallPhoneNumber IsNot Nothing Then PhoneNumber = MakeCallPhoneNumber.Text
            If MakeCallPhoneNumberTextBox IsNot Nothing Then PhoneNumber = MakeCallPhoneNumberTextBox.Text

            ' With an empty number, the event is not raised and nothing is dialed.
            If PhoneNumber <> "" Then
                Dim _ProjectCode As String = ProjectCode
                Dim CallingNumber As String = ""
                Dim CallingAs As String = ""

                RaiseEvent NeedMakeCallInformations(PhoneNumber, _ProjectCode, CallingNumber, CallingAs, StartVoiceRecording, RecordingSuffix)
                If TK_CTILine IsNot Nothing Then TK_CTILine.MakeCall(PhoneNumber, _ProjectCode, CallingNumber, False, StartVoiceRecording, RecordingSuffix)
            End If
        End If
    End Sub

    Sub FindParentTag(Parent As Control, Tp As Type)

    End Sub

    Private Sub ReleaseCallButton_Click(sender As Object, e As EventArgs) Handles ReleaseCallButton.Click
        ' Both branches release with an empty argument whenever a line is bound.
        If TK_CTILine IsNot Nothing AndAlso TK_CTILine.ActiveCall IsNot Nothing Then
            TK_CTILine.ReleaseCall("")
        ElseIf TK_CTILine IsNot Nothing Then
            TK_CTILine.ReleaseCall("")
        End If
    End Sub

    Private Sub TransferCallButton_Click(sender As Object, e As EventArgs) Handles TransferCallButton.Click
        ' Reads ActiveCall.CallId, so an active call is expected. The refresh shows this button
        ' only while IsTransferCallPossible is True.
        If TK_CTILine IsNot Nothing Then TK_CTILine.TransferCall(TK_CTILine.ActiveCall.CallId, "")
    End Sub

    Private Sub TakeCallButton_Click(sender As Object, e As EventArgs) Handles TakeCallButton.Click
        If TK_CTILine IsNot Nothing Then
            ' Like transfer, this reads ActiveCall.CallId, so it depends on an active call
            ' existing.
            TK_CTILine.TakeCall(TK_CTILine.ActiveCall.CallId)
        End If
    End Sub

    ''' <summary>
    ''' Runs on whichever thread raised the event and only posts the real work. Nothing is queued
    ''' when no form is known or its handle is not yet created, because BeginInvoke needs a window
    ''' handle. Exceptions are logged, not rethrown.
    ''' </summary>
    Private Sub TK_CTILine_CallStateChanged(CTI As I_CTI, _Call As I_Call) Handles TK_CTILine.CallStateChanged
        Try
            If _Form Is Nothing AndAlso _Parent IsNot Nothing Then
                _Form = _Parent.FindForm
            End If

            Dim CurrentForm As Form = _Form
            If CurrentForm IsNot Nothing AndAlso CurrentForm.Created Then
                CurrentForm.BeginInvoke(New DELEGATE_CallStateChanged(AddressOf Invoke_CallStateChanged), CTI, _Call)
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub


    Private Delegate Sub DELEGATE_CallStateChanged(CTI As I_CTI, _Call As I_Call)
    ''' <summary>
    ''' Runs on the form's thread. The line counts as usable when CTI is given and it either has no
    ''' agent status handler or is not LOGGED_OUT. The capability checks below read the bound
    ''' TK_CTILine, not the CTI argument.
    ''' </summary>
    Private Sub Invoke_CallStateChanged(CTI As I_CTI, _Call As I_Call)
        Try
            If CTI IsNot Nothing AndAlso (CTI.AgentStatusHandler Is Nothing OrElse CTI.AgentStatusHandler.LineStatus <> I_AgentStatus.LineStates.LOGGED_OUT) Then
                ' Counts the action buttons shown. The dial pad is not counted.
                Dim ButtonsVisible As Integer = 0
                ' Hidden hosts are not refreshed. The VisibleChanged handlers requeue the refresh
                ' when the host is shown.
                If _Form Is Nothing Then
                    If _Parent Is Nothing Then Return
                    If _Parent.Visible = False Then Return
                Else
                    If _Form.Visible = False Then Return
                End If

                If MakeCallButton IsNot Nothing Then
                    Dim MakeCall_Visible As Boolean = TK_CTILine.IsMakeCallPossible
                    MakeCallButton.Visible = MakeCall_Visible
                    If MakeCall_Visible Then ButtonsVisible += 1
                End If

                If ReleaseCallButton IsNot Nothing Then
                    ' Release is hidden when the only call can be unheld. For example, Calls.Count
                    ' = 1 with IsUnHoldPossible True hides it. With two calls, it follows
                    ' IsReleaseCallPossible alone.
                    Dim ReleaseCall_Visible As Boolean = TK_CTILine.IsReleaseCallPossible And Not (TK_CTILine.IsUnHoldPossible And TK_CTILine.Calls.Count = 1)
                    ReleaseCallButton.Visible = ReleaseCall_Visible
                    If ReleaseCall_Visible Then ButtonsVisible += 1
                End If

                If TakeCallButton IsNot Nothing Then
                    Dim TakeCall_Visible As Boolean = TK_CTILine.IsTakeCallPossible
                    TakeCallButton.Visible = TakeCall_Visible
                    If TakeCall_Visible Then ButtonsVisible += 1
                End If

                If TransferCallButton IsNot Nothing Then
                    Dim TransferCall_Visible As Boolean = TK_CTILine.IsTransferCallPossible
                    TransferCallButton.Visible = TransferCall_Visible
                    If TransferCall_Visible Then ButtonsVisible += 1
                End If

                If ConferenceCallButton IsNot Nothing Then
                    ' Conference needs at least two calls. With Calls.Count = 1 it stays hidden
                    ' even if the line allows it.
                    Dim ConferenceCall_Visible As Boolean = TK_CTILine.IsConferenceCallPossible And TK_CTILine.Calls.Count > 1
                    ConferenceCallButton.Visible = ConferenceCall_Visible
                    If ConferenceCall_Visible Then ButtonsVisible += 1
                End If
                If HoldButton IsNot Nothing Then
                    Dim Visible As Boolean = TK_CTILine.IsHoldPossible
                    HoldButton.Visible = Visible
                    If Visible Then ButtonsVisible += 1
                End If
                If UnHoldButton IsNot Nothing Then
                    Dim Visible As Boolean = TK_CTILine.IsUnHoldPossible
                    UnHoldButton.Visible = Visible
                    If Visible Then ButtonsVisible += 1
                End If
                If SwapHoldButton IsNot Nothing Then
                    Dim Visible As Boolean = TK_CTILine.IsSwapHoldPossible
                    SwapHoldButton.Visible = Visible
                    If Visible Then ButtonsVisible += 1
                End If

                If DialPadButton IsNot Nothing Then
                    ' In the usable state the dial pad is always shown. It is hidden only in the
                    ' branch below.
                    Dim DialPad_Visible As Boolean = True
                    DialPadButton.Visible = DialPad_Visible
                End If

                ' Has its own Try, so a failing TK_Settings lookup by call state is logged without
                ' skipping the MakeCall enabling that follows.
                Try
                    If StatusItem IsNot Nothing Then
                        If TK_CTILine.ActiveCall IsNot Nothing Then
                            StatusItem.Text = TK_CTILine.TK_Settings(TK_CTILine.ActiveCall.State)
                        Else
                            StatusItem.Text = ""
                        End If
                    End If
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try

                ' Keeps the toolbar from going empty. If every capability check returns False, the
                ' count is 0, and MakeCall is shown but disabled.
                If ButtonsVisible = 0 Then
                    If MakeCallButton IsNot Nothing Then
                        MakeCallButton.Visible = True
                        MakeCallButton.Enabled = False
                    End If
                Else
                    If MakeCallButton IsNot Nothing Then MakeCallButton.Enabled = True
                End If
            Else
                ' No line, or agent logged out. This branch runs without the visibility gate. It
                ' clears only the combo box number field, not the text box.
                If MakeCallButton IsNot Nothing Then
                    MakeCallButton.Visible = True
                    MakeCallButton.Enabled = False
                End If

                If ReleaseCallButton IsNot Nothing Then ReleaseCallButton.Visible = False
                If TakeCallButton IsNot Nothing Then TakeCallButton.Visible = False
                If TransferCallButton IsNot Nothing Then TransferCallButton.Visible = False
                If ConferenceCallButton IsNot Nothing Then ConferenceCallButton.Visible = False
                If HoldButton IsNot Nothing Then HoldButton.Visible = False
                If UnHoldButton IsNot Nothing Then UnHoldButton.Visible = False
                If SwapHoldButton IsNot Nothing Then SwapHoldButton.Visible = False
                If MakeCallPhoneNumber IsNot Nothing Then MakeCallPhoneNumber.Text = ""
                If DialPadButton IsNot Nothing Then DialPadButton.Visible = False

            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Disposing clears the WithEvents fields, which detaches every handler this class attached to
    ''' the form, the parent and the line.
    ''' </summary>
    Private Sub Form_FormClosed(sender As Object, e As FormClosedEventArgs) Handles _Form.FormClosed
        Me.Dispose()
    End Sub

    Private Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles _Form.VisibleChanged
        ' The flag is read from _Form itself, so this handler expects _Form to still be set when
        ' the event fires.
        If _Form.Visible And TK_CTILine IsNot Nothing Then
            TK_CTILine_CallStateChanged(TK_CTILine, TK_CTILine.ActiveCall)
        End If
    End Sub

#Region "IDisposable Support"
    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Clears references only. The tool strip items belong to the form and are not disposed
        ' here. Clearing the WithEvents fields detaches their handlers.
        If Not Me.disposedValue Then
            If disposing Then
                Me._Form = Nothing
                Me.MakeCallButton = Nothing
                Me.ReleaseCallButton = Nothing
                Me.TransferCallButton = Nothing
                Me.MakeCallPhoneNumber = Nothing
                Me.MakeCallPhoneNumberTextBox = Nothing
                Me.TakeCallButton = Nothing
                Me.StatusItem = Nothing
                Me._Parent = Nothing
                Me.TK_CTILine = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Enter in either number field dials through PerformClick, so it takes the same path as a
    ''' mouse click, including NeedMakeCallInformations.
    ''' </summary>
    Private Sub MakeCallPhoneNumber_KeyDown(sender As Object, e As KeyEventArgs) Handles MakeCallPhoneNumber.KeyDown, MakeCallPhoneNumberTextBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.MakeCallButton.PerformClick()
            ' Handled and SuppressKeyPress keep the Enter from being processed further as a key
            ' press by the field.
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' Supplies the host for the visibility gate and the form lookup when no form was given.
    ''' Setting it queues a refresh when a line is bound.
    ''' </summary>
    Public Property Parent As Control
        Get
            Return _Parent
        End Get
        Set(value As Control)
            _Parent = value
            If TK_CTILine IsNot Nothing Then
                TK_CTILine_CallStateChanged(TK_CTILine, TK_CTILine.ActiveCall)
            End If
        End Set
    End Property

    Private Sub _Parent_VisibleChanged(sender As Object, e As EventArgs) Handles _Parent.VisibleChanged
        ' Only becoming visible matters, since refreshes are skipped while the parent is hidden.
        If Me._Parent.Visible Then
            If TK_CTILine IsNot Nothing Then
                TK_CTILine_CallStateChanged(TK_CTILine, TK_CTILine.ActiveCall)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same lazy form lookup and BeginInvoke posting as TK_CTILine_CallStateChanged,
    ''' without its Try.
    ''' </summary>
    Private Sub TK_CTILine_LineStateChanged(Sender As Object) Handles TK_CTILine.LineStateChanged
        If _Form Is Nothing AndAlso _Parent IsNot Nothing Then
            _Form = _Parent.FindForm
        End If

        Dim CurrentForm As Form = _Form
        If CurrentForm IsNot Nothing AndAlso CurrentForm.Created Then
            CurrentForm.BeginInvoke(New DELEGATE_LineStateChanged(AddressOf Invoke_LineStateChanged), Sender)
        End If

    End Sub

    Private Delegate Sub DELEGATE_LineStateChanged(Sender As Object)
    ''' <summary>
    ''' Chooses the MakeCall image by the current image's size. A 24-pixel-wide image is replaced by
    ''' MakeCallImageLarge, and a 16-pixel one by MakeCallImageSmall. A full call state refresh then
    ''' runs with Sender as the line. Without a line, only MakeCall and Release are disabled.
    ''' </summary>
    Private Sub Invoke_LineStateChanged(Sender As Object)
        Try
            If TK_CTILine IsNot Nothing Then
                If MakeCallButton IsNot Nothing AndAlso MakeCallButton.Image IsNot Nothing Then

                    If MakeCallButton.Image.Width > 16 Then
                        MakeCallButton.Image = TK_CTILine.MakeCallImageLarge
                    Else
                        MakeCallButton.Image = TK_CTILine.MakeCallImageSmall
                    End If

                End If

                Invoke_CallStateChanged(Sender, Nothing)
            Else
                If MakeCallButton IsNot Nothing Then MakeCallButton.Enabled = False
                If ReleaseCallButton IsNot Nothing Then ReleaseCallButton.Enabled = False
            End If


        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    Private Sub HoldButton_Click(sender As Object, e As EventArgs) Handles HoldButton.Click
        ' Reads ActiveCall.CallId, so an active call is expected. Unhold, conference and swap
        ' below pass empty arguments instead.
        If TK_CTILine IsNot Nothing Then TK_CTILine.HoldCall(TK_CTILine.ActiveCall.CallId)
    End Sub

    Private Sub UnHoldButton_Click(sender As Object, e As EventArgs) Handles UnHoldButton.Click
        If TK_CTILine IsNot Nothing Then TK_CTILine.UnHoldCall("")
    End Sub

    Private Sub ConferenceCallButton_Click(sender As Object, e As EventArgs) Handles ConferenceCallButton.Click
        If TK_CTILine IsNot Nothing Then TK_CTILine.ConferenceCall("", "")
    End Sub

    Private Sub SwapHoldButton_Click(sender As Object, e As EventArgs) Handles SwapHoldButton.Click
        If TK_CTILine IsNot Nothing Then TK_CTILine.SwapHold("", "")
    End Sub

    Private Sub DialPadButton_Click(sender As Object, e As EventArgs) Handles DialPadButton.Click

    End Sub

    ''' <summary>
    ''' Goes through the CTI_Line setter rather than the field, so events are rewired, the context
    ''' menu moves to the new line and a refresh is queued.
    ''' </summary>
    Private Sub TK_CTILine_ActiveLineChanged(NewCTILine As I_CTI) Handles TK_CTILine.ActiveLineChanged
        CTI_Line = NewCTILine
    End Sub
End Class
End Namespace
