Namespace TK
    ''' <summary>
    ''' Agent state on the telephony side. The Is...Possible flags let a UI offer only the actions
    ''' that apply now.
    ''' </summary>
    Public Interface I_AgentStatus

#Region " Properties "
        ReadOnly Property LineStatus() As LineStates
        ReadOnly Property IsWithdrawEndPossible() As Boolean
        ReadOnly Property IsWithdrawPossible() As Boolean
        ReadOnly Property IsWrapUpEndPossible() As Boolean
        ReadOnly Property IsWrapUpPossible() As Boolean
        ReadOnly Property IsPausePossible() As Boolean
        ReadOnly Property IsPauseEndPossible() As Boolean
        ReadOnly Property IsLoggonPossible() As Boolean
        ReadOnly Property IsLoggoffPossible() As Boolean
        ReadOnly Property WithdrawCauses() As List(Of I_WithdrawCause)
        ReadOnly Property WithdrawCause() As I_WithdrawCause
        ReadOnly Property WrapUpState() As Integer
        ReadOnly Property LastStatusDate() As Date
        ReadOnly Property LogOnDate() As Date
        Property AskForLogOut() As Boolean
        Property WithdrawText() As String

        ''' <summary>
        ''' Each member is its own bit, so states combine; for example LOGGED_IN Or PAUSE = 18.
        ''' UNKNOWN is 0, so a test with And never finds it; compare it with = instead.
        ''' </summary>
        <Flags()> Enum LineStates
            UNKNOWN = 0
            LOGGED_OUT = 1
            LOGGED_IN = 2
            WRAPUP = 4
            WITHDRAWED = 8
            PAUSE = 16
            AFFECTED = 32
            BUSY = 64
            TRANSACTION = 128
            EXTENSION = 256
        End Enum
#End Region


#Region " Events "
        Event ApplicationClosed(ByVal Sender As Object)
        Event AgentLoggedOut(ByVal Sender As Object)
        Event AgentLoggedIn(ByVal Sender As Object)
        Event StatusChanged(ByVal Sender As Object, ByVal Status As LineStates)
        ''' <summary>
        ''' WithdrawText and Cancel are ByRef, so a handler can rewrite the text or stop the
        ''' withdraw from starting.
        ''' </summary>
        Event ActivatingWithdraw(ByVal WithdrawCause As I_WithdrawCause, ByRef WithdrawText As String, ByRef Cancel As Boolean)
        ''' <summary>
        ''' List is ByRef, so a handler can fill it or replace it with its own causes.
        ''' </summary>
        Event NeedExternalWithdrawCauses(ByRef List As List(Of I_WithdrawCause))
        Event InWithdraw(ByVal TimeOrOFF As Integer, ByVal WithdrawCause As I_WithdrawCause)
        Event InWrapUp(ByVal TimeOrOFF As Integer)
        Event InPause(ByVal TimeOrOFF As Integer)
#End Region
#Region " Methods "
        Sub Activate_Withdraw(ByVal MaxTimeOrOFF As Integer, ByVal WithdrawCause As I_WithdrawCause)        'Wenn Negativ so wird jeweils subtrahiert, was es dann wieder wert ist. Durch den Integer ist sichergestellt, dass es kein Millionenloch ist.
        Sub Activate_WrapUp(ByVal MaxTimeOrOFF As Integer)        'Wenn Negativ so wird jeweils subtrahiert, was es dann wieder wert ist. Durch den Integer ist sichergestellt, dass es kein Millionenloch ist.
        Sub Activate_Pause(ByVal MaxTimeOrOFF As Integer)        'Wenn Negativ so wird jeweils subtrahiert, was es dann wieder wert ist. Durch den Integer ist sichergestellt, dass es kein Millionenloch ist.
        ''' <summary>
        ''' Login and logout return an Exception rather than throwing, as I_Client.Send does.
        ''' </summary>
        Function LoggIn(ByVal AgentNumber As String, ByVal Password As String, ByVal GroupNumber As String, ByVal ProACDDeviceNumber As String, ByVal HeadSet As Boolean, ByVal CCOFeature As Boolean) As Exception
        Function LoggOut(ByVal AgentNumber As String, ByVal Password As String) As Exception
        Sub RefreshStatus()
        Sub CancelRefreshStatus()
#End Region

    End Interface
End Namespace
