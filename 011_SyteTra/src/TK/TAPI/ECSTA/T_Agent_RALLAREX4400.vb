' Tracks and controls one ACD agent on an ECSTA line through TAPI device-specific calls, and
' exposes that agent through the agent-status and user interfaces. gS starts an agent-state query
' and stamps its start tick. GetAGState handles the reply: it retries while -999 markers remain,
' then copies the fields and calls AnalyseAgentLineState, which maps the raw state to a line state
' and sets flags. Two thread timers act on the shared fields: one raises withdraw, wrap-up and
' status events from those flags every 200 ms, the other counts down wrap-up seconds. State
' changes go through SetAgentState, and most public operations first call
' WaitForGetAgentStatusIsConfirmed, which waits up to 500 ms for a pending query to be answered.
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace TK.TAPI.ECSTA
    Public Class T_Agent_RALLAREX4400
        Implements I_AgentStatus
        Implements I_User


        ' Member variables
        Private WithEvents _Line As T_Line
        ''' <summary>
        ''' Query structure sent by gS with each agent-state request; GetAGState reads state,
        ''' details and fixed-length strings back out of it, and the Is…Possible properties and
        ''' WrapUpState test its raw dwAgentState directly.
        ''' </summary>
        Private _AgentInfo As New ECSTA.DEVSPECIFIC20D
        ''' <summary>
        ''' Request structure reused by SetAgentState for every state change; its string fields are
        ''' refilled to 32 characters each time.
        ''' </summary>
        Private _AgentState As New ECSTA.AGENTSTATEREQUEST21
        ''' <summary>
        ''' Line-level state derived by AnalyseAgentLineState and reported through StatusChanged.
        ''' </summary>
        Private _agentLineState As I_AgentStatus.LineStates
        Private _WithdrawCauses As System.Collections.Generic.List(Of I_WithdrawCause)
        ''' <summary>
        ''' Withdraw cause in effect: set by Activate_Withdraw, looked up by AnalyseAgentLineState
        ''' and cleared on Ready or pause; Activate_WrapUp uses it to choose between Ready and
        ''' NotReady with this cause when wrap-up ends.
        ''' </summary>
        Private _CurrentWithdrawCause As I_WithdrawCause
        ''' <summary>
        ''' True while the wrap-up countdown runs; only Activate_WrapUp and Timer_WrapUp_Tick change
        ''' it.
        ''' </summary>
        Private timerWrapUpActive As Boolean = False
        Private WithEvents Timer_WrapUp As System.Threading.Timer
        ''' <summary>
        ''' Seconds left in the wrap-up countdown, lowered by one on each tick of Timer_WrapUp.
        ''' </summary>
        Private _WrapUpTime As Integer
        Private _AskForLogOut As Boolean = True
        Private WithEvents TimerSend As System.Threading.Timer
        Private _AgentNumber As String = ""
        Private _GroupNumber As String = ""
        Private _ProACDDeviceNumber As String = ""
        Private _Password As String = ""
        Private _LastCallCode As String = ""
        ''' <summary>
        ''' Restamped at the end of every AnalyseAgentLineState run.
        ''' </summary>
        Private _LastStatusDate As Date = Now
        ''' <summary>
        ''' Restamped when AnalyseAgentLineState sees a move out of LOGGED_OUT.
        ''' </summary>
        Private _LogOnDate As Date = Now
        ''' <summary>
        ''' Both flags are consumed and cleared by TimerSend_Tick, which then raises InWithdraw or
        ''' InWrapUp.
        ''' </summary>
        Private _SendInWithdraw As Boolean
        Private _SendWrapUp As Boolean
        ''' <summary>
        ''' Last agent state copied from the query structure in GetAGState; AnalyseAgentLineState
        ''' maps it to a line state.
        ''' </summary>
        Private _State As ECSTA.AGENTSTATE = ECSTA.AGENTSTATE.agentStateNoAgent
        ''' <summary>
        ''' Detail from the same reply; with NotReady it carries the withdraw cause ID, and 0 after
        ''' an ACD call means pause.
        ''' </summary>
        Private _StateDetails As Integer
        ''' <summary>
        ''' Set by a Busy state so that a later NotReady with detail 0 is read as pause instead of
        ''' withdraw.
        ''' </summary>
        Private IsACDCall As Boolean = False
        ''' <summary>
        ''' Set by Activate_WrapUp when wrap-up is requested while already in wrap-up;
        ''' Timer_WrapUp_Tick acts on it and GetAGState clears it unless the agent is NotReady with
        ''' detail 0.
        ''' </summary>
        Private markedAsExtendWrapUp = False
        Private _WithdrawText As String
        Private _doRefresh As Boolean
        ''' <summary>
        ''' Environment.TickCount when the pending query began, or 0 once GetAGState has taken its
        ''' reply; WaitForGetAgentStatusIsConfirmed polls it.
        ''' </summary>
        Private _StartGetStateAt As Integer


#Region "new vars"
        Private _AgentInfoTest As New ECSTA.DEVSPECIFIC20DTest
        ''' <summary>
        ''' Separate locks for starting a query, processing its reply and sending a state request,
        ''' so each of these can run while another lock is held.
        ''' </summary>
        Private GS_Lock As New Object
        ''' <summary>
        ''' Retry count for the current query, reset by gS; GetAGState stops retrying at 99.
        ''' </summary>
        Private FaildCount As Integer
        Private GS2_Lock As New Object
        Private SS_Lock As New Object
