' Keeps a set of status-strip buttons in step with an agent status object and, optionally, a CTI
' line, and turns clicks on those buttons into pause, wrap-up and withdraw requests on the status
' object. Status and call events from either source all lead to TK_Status_StatusChanged, which
' posts Invoked_StatusChanged to the form's UI thread, where each button's visibility and enabled
' state are recomputed. Before each request the ByRef events let the host supply time limits,
' withdraw causes and text, or cancel a withdraw. Closing the form disposes the instance, which
' clears every reference and so detaches all WithEvents handlers.
Imports System.Windows.Forms
Imports System.Drawing

Namespace TK

Public Class Agent_StatusStrip
    Implements IDisposable

    Private WithEvents Form As System.Windows.Forms.Form
    Private WithEvents WithdrawEndPossibleButton As System.Windows.Forms.ToolStripButton
    Private WithEvents WithdrawPossibleButton As System.Windows.Forms.ToolStripDropDownButton
    Private WithEvents WrapUpEndPossibleButton As System.Windows.Forms.ToolStripButton
    Private WithEvents WrapUpPossibleButton As System.Windows.Forms.ToolStripButton
    Private WithEvents PausePossibleButton As System.Windows.Forms.ToolStripButton
    Private WithEvents PauseEndPossibleButton As System.Windows.Forms.ToolStripButton
    Private WithEvents LoggonPossibleButton As System.Windows.Forms.ToolStripButton
    Private WithEvents LoggoffPossibleButton As System.Windows.Forms.ToolStripButton

    Private WithEvents StatusItem As System.Windows.Forms.ToolStripItem

    Public ProjectCode As String = ""

    ''' <summary>
    ''' Both sources are WithEvents fields, so assigning them through the TK_Status and CTILine
    ''' properties also moves the event subscriptions to the new objects.
    ''' </summary>
    Private WithEvents _TK_Status As I_AgentStatus
    Private WithEvents _CTILine As I_CTI

    ''' <summary>
    ''' The ByRef parameters of these events are how the host supplies values: handlers run in turn
    ''' on the same variable, and the caller reads whatever the last handler left there.
    ''' </summary>
    Public Event NeedMaxWrapUp(ByRef MaxWrapUpTime_In_ms As Integer)
    Public Event NeedMaxPause(ByRef MaxPauseTime_In_ms As Integer)
    Public Event NeedWithdrawInfo(ByRef MaxWithdrawTime_In_ms As Integer, ByRef WithdrawCauses As List(Of I_WithdrawCause))
    Public Event ActivatingWithdraw(ByVal WithdrawCause As I_WithdrawCause, ByRef WithdrawText As String, ByRef Cancel As Boolean)
    Public Event BeforeActivatingWithdraw()

    Public Sub New(ByVal WithdrawEndPossibleButton As System.Windows.Forms.ToolStripButton, ByVal WithdrawPossibleButton As System.Windows.Forms.ToolStripDropDownButton, ByVal WrapUpEndPossibleButton As System.Windows.Forms.ToolStripButton, ByVal WrapUpPossibleButton As System.Windows.Forms.ToolStripButton, ByVal PausePossibleButton As System.Windows.Forms.ToolStripItem, ByVal PauseEndPossibleButton As System.Windows.Forms.ToolStripItem, ByVal LoggonPossibleButton As System.Windows.Forms.ToolStripItem, ByVal LoggoffPossibleButton As System.Windows.Forms.ToolStripItem, ByVal StatusItem As System.Windows.Forms.ToolStripItem, ByVal Form As System.Windows.Forms.Form, ByVal TK_Status As I_AgentStatus)

        Me.Form = Form

        Me.WithdrawEndPossibleButton = WithdrawEndPossibleButton
        Me.WithdrawPossibleButton = WithdrawPossibleButton
        Me.WrapUpEndPossibleButton = WrapUpEndPossibleButton
        Me.WrapUpPossibleButton = WrapUpPossibleButton
        Me.PausePossibleButton = PausePossibleButton
        Me.PauseEndPossibleButton = PauseEndPossibleButton
        Me.LoggonPossibleButton = LoggonPossibleButton
        Me.LoggoffPossibleButton = LoggoffPossibleButton
        Me.StatusItem = StatusItem

        ' Goes through the property setter, which subscribes to the status events and requests a
        ' refresh when a non-null status is passed.
        Me.TK_Status = TK_Status
        If TK_Status IsNot Nothing Then TK_Status.RefreshStatus()

    End Sub

    Public Property TK_Status As I_AgentStatus
        Get
            TK_Status = _TK_Status
        End Get
        Set(value As I_AgentStatus)
            ' Reference comparison, so assigning the same object again causes neither a
            ' resubscription nor a refresh.
            If Not value Is _TK_Status Then
                _TK_Status = value
                TK_Status_StatusChanged(_TK_Status, I_AgentStatus.LineStates.UNKNOWN)
            End If
        End Set
    End Property

    Public Property CTILine As I_CTI
        Get
            CTILine = _CTILine
        End Get
        Set(value As I_CTI)
            ' A CTI line change also triggers a refresh, because whether a call is active decides
            ' which buttons are enabled.
            If Not value Is _CTILine Then
                _CTILine = value
                TK_Status_StatusChanged(_TK_Status, I_AgentStatus.LineStates.UNKNOWN)
            End If
        End Set
    End Property