#End Region


        ' Member Properties
        Public Property AskForLogOut() As Boolean Implements I_AgentStatus.AskForLogOut
            Get
                Return _AskForLogOut
            End Get
            Set(ByVal Value As Boolean)
                _AskForLogOut = Value
            End Set
        End Property

        ''' <summary>
        ''' Runs on a thread-pool thread once per second. A marked extension is only applied while
        ''' the current cause is the ID 0 placeholder, by re-entering Activate_WrapUp with one
        ''' second.
        ''' </summary>
        Private Sub Timer_WrapUp_Tick(ByVal state As Object)
            If markedAsExtendWrapUp And (_CurrentWithdrawCause IsNot Nothing AndAlso _CurrentWithdrawCause.ID = 0) Then

                '31.01.13
                markedAsExtendWrapUp = False
                Activate_WrapUp(1)
            End If
            If timerWrapUpActive = False Then Exit Sub
            ' Example: after Activate_WrapUp(3) the ticks take _WrapUpTime from 3 to 2, 1 and 0,
            ' and the fourth tick stops the countdown and raises InWrapUp(0).
            If _WrapUpTime > 0 Then
                _WrapUpTime -= 1
            Else
                timerWrapUpActive = False
                RaiseEvent InWrapUp(0)
            End If
        End Sub



#Region "Events create by method"
        Public Event AgentLoggedIn As I_AgentStatus.AgentLoggedInEventHandler Implements I_AgentStatus.AgentLoggedIn
        Public Event AgentLoggedOut As I_AgentStatus.AgentLoggedOutEventHandler Implements I_AgentStatus.AgentLoggedOut
        Public Event ApplicationClosed As I_AgentStatus.ApplicationClosedEventHandler Implements I_AgentStatus.ApplicationClosed
        Public Event InPause As I_AgentStatus.InPauseEventHandler Implements I_AgentStatus.InPause
        Public Event InWithdraw As I_AgentStatus.InWithdrawEventHandler Implements I_AgentStatus.InWithdraw
        Public Event InWrapUp As I_AgentStatus.InWrapUpEventHandler Implements I_AgentStatus.InWrapUp
        Public Event NeedExternalWithdrawCauses As I_AgentStatus.NeedExternalWithdrawCausesEventHandler Implements I_AgentStatus.NeedExternalWithdrawCauses
        Public Event StatusChanged As I_AgentStatus.StatusChangedEventHandler Implements I_AgentStatus.StatusChanged
        Public Event ActivatingWithdraw As I_AgentStatus.ActivatingWithdrawEventHandler Implements I_AgentStatus.ActivatingWithdraw
#End Region


#Region " Incoming Member Properties from CTI"
        ''' <summary>
        ''' Waits up to 500 ms for a pending agent-state query, then returns the last derived line
        ''' state.
        ''' </summary>
        Public ReadOnly Property LineStatus() As I_AgentStatus.LineStates Implements I_AgentStatus.LineStatus
            Get
                WaitForGetAgentStatusIsConfirmed()
                Return _agentLineState
            End Get
        End Property

        Public ReadOnly Property AgentNumber() As String
            Get
                Return _AgentNumber
            End Get
        End Property

        Public ReadOnly Property GroupNumber() As String
            Get
                Return _GroupNumber
            End Get
        End Property

        Public ReadOnly Property ProACDDeviceNumber() As String
            Get
                Return _ProACDDeviceNumber
            End Get
        End Property

        Public ReadOnly Property Password() As String
            Get
                Return _Password
            End Get
        End Property

        Public ReadOnly Property LastCallCode() As String
            Get
                Return _LastCallCode
            End Get
        End Property

        Public ReadOnly Property LastStatusDate() As Date Implements I_AgentStatus.LastStatusDate
            Get
                Return _LastStatusDate
            End Get
        End Property

        Public ReadOnly Property LogOnDate() As Date Implements I_AgentStatus.LogOnDate
            Get
                Return _LogOnDate
            End Get
        End Property

        Public ReadOnly Property Line() As T_Line
            Get
                Return _Line
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Registers this object as the line's agent-status handler and starts both timers at once
        ''' (wrap-up every 1000 ms, event sending every 200 ms). When the line is connected and
        ''' ECSTA, it also starts a first query and waits for the reply.
        ''' </summary>
        Public Sub New(ByVal Line As T_Line)
            ' Gives RefreshSek a random value of about 120 to 180; this runs after the field
            ' initializer and replaces the 120 set there.
            RefreshSek = CInt(Rnd(1) * 60 + 120)
            Me._Line = Line
            If Line IsNot Nothing Then
                Me._Line.AgentStatusHandler = Me
            End If
            Me.Timer_WrapUp = New System.Threading.Timer(New TimerCallback(AddressOf Timer_WrapUp_Tick), Nothing, 0, 1000)
            Me.TimerSend = New System.Threading.Timer(New TimerCallback(AddressOf TimerSend_Tick), Nothing, 0, 200)
            ' Cleared so the send timer, already running, raises no StatusChanged before any state
            ' has been analysed.
            DoSend = False
            If Line.DevStatus.DevStatusFlags = Public_Enums.LINEDEVSTATUSFLAGS.CONNECTED And Line._IsECSTA = True Then
                RefreshStatus()
            End If
            WaitForGetAgentStatusIsConfirmed()
        End Sub

        ''' <summary>
        ''' Maps _State and _StateDetails to a line state but raises no events itself: it only sets
        ''' DoSend, _SendInWithdraw and _SendWrapUp, and TimerSend_Tick turns these into events
        ''' within about 200 ms. It runs after each reply in GetAGState and on each active-call
        ''' change, the latter reusing the last queried state.
        ''' </summary>
        Public Sub AnalyseAgentLineState()
            Try
                ' A move from LOGGED_OUT into any agent state counts as a new logon and restamps
                ' LogOnDate.
                If _State <> ECSTA.AGENTSTATE.agentStateNoAgent And _agentLineState = I_AgentStatus.LineStates.LOGGED_OUT Then
                    _LogOnDate = Now
                End If

                Select Case _State
                    Case ECSTA.AGENTSTATE.agentStateBusy
                        _agentLineState = I_AgentStatus.LineStates.BUSY
                        IsACDCall = True
                        DoSend = True

                    Case ECSTA.AGENTSTATE.agentStateNoAgent
                        IsACDCall = False
                        _agentLineState = I_AgentStatus.LineStates.LOGGED_OUT
                        DoSend = True
                        ' Call-state tracking starts over when the agent logs out or becomes
                        ' Ready.
                        _CTIStatus = I_CTI.CallStates.UNKNOWN
                        _lastCTIStatus = I_CTI.CallStates.UNKNOWN

                    Case ECSTA.AGENTSTATE.agentStateReady
                        IsACDCall = False
                        _agentLineState = I_AgentStatus.LineStates.AFFECTED
                        _CurrentWithdrawCause = Nothing
                        _SendInWithdraw = True
                        _SendWrapUp = True
                        DoSend = True
                        _CTIStatus = I_CTI.CallStates.UNKNOWN
                        _lastCTIStatus = I_CTI.CallStates.UNKNOWN

                    Case ECSTA.AGENTSTATE.agentStateNotReady
                        ' NotReady with detail 0 after a Busy state is treated as pause; any other
                        ' NotReady counts as a withdraw.
                        If IsACDCall And _StateDetails = 0 Then
                            _agentLineState = I_AgentStatus.LineStates.PAUSE
                            _CurrentWithdrawCause = Nothing
                            _SendInWithdraw = False
                            _SendWrapUp = False
                            DoSend = True
                        Else
                            _agentLineState = I_AgentStatus.LineStates.WITHDRAWED
                            _CurrentWithdrawCause = Nothing
                            ' WithdrawCauses builds a new list and raises
                            ' NeedExternalWithdrawCauses on every access, so its handlers run for
                            ' each withdraw analysis. Example: detail 3 matches the generated
                            ' cause with ID 3, while a detail missing from the list, such as 0
                            ' with no earlier Busy, falls through to the placeholder below.
                            For Each WithdrawCause As I_WithdrawCause In WithdrawCauses
                                If WithdrawCause.ID = _StateDetails Then
                                    _CurrentWithdrawCause = WithdrawCause
                                    Exit For
                                End If
                            Next
                            If _CurrentWithdrawCause Is Nothing Then
                                ' Placeholder cause with ID 0 and text "AUS"; Timer_WrapUp_Tick
                                ' applies a marked wrap-up extension only while this ID 0 cause is
                                ' current.
                                _CurrentWithdrawCause = New WithdrawCause()
                                _CurrentWithdrawCause.ID = 0
                                _CurrentWithdrawCause.Text = "AUS"
                            End If
                            _SendInWithdraw = True
                            DoSend = True
                        End If
                    Case ECSTA.AGENTSTATE.agentStateWorkingAfterCall
                        _agentLineState = I_AgentStatus.LineStates.WRAPUP
                        DoSend = True
                        _SendWrapUp = True

                    Case Else
                        IsACDCall = False
                        _agentLineState = I_AgentStatus.LineStates.UNKNOWN
                        DoSend = True
                End Select
                _LastStatusDate = Now
                Logging.TraceInformation(
                    "LineID:" & Line.LineID & "-" & Line.LineName _
                    & "----> AgentState:" & _State.ToString & " Detail: " & _StateDetails _
                    & " GroupNumber: " & Me.GroupNumber _
                    & " ProACDDeviceNumber:" & Me.ProACDDeviceNumber)
                ' Set once more so StatusChanged fires even for states that matched no specific
                ' case.
                DoSend = True
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        End Sub