#Region "Events des Formulars"

    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Form.FormClosed
        Me.Dispose()
    End Sub

    Private Sub Form_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Form.VisibleChanged
        ' The refresh is requested each time the form becomes visible, so the buttons reflect the
        ' current state when it is shown.
        If Form.Visible Then TK_Status_StatusChanged(Me, I_AgentStatus.LineStates.UNKNOWN)
    End Sub

#End Region

#Region "Destructor"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Form is cleared first so that the refresh requested by the TK_Status and CTILine
                ' setters below finds no form and returns at once.
                Me.Form = Nothing
                Me.WithdrawEndPossibleButton = Nothing
                Me.WithdrawPossibleButton = Nothing
                Me.WrapUpEndPossibleButton = Nothing
                Me.WrapUpPossibleButton = Nothing
                Me.PausePossibleButton = Nothing
                Me.PauseEndPossibleButton = Nothing
                Me.LoggonPossibleButton = Nothing
                Me.LoggoffPossibleButton = Nothing

                Me.StatusItem = Nothing

                ' Assigning Nothing through the properties removes the WithEvents handlers from
                ' the status object and the CTI line.
                Me.TK_Status = Nothing
                Me.CTILine = Nothing

            End If

        End If
        ' Set even when the body was skipped; a second Dispose call therefore changes nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Aktionen"

    Private Sub LoggoffPossibleButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoggoffPossibleButton.Click
    End Sub

    Private Sub LoggonPossibleButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoggonPossibleButton.Click
    End Sub

    Private Sub PauseEndPossibleButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PauseEndPossibleButton.Click
        Call TK_Status.Activate_Pause(0)
    End Sub
    Private Sub PausePossibleButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PausePossibleButton.Click
        ' 5000 is passed on unless a NeedMaxPause handler replaces it.
        Dim MaxPauseTime_In_ms As Integer = 5000
        RaiseEvent NeedMaxPause(MaxPauseTime_In_ms)
        Call TK_Status.Activate_Pause(MaxPauseTime_In_ms)
    End Sub

    Private Sub WithdrawEndPossibleButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WithdrawEndPossibleButton.Click
        Dim Cancel As Boolean = False
        ' The text argument is a literal, so any text a handler writes back is discarded; only
        ' Cancel is read afterward.
        RaiseEvent ActivatingWithdraw(Nothing, "", Cancel)
        If Cancel = False Then
            ' Called with a zero time and no cause, unlike ActivateWithdraw, which passes a chosen
            ' cause.
            Call TK_Status.Activate_Withdraw(0, Nothing)
        End If
    End Sub

    Private Sub WithdrawPossibleButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WithdrawPossibleButton.Click
        Dim WithdrawCauses = TK_Status.WithdrawCauses
        ' With exactly one cause the drop-down has no items (see DropDownOpening), so a click on
        ' the button itself activates that single cause.
        If WithdrawCauses.Count = 1 Then
            Dim Item = DirectCast(sender, ToolStripItem)
            Dim WithdrawCause = WithdrawCauses(0)
            Call ActivateWithdraw(WithdrawCause)
        End If
    End Sub

    Private Sub WrapUpEndPossibleButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WrapUpEndPossibleButton.Click
        Call TK_Status.Activate_WrapUp(0)
    End Sub
    Private Sub WrapUpPossibleButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WrapUpPossibleButton.Click
        ' 60 is passed on unless a NeedMaxWrapUp handler replaces it.
        Dim MaxWrapUpTime_In_ms As Integer = 60
        RaiseEvent NeedMaxWrapUp(MaxWrapUpTime_In_ms)
        Call TK_Status.Activate_WrapUp(MaxWrapUpTime_In_ms)
    End Sub