#Region " Pause Methodes"
        ''' <summary>
        ''' Ignores MaxTimeOrOFF and requests Ready with detail 0 for the agent number last held in
        ''' the query structure.
        ''' </summary>
        Public Sub Activate_Pause(ByVal MaxTimeOrOFF As Integer) Implements I_AgentStatus.Activate_Pause
            SetAgentState(ECSTA.AGENTSTATE_REQUEST.Ready, _AgentInfo.AgentNumber, "", "", "", 0)
        End Sub
#End Region

#Region " Withdraw Methodes"
        ''' <summary>
        ''' Handlers of ActivatingWithdraw see the cause and the current WithdrawText; when
        ''' cancelAction is True after the event, nothing is stored or sent. Otherwise the cause is
        ''' stored before the request so that the next analysis and Activate_WrapUp know it. A
        ''' Nothing cause ends the withdraw by requesting Ready, and any other cause requests
        ''' NotReady with its ID as detail.
        ''' </summary>
        Public Sub Activate_Withdraw(ByVal MaxTimeOrOFF As Integer, ByVal WithdrawCause As I_WithdrawCause) Implements I_AgentStatus.Activate_Withdraw
            WaitForGetAgentStatusIsConfirmed()

            Dim cancelAction As Boolean = False


            RaiseEvent ActivatingWithdraw(WithdrawCause, WithdrawText, cancelAction)

            If cancelAction = True Then
                Exit Sub
            End If

            Me._CurrentWithdrawCause = WithdrawCause

            If WithdrawCause Is Nothing Then
                SetAgentState(ECSTA.AGENTSTATE_REQUEST.Ready, _AgentInfo.AgentNumber, "", "", "", 0)
            Else
                SetAgentState(ECSTA.AGENTSTATE_REQUEST.NotReady, _AgentInfo.AgentNumber, "", "", "", WithdrawCause.ID)

            End If
        End Sub
#End Region

#Region " WrapUP Methodes"
        ''' <summary>
        ''' A value of 0 ends wrap-up, a positive value starts a countdown of that many seconds, and
        ''' -1 starts wrap-up with no countdown. The end is only sent while the agent is in wrap-up
        ''' with no active non-idle call: Ready with detail -1 when no cause is stored, else
        ''' NotReady with the cause ID. A start request while already in wrap-up only marks an
        ''' extension; otherwise WorkingAfterCall is requested. Values below -1 just stop the
        ''' countdown.
        ''' </summary>
        Public Sub Activate_WrapUp(ByVal MaxTimeOrOFF As Integer) Implements I_AgentStatus.Activate_WrapUp
            WaitForGetAgentStatusIsConfirmed()
            If MaxTimeOrOFF = 0 Then
                _WrapUpTime = MaxTimeOrOFF
            Else
                _WrapUpTime = MaxTimeOrOFF
            End If
            If Timer_WrapUp IsNot Nothing Then
                If MaxTimeOrOFF > 0 Then
                    timerWrapUpActive = True
                Else
                    timerWrapUpActive = False
                End If
            End If
            If MaxTimeOrOFF = 0 Then
                If _CurrentWithdrawCause Is Nothing Then
                    If IsWrapUpEndPossible Then
                        SetAgentState(ECSTA.AGENTSTATE_REQUEST.Ready, _AgentInfo.AgentNumber, "", "", "", -1)
                    End If
                Else
                    If IsWrapUpEndPossible Then
                        SetAgentState(ECSTA.AGENTSTATE_REQUEST.NotReady, _AgentInfo.AgentNumber, "", "", "", _CurrentWithdrawCause.ID)
                    End If
                End If
            ElseIf MaxTimeOrOFF > 0 Or MaxTimeOrOFF = -1 Then
                If IsWrapUpEndPossible Then
                    markedAsExtendWrapUp = True
                Else
                    SetAgentState(ECSTA.AGENTSTATE_REQUEST.WorkingAfterCall, _AgentInfo.AgentNumber, "", "", "", -1)
                End If
            End If
        End Sub
#End Region


        ''' <summary>
        ''' True for an ECSTA line whose last queried state is any agent state and that has no
        ''' active call; unlike IsLoggonPossible, this check does not wait for a pending query.
        ''' </summary>
        Public ReadOnly Property IsLoggoffPossible() As Boolean Implements I_AgentStatus.IsLoggoffPossible
            Get
                If Me._Line._IsECSTA Then
                    If _AgentInfo.dwAgentState <> ECSTA.AGENTSTATE.agentStateNoAgent And Me.Line.ActiveCall Is Nothing Then
                        Return True
                    End If
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property IsLoggonPossible() As Boolean Implements I_AgentStatus.IsLoggonPossible
            Get
                If Me._Line._IsECSTA Then
                    WaitForGetAgentStatusIsConfirmed()
                    If _AgentInfo.dwAgentState = ECSTA.AGENTSTATE.agentStateNoAgent Then
                        Return True
                    End If
                End If
                Return False
            End Get
        End Property


        ''' <summary>
        ''' Both pause checks return False, so callers are never offered pause as an action; pause
        ''' is only ever reached through AnalyseAgentLineState.
        ''' </summary>
        Public ReadOnly Property IsPauseEndPossible() As Boolean Implements I_AgentStatus.IsPauseEndPossible
            Get
                Return False
            End Get
        End Property


        Public ReadOnly Property IsPausePossible() As Boolean Implements I_AgentStatus.IsPausePossible
            Get
                Return False
            End Get
        End Property


        ''' <summary>
        ''' The outer Or does not short-circuit, but the AndAlso inside keeps ActiveCall.State from
        ''' being read when there is no call; the same guard is used by the withdraw and wrap-up
        ''' checks below. A withdraw can be ended from NotReady, or from wrap-up when a cause is
        ''' stored, because ending that wrap-up returns to the withdraw.
        ''' </summary>
        Public ReadOnly Property IsWithdrawEndPossible() As Boolean Implements I_AgentStatus.IsWithdrawEndPossible
            Get
                If Me.Line.ActiveCall Is Nothing Or (Me.Line.ActiveCall IsNot Nothing AndAlso Me.Line.ActiveCall.State = I_CTI.CallStates.IDLE) Then
                    If Me._Line._IsECSTA Then
                        If _AgentInfo.dwAgentState = ECSTA.AGENTSTATE.agentStateNotReady Or (_AgentInfo.dwAgentState = ECSTA.AGENTSTATE.agentStateWorkingAfterCall And _CurrentWithdrawCause IsNot Nothing) Then
                            Return True
                        End If
                    End If
                End If
                Return False
            End Get
        End Property


        ''' <summary>
        ''' A withdraw is offered from Ready, or from wrap-up with no stored cause.
        ''' </summary>
        Public ReadOnly Property IsWithdrawPossible() As Boolean Implements I_AgentStatus.IsWithdrawPossible
            Get
                If Me.Line.ActiveCall Is Nothing Or (Me.Line.ActiveCall IsNot Nothing AndAlso Me.Line.ActiveCall.State = I_CTI.CallStates.IDLE) Then
                    If Me._Line._IsECSTA Then
                        If _AgentInfo.dwAgentState = ECSTA.AGENTSTATE.agentStateReady Or (_AgentInfo.dwAgentState = ECSTA.AGENTSTATE.agentStateWorkingAfterCall And _CurrentWithdrawCause Is Nothing) Then
                            Return True
                        End If
                    End If
                End If
                Return False
            End Get
        End Property


        Public ReadOnly Property IsWrapUpEndPossible() As Boolean Implements I_AgentStatus.IsWrapUpEndPossible
            Get
                If Me.Line.ActiveCall Is Nothing Or (Me.Line.ActiveCall IsNot Nothing AndAlso Me.Line.ActiveCall.State = I_CTI.CallStates.IDLE) Then
                    If Me._Line._IsECSTA Then
                        If _AgentInfo.dwAgentState = ECSTA.AGENTSTATE.agentStateWorkingAfterCall Then
                            Return True
                        End If
                    End If
                End If
                Return False
            End Get
        End Property


        ''' <summary>
        ''' Wrap-up can start from NotReady, Ready or Busy, provided no non-idle call is active.
        ''' </summary>
        Public ReadOnly Property IsWrapUpPossible() As Boolean Implements I_AgentStatus.IsWrapUpPossible
            Get
                If Me.Line.ActiveCall Is Nothing Or (Me.Line.ActiveCall IsNot Nothing AndAlso Me.Line.ActiveCall.State = I_CTI.CallStates.IDLE) Then
                    If Me._Line._IsECSTA Then
                        If _AgentInfo.dwAgentState = ECSTA.AGENTSTATE.agentStateNotReady Or _
                           _AgentInfo.dwAgentState = ECSTA.AGENTSTATE.agentStateReady Or _
                           _AgentInfo.dwAgentState = ECSTA.AGENTSTATE.agentStateBusy Then
                            Return True
                        End If
                    End If
                End If
                Return False
            End Get
        End Property

#Region " LoggIn Methodes"
        ''' <summary>
        ''' The headset flag is sent as the state detail, 1 or 0. An agent already logged on with no
        ''' active call is first logged out with the last read agent number and password, selected
        ''' by the "-1" arguments. After the login request a new query is started and awaited, so
        ''' later reads show the result if it arrives within 500 ms.
        ''' </summary>
        Public Function LoggIn(ByVal AgentNumber As String, ByVal Password As String, ByVal GroupNumber As String, ByVal ProACDDeviceNumber As String, ByVal HeadSet As Boolean, ByVal CCOFeature As Boolean) As System.Exception Implements I_AgentStatus.LoggIn
            Dim HS As Integer = 0
            If HeadSet = True Then HS = 1
            WaitForGetAgentStatusIsConfirmed()

            If IsLoggoffPossible Then
                LoggOut("-1", "-1")
            End If
            Logging.TraceInformation(
                    String.Format("T_Agent_RALLAREX4400::LogIn - AgentNumber: {0}; ProcessingGroup: {1}; Password: {2}; ProACDDeviceNumber: {3}; Headset: {4}",
                                  AgentNumber, GroupNumber, "****", ProACDDeviceNumber, HS))


            Dim Result As Exception = SetAgentState(ECSTA.AGENTSTATE_REQUEST.LogIn, AgentNumber, GroupNumber, Password, ProACDDeviceNumber, HS)

            RefreshStatus()
            WaitForGetAgentStatusIsConfirmed()
            Return Result
        End Function

        ''' <summary>
        ''' "-1" for either argument substitutes the value last read in GetAGState. The request
        ''' carries detail -1 and is followed by a fresh query that is awaited.
        ''' </summary>
        Public Function LoggOut(ByVal AgentNumber As String, ByVal Password As String) As System.Exception Implements I_AgentStatus.LoggOut
            If AgentNumber = "-1" Then
                AgentNumber = Me.AgentNumber
            End If
            If Password = "-1" Then
                Password = Me.Password
            End If
            Logging.TraceInformation(String.Format("T_Agent_RALLAREX4400::LoggOut - AgentNumber: {0}; Password: {1}", AgentNumber, "****"))

            Dim Result As Exception = SetAgentState(ECSTA.AGENTSTATE_REQUEST.LogOut, AgentNumber, "", Password, "", -1)
            RefreshStatus()
            WaitForGetAgentStatusIsConfirmed()
            Return Result
        End Function
#End Region

#Region " Withdraw"
        Public ReadOnly Property WithdrawCause() As I_WithdrawCause Implements I_AgentStatus.WithdrawCause
            Get
                Return _CurrentWithdrawCause
            End Get
        End Property

        Public Property WithdrawText() As String Implements I_AgentStatus.WithdrawText
            Get
                Return _WithdrawText
            End Get
            Set(ByVal value As String)
                _WithdrawText = value
            End Set
        End Property


        ''' <summary>
        ''' Builds a new list on every call: IDs 1 to 9, each with its number as text, project 1 and
        ''' no outbound calls. Handlers of NeedExternalWithdrawCauses receive the list before it is
        ''' returned and can change it.
        ''' </summary>
        Public ReadOnly Property WithdrawCauses() As System.Collections.Generic.List(Of I_WithdrawCause) Implements I_AgentStatus.WithdrawCauses
            Get
                Dim l As New List(Of I_WithdrawCause)
                For WCNr As Integer = 1 To 9
                    Dim WC As New WithdrawCause
                    WC.ID = WCNr
                    WC.Text = WCNr
                    WC.ProjektID = 1
                    WC.AllowOutbound = False
                    l.Add(DirectCast(WC, I_WithdrawCause))
                Next
                RaiseEvent NeedExternalWithdrawCauses(l)
                Return l
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Returns 1 when the raw state value in the query structure is 5, else 0; TimerSend_Tick
        ''' passes this value with InWrapUp.
        ''' </summary>
        Public Overloads ReadOnly Property WrapUpState As Integer Implements I_AgentStatus.WrapUpState
            Get
                If _AgentInfo.dwAgentState = 5 Then
                    Return 1
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Starts an agent-state query; the result arrives later through GetAGState.
        ''' </summary>
        Public Sub RefreshStatus() Implements I_AgentStatus.RefreshStatus
            gS()
        End Sub

        Public Sub CancelRefreshStatus() Implements I_AgentStatus.CancelRefreshStatus
        End Sub

        ''' <summary>
        ''' Blocks the caller until GetAGState has cleared _StartGetStateAt or more than 500 ms have
        ''' passed since gS stamped it, pumping Windows messages every millisecond. Example: a query
        ''' stamped at tick 10000 that gets no reply releases waiters after tick 10500; with no
        ''' query pending, the wait returns at once.
        ''' </summary>
        Public Sub WaitForGetAgentStatusIsConfirmed()
            Do
                If _StartGetStateAt = 0 Or Math.Abs(Environment.TickCount() - _StartGetStateAt) > 500 Then Exit Do
                Application.DoEvents()
                Threading.Thread.Sleep(1)

            Loop

        End Sub

        ''' <summary>
        ''' Stamps the start tick, then sends the agent-state query. Only the first call, while the
        ''' structure's strings are still Nothing, fills the structure with -999 markers and
        ''' 32-character null strings. GetAGState retries while those markers remain; later calls
        ''' keep the previous values, so GetAGState accepts the structure's contents at once.
        ''' </summary>
        Public Sub gS()
            SyncLock GS_Lock
                Try
                    '29.10.12
                    _StartGetStateAt = System.Environment.TickCount()
                    If _AgentInfo.AgentNumber Is Nothing Or _AgentInfo.Password Is Nothing Then
                        With _AgentInfo
                            .dwFlags = -999
                            .dwAgentStateDetails = -999
                            .dwAgentState = CType(-999, ECSTA.AGENTSTATE)
                            SetFixedString(.AgentNumber, "", 32)
                            SetFixedString(.GroupNumber, "", 32)
                            SetFixedString(.Password, "", 32)
                            SetFixedString(.ProACDDeviceNumber, "", 32)
                            SetFixedString(.LogOnName, "", 32)
                            SetFixedString(.LastCallCode, "", 32)
                        End With
                    End If
                    Try
                        Logging.TraceInformation("Start GetAgentState")
                        ' Each new query starts its retry count from zero.
                        FaildCount = 0
                        Dim GetID As Integer = ECSTA.lineDevSpecific(Line.LineID, 0, 0, _AgentInfo, 204)
                        GetID = ECSTA.lineDevSpecific(Line.LineID, 0, 0, _AgentInfo, 204) ' Doublecall reduces failed requests
                        ' TAPI returns a positive request ID for an asynchronous request and a
                        ' negative error code otherwise; only request IDs are wrapped in an
                        ' AsyncMessage tagged GetAgentState.
                        If GetID > 0 Then
                            Dim x As AsyncMessage = New AsyncMessage(GetID, Line.LineID, 0, AsyncMessage.Reasons.GetAgentState, "")
                        End If
                    Catch ex As Exception
                        Logging.TraceError(ex)
                    End Try
                Catch ex As Exception

                End Try
            End SyncLock
        End Sub

        ''' <summary>
        ''' While the structure still holds a -999 marker and fewer than 99 retries have been made,
        ''' this re-sends the query, pausing 300 ms on the 5th, 10th and 20th retry. Otherwise it
        ''' copies the state, detail and null-trimmed strings into fields and logs the retry count.
        ''' It then clears _StartGetStateAt to release waiters and calls AnalyseAgentLineState. At
        ''' 99 retries the structure is taken as it stands and an error is logged.
        ''' </summary>
        Public Sub GetAGState(ByVal state As Object)
            SyncLock GS2_Lock
                If (_AgentInfo.dwAgentState = CType(-999, ECSTA.AGENTSTATE) Or _AgentInfo.dwFlags = -999 Or _AgentInfo.dwAgentState = CType(-999, ECSTA.AGENTSTATE)) And FaildCount < 99 Then
                    FaildCount += 1

                    If FaildCount = 5 Or FaildCount = 10 Or FaildCount = 20 Then
                        System.Threading.Thread.Sleep(300)
                    End If

                    Dim GetID As Integer = ECSTA.lineDevSpecific(Line.LineID, 0, 0, _AgentInfo, 204)
                    GetID = ECSTA.lineDevSpecific(Line.LineID, 0, 0, _AgentInfo, 204) ' Doublecall reduces failed requests
                    If GetID > 0 Then
                        Dim x As AsyncMessage = New AsyncMessage(GetID, Line.LineID, 0, AsyncMessage.Reasons.GetAgentState, "")
                    End If
                Else

                    _State = _AgentInfo.dwAgentState
                    _StateDetails = _AgentInfo.dwAgentStateDetails
                    _GroupNumber = GetFromFixedSting(_AgentInfo.GroupNumber)
                    _AgentNumber = GetFromFixedSting(_AgentInfo.AgentNumber)
                    _ProACDDeviceNumber = GetFromFixedSting(_AgentInfo.ProACDDeviceNumber)
                    _Password = GetFromFixedSting(_AgentInfo.Password)
                    _LastCallCode = GetFromFixedSting(_AgentInfo.LastCallCode)

                    Logging.TraceWarning("AgentStatus " _
                         & "LineName: " & Me._Line.LineName _
                         & " FQ: " & CStr(FaildCount) & _
                          "------------> " & _State.ToString & "    Detail: " _
                          & _StateDetails.ToString() & " GroupNb: " _
                          & Me.GroupNumber & " PROACD: " & Me.ProACDDeviceNumber, Nothing, _
                             SyteTra.Log.TraceMessage.DisplayTypes.Log_Only)
                    If FaildCount >= 99 Then
                        Logging.TraceError("TAPI", "AgentStatus " _
                             & "LineName: " & Me._Line.LineName _
                             & " FQ>99 FQ: " & CStr(FaildCount) & " STATUS NICHT ERKANNT!!", Nothing, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only)
                    ElseIf FaildCount > 5 Then
                        Logging.TraceWarning("AgentStatus " _
                             & "LineName: " & Me._Line.LineName _
                             & " FQ>5 FQ: " & CStr(FaildCount), Nothing, _
                             SyteTra.Log.TraceMessage.DisplayTypes.Log_Only)
                    End If
                    '29.12.2012 
                    If _State <> ECSTA.AGENTSTATE.agentStateNotReady Or _StateDetails <> 0 Then
                        markedAsExtendWrapUp = False
                    End If
                    _StartGetStateAt = 0
                    AnalyseAgentLineState()


                End If
            End SyncLock
        End Sub

        Public Sub SetAgentStateOK()
            Dim State As ECSTA.AGENTSTATE_REQUEST
        End Sub

        ''' <summary>
        ''' Waits for any pending query, then fills the request structure with the state, four
        ''' 32-character strings and the detail, and sends it as an agent-state request feature. The
        ''' result code goes through HelpFunctions.CheckError; an exception outside the inner block
        ''' is logged and returned.
        ''' </summary>
        Public Function SetAgentState(ByVal State As ECSTA.AGENTSTATE_REQUEST, ByVal AgentNumber As String, ByVal GroupNumber As String, ByVal Password As String, ByVal ProACDDeviceNumber As String, ByVal StateDetail As Integer) As Exception
            Dim lngResult As TAPI32.LINEERR
            Try
                WaitForGetAgentStatusIsConfirmed()

                _AgentState.dwAgentStateRequest = State
                SetFixedString(_AgentState.AgentNumber, AgentNumber, 32)
                SetFixedString(_AgentState.GroupNumber, GroupNumber, 32)
                SetFixedString(_AgentState.Password, Password, 32)
                SetFixedString(_AgentState.ProACDDeviceNumber, ProACDDeviceNumber, 32)
                _AgentState.dwAgentStateDetail = StateDetail

                ' Ticking is blocked around the send, and the inner Try makes sure UnBlockTicking
                ' still runs if the call throws; lngResult then keeps its default 0.
                T_Line.BlockTicking()
                Try
                    SyncLock SS_Lock
                        Logging.TraceInformation("SetAgentState --> State:" & State.ToString() & " - " & StateDetail)

                        lngResult = CType(ECSTA.lineDevSpecificFeature(Line.LineID, ECSTA.FEATURE.AGENTSTATEREQUEST, _AgentState, 136), TAPI32.LINEERR)
                        ' A positive result is an asynchronous request ID, which is wrapped in an
                        ' AsyncMessage tagged SetAgentState.
                        If lngResult > 0 Then
                            Dim x As AsyncMessage = New AsyncMessage(lngResult, Line.LineID, 0, AsyncMessage.Reasons.SetAgentState, "")
                        End If
                    End SyncLock
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try
                T_Line.UnBlockTicking()

                Return HelpFunctions.CheckError(lngResult, "SetAgentState", TraceLevel.Error)
            Catch ex As Exception
                Logging.TraceError(ex)
                Return ex
            End Try
        End Function

        ''' <summary>
        ''' Pads Text with null characters up to Lenght to fill a fixed-width structure field: "123"
        ''' with 32 becomes "123" plus 29 nulls. Longer text is kept whole, not cut, and Nothing
        ''' counts as empty.
        ''' </summary>
        Private Sub SetFixedString(ByRef StructureString As String, ByVal Text As String, ByVal Lenght As Integer)
            If Text Is Nothing Then Text = ""
            StructureString = Text
            For i As Integer = 0 To Lenght - Text.Length - 1
                StructureString &= vbNullChar
            Next
        End Sub

        ''' <summary>
        ''' Returns the text before the first null character, for example "123" from "123" plus its
        ''' padding; a string with no null comes back whole.
        ''' </summary>
        Private Function GetFromFixedSting(ByRef StructureString As String) As String
            Dim sS As String = StructureString
            For i As Integer = 0 To sS.Length - 1
                If sS.Chars(i) = vbNullChar Then
                    Return sS.Substring(0, i)
                End If
            Next
            Return sS
        End Function

#Region "Events create by I_User"
        Public Event UserValuesChanged As I_User.UserValuesChangedEventHandler Implements I_User.UserValuesChanged
#End Region

        Private _AlternateName As String = ""
        Private _ClientName As String = ""
        Private _CampaignID As String = ""
        Private _CampaignName As String = ""
        Private _CustomerInfo As String = ""
        Private _LevelGroupID As String = ""
        Private _LevelID As String = ""
        Private _ProjectID As String = ""
        Private _ProjectName As String = ""
        Private _ProACDPhoneSet As String = ""


        Public Overloads Property AlternateName() As String Implements I_User.AlternateName
            Get
                Return _AlternateName
            End Get
            Set(ByVal value As String)
                _AlternateName = value
            End Set
        End Property

        Public Overloads Property ClientName() As String Implements I_User.ClientName
            Get
                Return _ClientName
            End Get
            Set(ByVal value As String)
                _ClientName = value
            End Set
        End Property

        Public Overloads Property CampaignID() As String Implements I_User.CampaignID
            Get
                Return _CampaignID
            End Get
            Set(ByVal value As String)
                _CampaignID = value
            End Set
        End Property

        Public Overloads Property CampaignName() As String Implements I_User.CampaignName
            Get
                Return _CampaignName
            End Get
            Set(ByVal value As String)
                _CampaignName = value
            End Set
        End Property

        Public Overloads Property CustomerInfo() As String Implements I_User.CustomerInfo
            Get
                Return _CustomerInfo
            End Get
            Set(ByVal value As String)
                _CustomerInfo = value
            End Set
        End Property

        Public Overloads Property LevelGroupID() As String Implements I_User.LevelGroupID
            Get
                Return _LevelGroupID
            End Get
            Set(ByVal value As String)
                _LevelGroupID = value
            End Set
        End Property

        Public Overloads Property LevelID() As String Implements I_User.LevelID
            Get
                Return _LevelID
            End Get
            Set(ByVal value As String)
                _LevelID = value
            End Set
        End Property

        Public Overloads Property ProjectID() As String Implements I_User.ProjectID
            Get
                Return _ProjectID
            End Get
            Set(ByVal value As String)
                _ProjectID = value
            End Set
        End Property

        Public Overloads Property ProjectName() As String Implements I_User.ProjectName
            Get
                Return _ProjectName
            End Get
            Set(ByVal value As String)
                _ProjectName = value
            End Set
        End Property

        ''' <summary>
        ''' LoggedTeam and UserId expose the group and agent numbers read by GetAGState.
        ''' </summary>
        Public Overloads ReadOnly Property LoggedTeam() As String Implements I_User.LoggedTeam
            Get
                Return GroupNumber
            End Get
        End Property

        Public Overloads ReadOnly Property UserId() As String Implements I_User.UserId
            Get
                Return AgentNumber
            End Get
        End Property

        Public Overloads ReadOnly Property UserName() As String Implements I_User.UserName
            Get
                Return ""
            End Get
        End Property

        Public Overloads Property Headset() As Boolean Implements I_User.Headset
            Get

            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

        ''' <summary>
        ''' Falls back to the ProACD device number read from the switch when no phone set has been
        ''' assigned.
        ''' </summary>
        Public Overloads Property ProACDPhoneSet() As String Implements I_User.ProACDPhoneSet
            Get
                If _ProACDPhoneSet <> "" Then
                    Return _ProACDPhoneSet
                Else
                    Return ProACDDeviceNumber
                End If
            End Get
            Set(ByVal value As String)
                _ProACDPhoneSet = value
            End Set
        End Property

        ''' <summary>
        ''' Set by AnalyseAgentLineState and cleared by TimerSend_Tick when it raises StatusChanged.
        ''' </summary>
        Private DoSend As Boolean = False

        ''' <summary>
        ''' Re-runs the mapping with the last queried state, without a new query, which also queues
        ''' a StatusChanged.
        ''' </summary>
        Private Sub _Line_ActiveCallChanged(ByVal CTI As I_CTI, ByVal _Call As I_Call) Handles _Line.ActiveCallChanged
            '21.01.14
            AnalyseAgentLineState()
        End Sub

        Dim LastRefresh As Date = Now
        Dim RefreshSek As Integer = 120

        ''' <summary>
        ''' Runs every 200 ms and turns the flags set by AnalyseAgentLineState into events, always
        ''' in the order withdraw, wrap-up, status. InWithdraw gets 1000 with the current cause, or
        ''' 0 with Nothing. Each flag is cleared before its event is raised.
        ''' </summary>
        Private Sub TimerSend_Tick(ByVal state As Object)

            If _SendInWithdraw Then

                _SendInWithdraw = False
                If _CurrentWithdrawCause IsNot Nothing Then
                    RaiseEvent InWithdraw(1000, _CurrentWithdrawCause)
                Else
                    RaiseEvent InWithdraw(0, _CurrentWithdrawCause)
                End If
            End If

            If _SendWrapUp Then
                _SendWrapUp = False
                RaiseEvent InWrapUp(WrapUpState)
            End If

            If DoSend Then
                DoSend = False
                RaiseEvent StatusChanged(Me, _agentLineState)
            End If
        End Sub

        ''' <summary>
        ''' Previous call state, kept across disconnects; reset together with _CTIStatus on logout
        ''' and Ready.
        ''' </summary>
        Private _lastCTIStatus As I_CTI.CallStates = I_CTI.CallStates.UNKNOWN
        Private _CTIStatus As I_CTI.CallStates = I_CTI.CallStates.UNKNOWN
        ''' <summary>
        ''' Tracks the latest call state. A DISCONNECTED state does not shift the previous value, so
        ''' _lastCTIStatus keeps the state the call had before it ended; no call at all is recorded
        ''' as IDLE.
        ''' </summary>
        Private Sub _Line_CallStateChanged(ByVal CTI As I_CTI, ByVal newCall As I_Call) Handles _Line.CallStateChanged
            Try
                If newCall IsNot Nothing Then
                    If newCall.State <> I_CTI.CallStates.DISCONNECTED Then
                        _lastCTIStatus = _CTIStatus
                    End If
                    _CTIStatus = newCall.State
                Else
                    _CTIStatus = I_CTI.CallStates.IDLE
                End If


            Catch ex As Exception

            End Try
        End Sub
    End Class
End Namespace