#End Region

#Region "Events des Status"

    Public Delegate Sub Invoke_StatusChanged(ByVal Sender As Object, ByVal Status As I_AgentStatus.LineStates)
    ''' <summary>
    ''' Can be raised from any thread; it only posts the work to the form's thread. The form is
    ''' copied to a local so that a Dispose that clears Me.Form cannot null it between the check and
    ''' the call.
    ''' </summary>
    Private Sub TK_Status_StatusChanged(ByVal Sender As Object, ByVal Status As I_AgentStatus.LineStates) Handles _TK_Status.StatusChanged
        Dim CurrentForm As System.Windows.Forms.Form = Me.Form
        If CurrentForm Is Nothing Then Exit Sub
        ' BeginInvoke throws when the form has no window handle yet, so requests made before the
        ' form is created are dropped and caught up by the VisibleChanged refresh.
        If CurrentForm.Created Then
            CurrentForm.BeginInvoke(New Invoke_StatusChanged(AddressOf Invoked_StatusChanged), Sender, Status)
        End If
    End Sub

    ''' <summary>
    ''' Always runs on the form's UI thread. It rebuilds every button's state from the status
    ''' object's Is...Possible flags, so the result never depends on which event triggered it.
    ''' </summary>
    Private Sub Invoked_StatusChanged(ByVal Sender As Object, ByVal Status As I_AgentStatus.LineStates)
        If Form Is Nothing Then Exit Sub
        Try
            If TK_Status IsNot Nothing Then
                Dim Enabled As Boolean = True
                ' While the CTI line has an active call, the withdraw, pause and logon/logoff
                ' buttons stay visible per their flags but are disabled.
                If CTILine IsNot Nothing AndAlso CTILine.ActiveCall IsNot Nothing Then
                    Enabled = False
                End If
                If WithdrawEndPossibleButton IsNot Nothing Then
                    WithdrawEndPossibleButton.Visible = TK_Status.IsWithdrawEndPossible
                    WithdrawEndPossibleButton.Enabled = Enabled
                End If
                If WithdrawPossibleButton IsNot Nothing Then
                    WithdrawPossibleButton.Visible = TK_Status.IsWithdrawPossible
                    WithdrawPossibleButton.Enabled = Enabled
                End If
                If WrapUpEndPossibleButton IsNot Nothing Then
                    Dim Visible As Boolean = TK_Status.IsWrapUpEndPossible
                    WrapUpEndPossibleButton.Visible = Visible
                    ' Wrap-up buttons are enabled exactly when visible, independent of any active
                    ' call.
                    WrapUpEndPossibleButton.Enabled = Visible
                End If
                If WrapUpPossibleButton IsNot Nothing Then
                    Dim Visible As Boolean = TK_Status.IsWrapUpPossible
                    WrapUpPossibleButton.Visible = Visible
                    WrapUpPossibleButton.Enabled = Visible
                End If
                If PausePossibleButton IsNot Nothing Then
                    PausePossibleButton.Visible = TK_Status.IsPausePossible
                    PausePossibleButton.Enabled = Enabled
                End If
                If PauseEndPossibleButton IsNot Nothing Then
                    PauseEndPossibleButton.Visible = TK_Status.IsPauseEndPossible
                    PauseEndPossibleButton.Enabled = Enabled
                End If
                If LoggonPossibleButton IsNot Nothing Then
                    If LoggoffPossibleButton IsNot Nothing Then
                        LoggonPossibleButton.Visible = TK_Status.IsLoggonPossible
                    Else
                        ' With no logoff button present, the logon button is shown when either
                        ' logon or logoff is possible, so the single button stands in for both
                        ' states.
                        LoggonPossibleButton.Visible = TK_Status.IsLoggonPossible Or TK_Status.IsLoggoffPossible
                    End If
                    LoggonPossibleButton.Enabled = Enabled
                End If
                If LoggoffPossibleButton IsNot Nothing Then
                    LoggoffPossibleButton.Visible = TK_Status.IsLoggoffPossible
                    LoggoffPossibleButton.Enabled = Enabled
                End If
                If StatusItem IsNot Nothing Then
                End If
            Else
                ' Without a status object every button is hidden; the Enabled flags are left as
                ' they were.
                If WithdrawEndPossibleButton IsNot Nothing Then WithdrawEndPossibleButton.Visible = False
                If WithdrawPossibleButton IsNot Nothing Then WithdrawPossibleButton.Visible = False
                If WrapUpEndPossibleButton IsNot Nothing Then WrapUpEndPossibleButton.Visible = False
                If WrapUpPossibleButton IsNot Nothing Then WrapUpPossibleButton.Visible = False
                If PausePossibleButton IsNot Nothing Then PausePossibleButton.Visible = False
                If PauseEndPossibleButton IsNot Nothing Then PauseEndPossibleButton.Visible = False
                If LoggonPossibleButton IsNot Nothing Then LoggonPossibleButton.Visible = False
                If LoggoffPossibleButton IsNot Nothing Then LoggoffPossibleButton.Visible = False
            End If
        Catch ex As Exception
            ' Any exception while updating the buttons is logged as a warning instead of reaching
            ' the message loop.
            Logging.TraceWarning(ex)
        End Try
        Logging.TraceInformation("Invoked_StatusChanged 2")
    End Sub

#End Region

#Region "Withdraw dropDown mit Items füllen"
    Private Sub WithdrawPossibleButton_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles WithdrawPossibleButton.DropDownOpening
        Dim WithdrawCauses = TK_Status.WithdrawCauses
        Dim MaxWithdrawTime_In_ms As Integer = 1
        ' A handler may replace the cause list itself, since it is passed ByRef; the time value is
        ' requested here but not used by this method.
        RaiseEvent NeedWithdrawInfo(MaxWithdrawTime_In_ms, WithdrawCauses)
        WithdrawPossibleButton.DropDownItems.Clear()
        ' A single cause gets no menu items, because the button click handler activates it
        ' directly.
        If WithdrawCauses.Count = 1 Then
            Exit Sub
        End If
        For Each _WithdrawCause In WithdrawCauses
            ' String comparison: only causes whose TK_ID sorts after "0" get a menu item.
            If _WithdrawCause.TK_ID > "0" Then
                Dim Item As New ToolStripMenuItem(_WithdrawCause.Text, Nothing, AddressOf Me.WithdrawItem_Click)
                ' Causes with empty text still get an item, but it is hidden.
                If _WithdrawCause.Text = "" Then Item.Visible = False
                ' The Tag carries the cause so that WithdrawItem_Click can recover it from the
                ' clicked item.
                Item.Tag = _WithdrawCause
                Item.Image = My.Resources.icon_16x16_vorwaerts
                WithdrawPossibleButton.DropDownItems.Add(Item)
            End If
        Next
    End Sub
    Private Sub WithdrawItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim item = DirectCast(sender, ToolStripItem)
        Dim WithdrawCause = DirectCast(item.Tag, I_WithdrawCause)
        Call ActivateWithdraw(WithdrawCause)
    End Sub

    ''' <summary>
    ''' Shared by the single-cause button click and the drop-down items. A null cause does nothing;
    ''' otherwise the host can cancel first, and only then is the time limit requested and the
    ''' withdraw started.
    ''' </summary>
    Private Sub ActivateWithdraw(ByVal Cause As I_WithdrawCause)
        If Cause IsNot Nothing Then
            Dim Cancel As Boolean = False
            ' WithdrawText is a property passed ByRef, so Visual Basic copies a handler's change
            ' back into it after the event if the property is writable.
            RaiseEvent ActivatingWithdraw(Cause, TK_Status.WithdrawText, Cancel)
            If Cancel = False Then
                ' 1 is used unless a NeedWithdrawInfo handler sets another value.
                Dim MaxWithdrawTime_In_ms As Integer = 1
                Dim WithdrawCauses = TK_Status.WithdrawCauses
                RaiseEvent NeedWithdrawInfo(MaxWithdrawTime_In_ms, WithdrawCauses)
                Call TK_Status.Activate_Withdraw(MaxWithdrawTime_In_ms, Cause)
            End If
        End If
    End Sub
#End Region

#Region "Events de Leitung"

    ''' <summary>
    ''' Both CTI line events only request a refresh; exceptions are caught here so that they do not
    ''' pass back into the CTI line's event raising.
    ''' </summary>
    Private Sub _CTILine_ActiveCallChanged(ByVal CTI As I_CTI, ByVal _Call As I_Call) Handles _CTILine.ActiveCallChanged
        Try
            TK_Status_StatusChanged(_TK_Status, I_AgentStatus.LineStates.UNKNOWN)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub _CTILine_CallStateChanged(ByVal CTI As I_CTI, ByVal _Call As I_Call) Handles _CTILine.CallStateChanged
        Try
            TK_Status_StatusChanged(_TK_Status, I_AgentStatus.LineStates.UNKNOWN)
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class

End Namespace
