' Represents one TAPI call handle. It converts the line's call-state and call-info notifications
' into the application's call states, caches looked-up names and wraps the TAPI32 call-control
' functions. The owning T_Line feeds HANDLE_LINE_CALLSTATE and HANDLE_LINE_CALLINFO, which refresh
' the Call_Status and Call_Info snapshots, move the line's active call and recording state, and
' raise change events back through the line. Commands that reach TAPI first ask SetOwner for owner
' privilege and skip the TAPI function when it returns an exception. Asynchronous request IDs go
' to AsyncMessage, while follow-up steps such as dialing or joining a conference are queued on
' T_Line._CommandQueue instead of running inside the notification.
Option Explicit On

Imports System.Threading


Namespace TK.TAPI

''' <summary>
''' One instance exists per call handle, and it is built either by a line or from a bare handle.
''' Properties tolerate a missing Line and missing snapshots because the second constructor never
''' sets Line and Dispose clears both snapshots.
''' </summary>
Public Class T_CALL
    Implements IDisposable, I_Call

    ' ***************************************************************
    ' Event Receiver
    Friend Line As T_Line
    ' ***************************************************************

    ' ***************************************************************
    ' Former TAPI 2.0 based information
#Region "Former TAPI 2.0 based information"
    Public CalledId As String
    Public CalledName As String
    Public CallingId As String
    Private _ACDCall As Boolean
    Private _CallId As Integer
    Private _LineId As Integer
    Private _CallingNumber As String
    Private _DDI_Info As String = ""
    ''' <summary>
    ''' Only HANDLE_LINE_CALLSTATE writes this value in this class. It is Friend so line-level code
    ''' such as AddToConference can log the raw state of another call.
    ''' </summary>
    Friend _State As I_CTI.CallStates
    Private _CallTime As Date
    ' ***************************************************************

    Private _StartTime As DateTime
    Private _ConnectedTime As DateTime
    Private _EndTime As DateTime
    Private _DisconnectionMode As LINEDISCONNECTMODE
    Private _SpecialInfo As LINESPECIALINFO
    ''' <summary>
    ''' Starts at construction time and is stamped again on every call-state notification, so it
    ''' tells when the last state change arrived.
    ''' </summary>
    Private _LastStatusDate As Date = Now
    Private _ConnectedName As String
    Private _CallingName As String
    Private _DestinationName As String
    Private _LastRedirectionName As String
    ''' <summary>
    ''' The default TriState value is False (0), so a new call counts as not yet name-checked until
    ''' a caller sets True.
    ''' </summary>
    Private _NamesChecked As TriState
    Private _IsJournalWritten As Boolean = False

    ''' <summary>
    ''' Call_Info holds only the snapshot created by its field initializer until
    ''' HANDLE_LINE_CALLINFO refreshes it from TAPI. Number properties therefore reflect that empty
    ''' snapshot at first.
    ''' </summary>
    Public Sub New(ByVal Line As T_Line, ByVal CallID As Integer, ByVal LineId As Integer)
        Me.Line = Line
        Me._CallId = CallID
        Me._LineId = LineId
        Me._CallTime = Now
        Logging.TraceInformation("NewCall :" & CStr(CallID) & " LineID: " & CStr(Me._LineId))
    End Sub

    ''' <summary>
    ''' Field initializers run before this body, so Call_Info already exists when Refresh fills it
    ''' for the handle. The line ID is read back from that info. Line stays Nothing, so number
    ''' properties return raw, unconverted party IDs for such calls.
    ''' </summary>
    Public Sub New(ByVal CallID As Integer)
        Me.Call_Info.Refresh(CallID)
        Me._LineId = Me.Call_Info.LineID
        Me._CallId = CallID
        Me._CallTime = Now
        Logging.TraceInformation("NewCall :" & CStr(CallID) & " LineID: " & CStr(Me._LineId))
    End Sub

    Public ReadOnly Property LineId() As Integer
        Get
            Return Me._LineId
        End Get
    End Property

    Public ReadOnly Property DisconnectionMode() As LINEDISCONNECTMODE
        Get
            Return Me._DisconnectionMode
        End Get
    End Property

    Public ReadOnly Property SpecialInfo() As LINESPECIALINFO
        Get
            Return Me._SpecialInfo
        End Get
    End Property

    Public ReadOnly Property CallTime() As Date Implements I_Call.CallTime
        Get
            Return Me._CallTime
        End Get
    End Property

    Public ReadOnly Property State() As I_CTI.CallStates Implements I_Call.State
        Get
            Return Me._State
        End Get
    End Property

    Public ReadOnly Property LastStatusDate() As Date Implements I_Call.LastStatusDate
        Get
            Return Me._LastStatusDate
        End Get
    End Property

    Public ReadOnly Property [ACDCall]() As Boolean Implements I_Call.ACDCall
        Get
            ' Counts as an ACD call in three cases: the origin is exactly EXTERNAL with reason
            ' DIRECT, the origin is exactly INBOUND, or any redirecting party ID is present.
            ' UpdateState uses this answer once, when the call is first reported, to raise the
            ' incoming-ACD event.
            Dim c As Line_CallInfo
            If Me.Call_Info Is Nothing Then
                Return False
            Else
                c = CType(Me.Call_Info, Line_CallInfo)
                Logging.TraceInformation("CallInfo: Origin = " & c.Origin.ToString & "; Reason = " & c.Reason.ToString)
                ' Origin is compared for equality here, not bit-tested as Extern and Incoming do.
                ' An origin carrying an extra flag alongside EXTERNAL therefore falls through to
                ' the redirecting-ID test.
                If (c.Origin = LINECALLORIGIN.EXTERNAL) And (c.Reason = LINECALLREASON.DIRECT) Then
                    Return True
                ElseIf (c.Origin = LINECALLORIGIN.INBOUND) Then
                    Return True
                ElseIf (c.RedirectingID <> "") Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Get

    End Property

#End Region

    ' ***************************************************************
    ' Standard Properties
#Region "Standard Properties"

    ' ***************************************************************
    ' Properties used for states (invariant parameters)
    Public ReadOnly Property [CallId]() As String Implements I_Call.CallId
        Get
            ' The handle is exposed as a decimal string through the interface, and the command
            ' methods convert it back with CInt before passing it to TAPI32.
            Return CStr(Me._CallId)
        End Get
    End Property

    Public ReadOnly Property [CallingNumber]() As String Implements I_Call.CallingNumber
        Get
            ' The calling party depends on direction. For an incoming call it is the TAPI
            ' CallerID, and for an outgoing call it is the CalledID, i.e. the remote party is
            ' always reported as calling. DestinationNumber mirrors this choice.
            If (Me.Call_Info Is Nothing) Then
                Return String.Empty
            Else
                ' With a line attached, the raw ID is canonicalised by the line's
                ' PhoneNumberConverter. Without one, for example after the handle-only
                ' constructor, the TAPI string is returned unchanged.
                If Not Me.Line Is Nothing Then
                    If Me.Incoming() Then
                        Return Me.Line.PhoneNumberConverter.GetCanonicalFromLine(CType(Me.Call_Info, Line_CallInfo).CallerID)
                    Else
                        Return Me.Line.PhoneNumberConverter.GetCanonicalFromLine(CType(Me.Call_Info, Line_CallInfo).CalledID)
                    End If
                Else
                    If Me.Incoming() Then
                        Return CType(Me.Call_Info, Line_CallInfo).CallerID
                    Else
                        Return CType(Me.Call_Info, Line_CallInfo).CalledID
                    End If
                End If
            End If
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other name properties, this getter does not map Nothing to an empty string, so an
    ''' unset connected name is returned as Nothing.
    ''' </summary>
    Public Property [ConnectedName]() As String Implements I_Call.ConnectedName
        Get
            Return Me._ConnectedName
        End Get
        Set(ByVal Value As String)
            Me._ConnectedName = Value
        End Set
    End Property

    Public ReadOnly Property [ConnectedNumber]() As String Implements I_Call.ConnectedNumber
        Get
            If (Me.Call_Info Is Nothing) Then
                Return String.Empty
            Else
                If Not Me.Line Is Nothing Then
                    ' The connected party is taken from ConnectedID whatever the call direction,
                    ' converted the same way as the other numbers.
                    Return Me.Line.PhoneNumberConverter.GetCanonicalFromLine(CType(Me.Call_Info, Line_CallInfo).ConnectedID)
                Else
                    Return CType(Me.Call_Info, Line_CallInfo).ConnectedID
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property [CallTag]() As String Implements I_Call.CallTag
        Get
            Dim c As String
            If (Me.Call_Info Is Nothing) Then
                Return String.Empty
            Else
                ' The tag is the call's user-user information from the TAPI snapshot. DDI parses
                ' it further.
                c = CType(Me.Call_Info, Line_CallInfo).UserUserInfo
                ' When the text starts with control character 21, two characters are dropped, the
                ' marker and the one after it. For example, character 21 followed by "A4711:Sales"
                ' becomes "4711:Sales".
                If c.StartsWith(Chr(21)) Then
                    c = c.Substring(2)
                End If
                Return c
            End If
        End Get
    End Property

    Public Property [CallingName]() As String Implements I_Call.CallingName
        Get
            ' Each of these name caches returns an empty string instead of Nothing.
            ' HANDLE_LINE_CALLINFO resets the matching name to empty when its number changes, so a
            ' stale name never stays with a new number.
            If Me._CallingName Is Nothing Then
                Return ""
            Else
                Return Me._CallingName
            End If
        End Get
        Set(ByVal Value As String)
            Me._CallingName = Value
        End Set
    End Property

    Public Property [DestinationName]() As String Implements I_Call.DestinationName
        Get
            If Me._DestinationName Is Nothing Then
                Return ""
            Else
                Return Me._DestinationName
            End If
        End Get
        Set(ByVal Value As String)
            Me._DestinationName = Value
        End Set
    End Property

    Public Property [LastRedirectionName]() As String Implements I_Call.LastRedirectionName
        Get
            If Me._LastRedirectionName Is Nothing Then
                Return ""
            Else
                Return Me._LastRedirectionName
            End If
        End Get
        Set(ByVal Value As String)
            Me._LastRedirectionName = Value
        End Set
    End Property

    Public Property [NamesChecked]() As TriState Implements I_Call.NamesChecked
        Get
            Return Me._NamesChecked
        End Get
        Set(ByVal Value As TriState)
            ' Only setting True raises Send_CallInfoChanged, and only when a line is attached. The
            ' False resets done by HANDLE_LINE_CALLINFO raise nothing of their own, and that
            ' method sends a single change event itself.
            Me._NamesChecked = Value
            If Value = TriState.True Then
                If Not Me.Line Is Nothing Then
                    Me.Line.Send_CallInfoChanged(Me)
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property [DDI]() As String Implements I_Call.DDI
        Get
            Dim StrW As String()
            If (Me.Call_Info Is Nothing) Then
                Return String.Empty
            Else
                ' DDI is only defined for incoming calls, and outgoing calls get an empty string.
                If Me.Incoming Then
                    ' A tag with a colon carries the dialled-in number before the first colon and
                    ' extra information after it. For example, "4711:Sales" returns "4711" and
                    ' stores "Sales" in _DDI_Info. With "a:b:c", only "b" is kept as the
                    ' information.
                    If Me.CallTag.Contains(":") Then
                        StrW = Split(Me.CallTag, ":")
                        _DDI_Info = StrW(1)
                        Return StrW(0)
                    Else
                        ' Without a colon in the tag, the called party ID stands in as the
                        ' dialled-in number, converted when a line is attached.
                        If Not Me.Line Is Nothing Then
                            Return Me.Line.PhoneNumberConverter.GetCanonicalFromLine(CType(Me.Call_Info, Line_CallInfo).CalledID)
                        Else
                            Return CType(Me.Call_Info, Line_CallInfo).CalledID
                        End If
                    End If
                Else
                    Return ""
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property [DDI_Info]() As String Implements I_Call.DDI_Info
        Get
            ' Filled only as a side effect of reading DDI with a colon-bearing tag, so it stays
            ' empty until DDI has been read at least once.
            Return _DDI_Info
        End Get
    End Property

    Public ReadOnly Property [DestinationNumber]() As String Implements I_Call.DestinationNumber
        Get
            If (Me.Call_Info Is Nothing) Then
                Return String.Empty
            Else
                If Not Me.Line Is Nothing Then
                    If Me.Incoming() Then
                        ' Mirror of CallingNumber: incoming calls report the called ID as the
                        ' destination, and outgoing calls report the caller ID.
                        Return Me.Line.PhoneNumberConverter.GetCanonicalFromLine(CType(Me.Call_Info, Line_CallInfo).CalledID)
                    Else
                        Return Me.Line.PhoneNumberConverter.GetCanonicalFromLine(CType(Me.Call_Info, Line_CallInfo).CallerID)
                    End If
                Else
                    If Me.Incoming() Then
                        Return CType(Me.Call_Info, Line_CallInfo).CalledID
                    Else
                        Return CType(Me.Call_Info, Line_CallInfo).CallerID
                    End If
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property [Extern]() As Boolean Implements I_Call.Extern
        Get
            If (Me.Call_Info Is Nothing) Then
                Return False
            Else
                ' A bit test. Any origin value with the EXTERNAL bit set gives a non-zero result,
                ' which CBool turns into True.
                Return CBool(CType(Me.Call_Info, Line_CallInfo).Origin And LINECALLORIGIN.EXTERNAL)
            End If
        End Get
    End Property

    Public ReadOnly Property [Incoming]() As Boolean Implements I_Call.Incoming
        Get
            If (Me.Call_Info Is Nothing) Then
                Return False
            Else
                ' The OUTBOUND bit decides first, so an origin with both bits set counts as
                ' outgoing. Every origin without OUTBOUND, including ones with neither bit, counts
                ' as incoming.
                If (CType(Me.Call_Info, Line_CallInfo).Origin And LINECALLORIGIN.OUTBOUND) Then
                    Return False
                ElseIf (CType(Me.Call_Info, Line_CallInfo).Origin And LINECALLORIGIN.INBOUND) Then
                    Return True
                Else
                    Return True
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property [IsReleaseCallPossible]() As Boolean Implements I_Call.IsReleaseCallPossible
        Get
            ' Each capability property tests one bit of CallFeatures in the status snapshot. The
            ' snapshot is refreshed on each call-state notification, so the answers reflect the
            ' last notification and are False once Dispose has cleared it.
            If (Me.Call_Status Is Nothing) Then
                Return False
            Else
                Return CBool(CType(Me.Call_Status, Line_CallStatus).CallFeatures And LINECALLFEATURE.DROP)
            End If
        End Get
    End Property

    Public ReadOnly Property [IsTakeCallPossible]() As Boolean Implements I_Call.IsTakeCallPossible
        Get
            If (Me.Call_Status Is Nothing) Then
                Return False
            Else
                Return CBool(CType(Me.Call_Status, Line_CallStatus).CallFeatures And LINECALLFEATURE.ANSWER)
            End If
        End Get
    End Property

    Public ReadOnly Property [IsConferenceCallPossible]() As Boolean Implements I_Call.IsConferenceCallPossible
        Get
            If (Me.Call_Status Is Nothing) Then
                Return False
            Else
                ' Uses the complete-transfer feature bit, the same bit as IsTransferCallPossible,
                ' but without that property's requirement of a second call on the line.
                Return CBool(CType(Me.Call_Status, Line_CallStatus).CallFeatures And LINECALLFEATURE.COMPLETETRANSF)
            End If
        End Get
    End Property

    Public ReadOnly Property [IsAddToConferencePossible]() As Boolean
        Get
            If (Me.Call_Status Is Nothing) Then
                Return False
            Else
                Return CBool(CType(Me.Call_Status, Line_CallStatus).CallFeatures And LINECALLFEATURE.ADDTOCONF)
            End If
        End Get
    End Property

    Public ReadOnly Property [IsHoldPossible]() As Boolean Implements I_Call.IsHoldPossible
        Get
            If (Me.Call_Status Is Nothing) Then
                Return False
            Else
                Return CBool(CType(Me.Call_Status, Line_CallStatus).CallFeatures And LINECALLFEATURE.HOLD)
            End If
        End Get
    End Property

    Public ReadOnly Property [IsMakeCallPossible]() As Boolean Implements I_Call.IsMakeCallPossible
        Get
            If (Me.Call_Status Is Nothing) Then
                Return False
            Else
                ' Keine Dialmöglichkeit während neue OutboundVerbindung ansteht
                Return CBool(CType(Me.Call_Status, Line_CallStatus).CallFeatures And LINECALLFEATURE.SETUPTRANSFER)
            End If
        End Get
    End Property

    Public ReadOnly Property [IsSwapHoldPossible]() As Boolean Implements I_Call.IsSwapHoldPossible
        Get
            If (Me.Call_Status Is Nothing) Then
                Return False
            Else
                ' CInt of a Boolean gives -1 (all bits set) for True and 0 for False. For example,
                ' with two calls on the line the feature bits pass through unchanged, and with one
                ' call the whole expression becomes 0 and CBool yields False.
                Return CBool(CType(Me.Call_Status, Line_CallStatus).CallFeatures And 67108864 And CInt(Me.Line.Calls.Count > 1))
            End If
        End Get
    End Property

    Public ReadOnly Property [IsTransferCallPossible]() As Boolean Implements I_Call.IsTransferCallPossible
        Get
            If (Me.Call_Status Is Nothing) Then
                Return False
            Else
                ' Same Boolean-to-mask trick as IsSwapHoldPossible: the complete-transfer bit
                ' counts only while the line holds more than one call.
                Return CBool(CType(Me.Call_Status, Line_CallStatus).CallFeatures And LINECALLFEATURE.COMPLETETRANSF And _
                    CInt(Me.Line.Calls.Count > 1))
            End If
        End Get
    End Property

    Public ReadOnly Property [IsUnHoldPossible]() As Boolean Implements I_Call.IsUnHoldPossible
        Get
            If (Me.Call_Status Is Nothing) Then
                Return False
            Else
                Return CBool(CType(Me.Call_Status, Line_CallStatus).CallFeatures And LINECALLFEATURE.UNHOLD)
            End If
        End Get
    End Property

    Public Property [IsJournalWritten]() As Boolean Implements I_Call.IsJournalWritten
        Get
            Return Me._IsJournalWritten
        End Get
        Set(ByVal Value As Boolean)
            Me._IsJournalWritten = Value
        End Set
    End Property

    Public ReadOnly Property [LastRedirectionNumber]() As String Implements I_Call.LastRedirectionNumber
        Get
            If (Me.Call_Info Is Nothing) Then
                Return String.Empty
            Else
                If Not Me.Line Is Nothing Then
                    ' Reads RedirectingID, the same field RedirectingNumber uses, so both
                    ' properties always return the same number.
                    Return Me.Line.PhoneNumberConverter.GetCanonicalFromLine(CType(Me.Call_Info, Line_CallInfo).RedirectingID)
                Else
                    Return CType(Me.Call_Info, Line_CallInfo).RedirectingID
                End If
            End If
        End Get
    End Property

    Private _RedirectingName As String
    Public Property [RedirectingName]() As String Implements I_Call.RedirectingName
        Get
            If _RedirectingName Is Nothing Then
                Return ""
            Else
                Return _RedirectingName
            End If
        End Get
        Set(ByVal Value As String)
            _RedirectingName = Value
        End Set
    End Property

    Public ReadOnly Property [RedirectingNumber]() As String Implements I_Call.RedirectingNumber
        Get
            If (Me.Call_Info Is Nothing) Then
                Return String.Empty
            Else
                If Not Me.Line Is Nothing Then
                    Return Me.Line.PhoneNumberConverter.GetCanonicalFromLine(CType(Me.Call_Info, Line_CallInfo).RedirectingID)
                Else
                    Return CType(Me.Call_Info, Line_CallInfo).RedirectingID
                End If
            End If
        End Get
    End Property

    Private _RedirectionName As String
    Public Property [RedirectionName]() As String Implements I_Call.RedirectionName
        Get
            If Me._RedirectionName Is Nothing Then
                Return ""
            Else
                Return Me._RedirectionName
            End If
        End Get
        Set(ByVal Value As String)
            Me._RedirectionName = Value
        End Set
    End Property

    Public ReadOnly Property [RedirectionNumber]() As String Implements I_Call.RedirectionNumber
        Get
            If (Me.Call_Info Is Nothing) Then
                Return String.Empty
            Else
                If Not Me.Line Is Nothing Then
                    ' Unlike the redirecting properties, this one reads RedirectionID from the
                    ' snapshot.
                    Return Me.Line.PhoneNumberConverter.GetCanonicalFromLine(CType(Me.Call_Info, Line_CallInfo).RedirectionID)
                Else
                    Return CType(Me.Call_Info, Line_CallInfo).RedirectionID
                End If
            End If
        End Get
    End Property

#End Region

    ' ***************************************************************
    ' Methods to control a call
#Region "Commands to control a call"

    ' Release a call
    Public Sub ReleaseCall() Implements I_Call.ReleaseCall
        Dim lpsCallParams As String = ""
        Dim ErrReturn As System.Exception
        Dim lng As Integer
        ' Prerequisite is to be Owner of that call
        ErrReturn = SetOwner()
        ' A call is only dropped when SetOwner succeeds. A monitor-only handle therefore never
        ' reaches lineDrop.
        If ErrReturn Is Nothing Then
            lng = Me._CallId

            Logging.TraceInformation("ReleaseCall: " & CStr(Me._CallId))
            ' lineDrop is asynchronous. A positive return is a TAPI request ID, and a zero or
            ' negative return is treated as a line error.
            Dim AsyncRet As Integer = TAPI32.lineDrop(lng, lpsCallParams, 0)
            If AsyncRet > 0 Then
                ' The request ID, line, call and the DropCall reason are handed to AsyncMessage,
                ' so the later completion can be matched to this drop.
                Dim PostAsy As New AsyncMessage(AsyncRet, Me.LineId, CInt(Me.CallId), AsyncMessage.Reasons.DropCall, "")
            Else
                ' The non-positive return is reinterpreted as a LINEERR value and logged by
                ' CheckError at error level.
                Dim LinErr As TAPI32.LINEERR = CType(AsyncRet, TAPI32.LINEERR)
                ErrReturn = HelpFunctions.CheckError(LinErr, "ReleaseCall", TraceLevel.Error)
                AsyncRet = LinErr
            End If
        End If
    End Sub

    ' Take call
    Public Sub TakeCall() Implements I_Call.TakeCall
        Dim lpsCallParams As String = ""
        Dim ErrReturn As System.Exception
        Dim Err As TAPI32.LINEERR
        Dim FuncName As String
        Dim lng As Integer

        ErrReturn = SetOwner()
        If ErrReturn Is Nothing Then
            lng = Me._CallId
            ' The raw lineAnswer return is cast to LINEERR and passed straight to CheckError. No
            ' AsyncMessage is created for answering.
            Err = CType(TAPI32.lineAnswer(lng, lpsCallParams, 0), TAPI32.LINEERR)
            FuncName = "TakeCall"
            ErrReturn = HelpFunctions.CheckError(Err, FuncName, TraceLevel.Error)
        End If
    End Sub

    ' Hold call
    Public Sub [HoldCall]() Implements I_Call.HoldCall
        Dim Err As TAPI32.LINEERR
        Dim FuncName As String

        ' Owner muss bereits hier gesetzt sein, da später OnHold-Event
        If SetOwner() Is Nothing Then
            ' Owner privilege must already be in place before holding, so the hold notification
            ' that follows arrives for an owned call.
            Err = CType(TAPI32.lineHold(Me._CallId), TAPI32.LINEERR)
            FuncName = "HoldCall"
            HelpFunctions.CheckError(Err, FuncName, TraceLevel.Error)
        End If
    End Sub

    ' Redirect call to an other phonenumber
    Public Sub [Redirect](ByVal [DestinationNumber] As String) Implements I_Call.Redirect
        Dim Err As TAPI32.LINEERR
        Dim FuncName As String
        Dim ErrReturn As System.Exception

        ErrReturn = SetOwner()
        If ErrReturn Is Nothing Then
            ' The destination string goes to lineRedirect as given, without passing through the
            ' PhoneNumberConverter.
            Err = CType(TAPI32.lineRedirect(Me._CallId, DestinationNumber, 0), TAPI32.LINEERR)
            FuncName = "Redirect"
            ErrReturn = HelpFunctions.CheckError(Err, FuncName, TraceLevel.Error)
        End If
    End Sub

    ' Setup a call to transfer an active conversation to an other party
    Public Sub TranferSetup(ByVal TransferPhoneNr As String)
        Dim AsyncRet As Integer
        Dim ErrReturn As System.Exception
        Dim lin As TAPI32.LINECALLPARAMS
        Dim lng As Integer

        ErrReturn = SetOwner()
        If ErrReturn Is Nothing Then
            ' The call parameters use a fixed total size and media mode. The consultation-call
            ' handle variable starts at zero and is passed to lineSetupTransfer.
            lin = New TAPI32.LINECALLPARAMS
            Logging.TraceInformation("-->CallTranferSetup")
            lin.dwTotalSize = 1024
            lin.dwMediaMode = 4
            AsyncRet = TAPI32.lineSetupTransfer(Me._CallId, lng, lin)
            ' An AsyncMessage that carries the number to dial later is created only when the
            ' request was accepted and a number was given. With an empty number, even a positive
            ' request ID falls to CheckError as if it were an error code.
            If AsyncRet > 0 And TransferPhoneNr <> "" Then
                Dim PostAsy As New AsyncMessage(AsyncRet, Me.LineId, CInt(Me.CallId), AsyncMessage.Reasons.SetupTransfer, TransferPhoneNr)
            Else
                Dim LinErr As TAPI32.LINEERR = CType(AsyncRet, TAPI32.LINEERR)
                ErrReturn = HelpFunctions.CheckError(LinErr, "TranferSetup", TraceLevel.Error)
                AsyncRet = LinErr
            End If
        End If
    End Sub

    Public Sub StartRecording(ByVal RecorderSuffix As String) Implements I_Call.StartRecording
        ' The status snapshot is refreshed first so that the feature test below sees the call's
        ' current capabilities, not those of the last notification.
        Me.Call_Status.Refresh(CInt(Me.CallId))
        Dim Number As Object = Me.Line.RecordingNumber + RecorderSuffix
        ' The recorder is joined with a three-way conference when the call can set one up.
        ' Otherwise it is joined through a consultation transfer, and when neither feature is
        ' present only a trace is written.
        If (Call_Status.CallFeatures And LINECALLFEATURE.SETUPCONF) <> 0 Then
            SetupConference(CType(Number, String))
            Me.Line.SetRecordingState(I_CTI.RecordingStates.Init)
            ' A positive tick value arms the one-shot immediate add in HANDLE_LINE_CALLSTATE. The
            ' consultation call is then merged automatically once TAPI reports a state that allows
            ' it.
            Me.Line.ImmediateAddToConference = Math.Abs(Environment.TickCount)
        ElseIf (Call_Status.CallFeatures And LINECALLFEATURE.SETUPTRANSFER) <> 0 Then
            TranferSetup(CType(Number, String))
            Me.Line.SetRecordingState(I_CTI.RecordingStates.Init)
            Me.Line.ImmediateAddToConference = Math.Abs(Environment.TickCount)
        Else
            Logging.TraceInformation("StartRecording not possible: " + Me.Call_Status.CallFeatures.ToString)
        End If
    End Sub

    ' Setup a call to add a party to a conference
    Public Sub SetupConference(ByVal ConferencePhoneNr As String)
        Dim AsyncRet As Integer
        Dim ErrReturn As System.Exception
        Dim lin As TAPI32.LINECALLPARAMS
        Dim newCall As Integer
        Dim consultCall As Integer

        ErrReturn = SetOwner()
        If ErrReturn Is Nothing Then
            lin = New TAPI32.LINECALLPARAMS
            Logging.TraceInformation("-->SetupConference")
            lin.dwTotalSize = 1024
            lin.dwMediaMode = 4
            ' The new and consultation handles are logged before and after the call, so the trace
            ' shows what lineSetupConference returned in them.
            Logging.TraceInformation("SetupConferenceBefore: " & Me.CallId & "; " & Me.LineId & "; " & newCall & "; " & consultCall)

            ' The parties argument is 3, i.e. the existing call, the new consultation party and
            ' this station.
            AsyncRet = TAPI32.lineSetupConference(CInt(Me.CallId), Me.LineId, newCall, consultCall, 3, lin)
            Logging.TraceInformation("SetupConferenceAfter: " & newCall & "; " & consultCall)
            If AsyncRet > 0 Then
                ' As with the transfer setup, the conference number travels in the AsyncMessage
                ' with reason SetupConference, so it can be dialed once the consultation call
                ' exists.
                Dim PostAsy As New AsyncMessage(AsyncRet, Me.LineId, CInt(Me.CallId), AsyncMessage.Reasons.SetupConference, ConferencePhoneNr)
            Else
                Dim LinErr As TAPI32.LINEERR = CType(AsyncRet, TAPI32.LINEERR)
                ErrReturn = HelpFunctions.CheckError(LinErr, "SetupConference", TraceLevel.Error)
                AsyncRet = LinErr
            End If
        End If
    End Sub

    ' Make a call
    Public Sub [Dial](ByVal Number As String, ByVal CountryCode As Integer)
        Dim AsyncRet As Integer
        Dim ErrReturn As System.Exception
        Dim LinErr As TAPI32.LINEERR
        Dim FuncName As String

        ' Prerequisite is to be Owner of that call
        ErrReturn = SetOwner()
        If ErrReturn Is Nothing Then
            Logging.TraceInformation("Dial: " & Number & " CallID" & CStr(Me._CallId))
            ' lineDial only runs once ownership is obtained. Otherwise AsyncRet stays zero and is
            ' reported as such below.
            AsyncRet = TAPI32.lineDial(Me._CallId, Number, 0)
        End If
        ' Both pending numbers are cleared whether or not dialing happened. The DIALTONE branch of
        ' HANDLE_LINE_CALLSTATE queues a Dial whenever a pending number exists, so a later dial
        ' tone would otherwise dial it again.
        Me.NumberToDial = ""
        Me.Line.NumberToDial = ""
        ' A short pause before the result is checked and traced.
        Thread.Sleep(100)
        LinErr = CType(AsyncRet, TAPI32.LINEERR)
        FuncName = "Dial"
        ErrReturn = HelpFunctions.CheckError(LinErr, FuncName, TraceLevel.Error)
        AsyncRet = CInt(LinErr)
    End Sub

    Public Sub [Dial](ByVal Destination As String) Implements I_Call.Dial
    End Sub

    ' Add a party to conference
    Public Sub Conference(ByVal CallID_2 As String) Implements I_Call.Conference
        ' A conference is a complete-transfer in CONFERENCE mode with the given second call.
        Me.CompleteTransfer(CallID_2, LINETRANSFERMODE.CONFERENCE)
    End Sub

    ' Complete Transfer or Conference
    Friend Sub CompleteTransfer(ByVal CallId_2 As String, ByVal Mode As LINETRANSFERMODE)
        Dim Call2 As T_CALL
        Dim CallId2 As Integer
        Dim LineErr As TAPI32.LINEERR
        Dim tErr As String
        Dim Hold As Integer

        ' Any completion disarms the immediate add, so a later state notification cannot queue a
        ' second merge.
        Me.Line.ImmediateAddToConference = 0

        If Me.SetOwner Is Nothing Then
            If CallId_2 = "" Then
                ' With no partner handle given, the two calls are located on the line by state.
                ' The held or hold-pending call and the connected, ringback or dial-tone call
                ' become the first and second arguments.
                Dim Call1 As T_CALL = Me.Line.FindCallInState(LINECALLSTATE.ONHOLDPENDCONF Or LINECALLSTATE.ONHOLDPENDTRANSFER Or LINECALLSTATE.ONHOLD, Nothing)
                Call2 = Me.Line.FindCallInState(LINECALLSTATE.CONNECTED Or LINECALLSTATE.RINGBACK Or LINECALLSTATE.DIALTONE, Nothing)
                If Not Call1 Is Nothing Then
                    ' Both calls are made owner explicitly, because the partner calls found here
                    ' were not checked by this call's own SetOwner.
                    Call1.SetOwner()
                    Call2.SetOwner()
                    ' The Hold variable starts at zero and is passed as the conference-call handle
                    ' for lineCompleteTransfer.
                    LineErr = CType(TAPI32.lineCompleteTransfer(CInt(Call1.CallId), CInt(Call2.CallId), Hold, Mode), TAPI32.LINEERR)
                    tErr = "lineCompleteTransfer: " & Mode.ToString
                    HelpFunctions.CheckError(LineErr, tErr, TraceLevel.Error)
                    Thread.Sleep(100)
                End If
            Else
                ' Val reads the leading numeric part of the string, so "123" gives 123 and
                ' non-numeric text gives 0. This call is then the first argument.
                CallId2 = CInt(Val(CallId_2))
                LineErr = CType(TAPI32.lineCompleteTransfer(CInt(Me.CallId), CallId2, Hold, Mode), TAPI32.LINEERR)
                tErr = "lineCompleteTransfer" & Mode.ToString
                HelpFunctions.CheckError(LineErr, tErr, TraceLevel.Error)
            End If
        End If
    End Sub

    ' Add a party to add to join a call to a conference
    Public Sub [AddToConference]()
        ' Disarms the immediate add before acting, so the queued AddToConference command runs only
        ' once per arming.
        Me.Line.ImmediateAddToConference = 0
        If Me.SetOwner Is Nothing Then
            Logging.TraceInformation("-->AddToConference " & Me.CallId)
            ' The held side matches hold, hold-pending-conference and hold-pending-transfer, and
            ' the active side matches proceeding, connected and ringback. Both are searched on
            ' this call's line, not just this call.
            Dim HoldC As T_CALL = Line.FindCallInState(LINECALLSTATE.ONHOLDPENDCONF Or LINECALLSTATE.ONHOLDPENDTRANSFER Or LINECALLSTATE.ONHOLD, Nothing)
            Dim ConnectedC As T_CALL = Line.FindCallInState(LINECALLSTATE.PROCEEDING Or LINECALLSTATE.CONNECTED Or LINECALLSTATE.RINGBACK, Nothing)

            If Not HoldC Is Nothing And Not ConnectedC Is Nothing Then
                Logging.TraceInformation("AddToConference: HoldCall found: " & HoldC.CallId & " State: " & HoldC._State.ToString)
                Logging.TraceInformation("AddToConference: ConnectedCall found: " & ConnectedC.CallId & " State: " & ConnectedC._State.ToString)

                Dim Err As TAPI32.LINEERR = CType(TAPI32.lineAddToConference(CInt(HoldC.CallId), CInt(ConnectedC.CallId)), TAPI32.LINEERR)
                ' The first attempt passes the held call first and logs failure only at info
                ' level. If it fails, the order is reversed and that second failure is logged as
                ' an error.
                If HelpFunctions.CheckError(Err, "lineAddToConference", TraceLevel.Info) IsNot Nothing Then
                    Err = CType(TAPI32.lineAddToConference(CInt(ConnectedC.CallId), CInt(HoldC.CallId)), TAPI32.LINEERR)
                    HelpFunctions.CheckError(Err, "lineAddToConference", TraceLevel.Error)
                End If
                ' Waits after the attempt before the method returns.
                Thread.Sleep(350)
            Else
                If HoldC Is Nothing Then
                    Logging.TraceInformation("AddToConference: HoldCall not found.")
                End If
                If ConnectedC Is Nothing Then
                    Logging.TraceInformation("AddToConference: ConnectedCall not found.")
                End If
            End If
        End If
    End Sub

    ' Swap between two calls
    Public Sub SwapHold(ByVal CallID_2 As String) Implements I_Call.SwapHold
        ' Swapping is abandoned outright when ownership cannot be obtained for this call.
        If Not SetOwner() Is Nothing Then
            Exit Sub
        End If
        If CallID_2 = "" Then
            ' With no partner handle, the other call is found by hold or hold-pending-transfer
            ' state and swapped with this call.
            Dim Call2 As T_CALL = Me.Line.FindCallInState(LINECALLSTATE.ONHOLD Or LINECALLSTATE.ONHOLDPENDTRANSFER, Nothing)
            If Not Call2 Is Nothing Then
                Dim Err As TAPI32.LINEERR = CType(TAPI32.lineSwapHold(CInt(Me.CallId), CInt(Call2.CallId)), TAPI32.LINEERR)
                HelpFunctions.CheckError(Err, "lineSwapHold", TraceLevel.Error)
            End If
        Else
            ' The partner string is parsed with Val, so non-numeric text becomes handle 0.
            Dim CallId2 As Integer = CInt(Val(CallID_2))
            Dim Err As TAPI32.LINEERR = CType(TAPI32.lineSwapHold(CInt(Me.CallId), CallId2), TAPI32.LINEERR)
            HelpFunctions.CheckError(Err, "lineSwapHold", TraceLevel.Error)
        End If
    End Sub

    ' Transfer a call to an other party
    Public Sub [Transfer](ByVal CallID_2 As String) Implements I_Call.Transfer
        ' The given handle is not used. The partner calls are always located by state inside
        ' CompleteTransfer, in TRANSFER mode.
        Me.CompleteTransfer("", LINETRANSFERMODE.TRANSFER)
    End Sub

    ' Retrieve a held call
    Public Sub [UnHold]() Implements I_Call.UnHold
        Dim ErrReturn As Exception = SetOwner()
        If ErrReturn Is Nothing Then
            ' Retrieves this call from hold once ownership is confirmed. Any TAPI error is only
            ' logged.
            Dim Err As TAPI32.LINEERR = CType(TAPI32.lineUnhold(CInt(Me.CallId)), TAPI32.LINEERR)
            HelpFunctions.CheckError(Err, "lineUnhold", TraceLevel.Error)
        End If
    End Sub
#End Region

    ' ***************************************************************
    ' IDisposable to release the call 
#Region "IDisposable-Funktionen"

    ''' <summary>
    ''' Callers treat a returned Nothing as permission to go on with a TAPI command. A returned
    ''' exception means ownership failed or the call is disposed, and the command is skipped.
    ''' </summary>
    Private Function SetOwner() As System.Exception
        Dim Err As TAPI32.LINEERR

        Dim Message As String
        If Not Me.disposedValue Then
            ' Nur als Owner freigeben
            If Not (CType(Me.Call_Status, Line_CallStatus).CallPrivilege And LINECALLPRIVILEGE.OWNER) Then
                ' Ownership is requested from TAPI for this handle, and the result of CheckError
                ' becomes the return value.
                Err = CType(TAPI32.lineSetCallPrivilege(Me._CallId, LINECALLPRIVILEGE.OWNER), TAPI32.LINEERR)
                Message = "SetPrivilegeOwner: " & Me._CallId
                Return HelpFunctions.CheckError(Err, Message, TraceLevel.Error)
            End If
        Else
            ' After Dispose every owner request fails, so all commands routed through SetOwner
            ' become no-ops.
            Return New System.Exception("Call Disposed")
        End If
    End Function

    ' Das Objekt wird von eigenem Prozess freigegeben, oder vom TapiObjekt, wenn dieses beendet wird
    Private disposedValue As Boolean = False        ' Redundante Aufrufe erkennen

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the managed references are released. Line, Call_Info and Call_Status become
        ' Nothing, which makes the number and capability properties return empty strings or False.
        If Not Me.disposedValue Then
            If disposing Then
                Me.Line = Nothing
                Me.Call_Info = Nothing
                Me.Call_Status = Nothing
            End If
        End If
        ' The flag is set even when disposing is False, so SetOwner refuses commands from then on.
        Me.disposedValue = True
    End Sub

    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Private Sub _Dispose() Implements System.IDisposable.Dispose
        ' Suppressing finalization follows the standard dispose pattern. The class defines no
        ' finalizer of its own here.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Sub Dispose() Implements I_Call.Dispose
        ' The I_Call Dispose and the IDisposable Dispose share one path, so disposing through
        ' either interface gives the same result.
        _Dispose()
    End Sub

#End Region

    ' ***************************************************************
    ' Parameters to control the connected call
    ' ***************************************************************
    Public ReadOnly Property IsStartRecordingPossible() As Boolean Implements I_Call.IsStartRecordingPossible
        Get
        End Get
    End Property

    Public ReadOnly Property IsRedirectPossible() As Boolean Implements I_Call.IsRedirectPossible
        Get
        End Get
    End Property


    ' ***************************************************************
    ' Invariant properties of a call
    Dim _CallReason As I_CTI.CallReasons
    Public ReadOnly Property CallReason() As I_CTI.CallReasons Implements I_Call.CallReason
        Get
            Return Me._CallReason
        End Get
    End Property
    Dim _CallOrigin As I_CTI.CallOrigins
    Public ReadOnly Property CallOrigin() As I_CTI.CallOrigins Implements I_Call.CallOrigin
        Get
            Return Me._CallOrigin
        End Get
    End Property
    Dim _UserUserInfo As String
    Public ReadOnly Property UserUserInfo() As String Implements I_Call.UserUserInfo
        Get
            Return Me._UserUserInfo
        End Get
    End Property

#Region "Queue Handling"

    ''' <summary>
    ''' Flag values combine with Or in MarkForUpdate. MustDial (3) equals Info Or State, 1 Or 2, so
    ''' it is not a separate bit.
    ''' </summary>
    <Flags()> _
    Public Enum UpdateModes
        no = 0
        Info = 1
        State = 2
        MustDial = 3
        AddToConference = 4
    End Enum

    ''' <summary>
    ''' The number to dial once a dial tone arrives on this call. The DIALTONE branch copies it from
    ''' the line, and Dial clears it.
    ''' </summary>
    Friend NumberToDial As String = ""
    ''' <summary>
    ''' These snapshots are refreshed from TAPI by the notification handlers and by StartRecording,
    ''' and all capability and number properties read them.
    ''' </summary>
    Friend Call_Info As Line_CallInfo = New Line_CallInfo
    Friend Call_Status As Line_CallStatus = New Line_CallStatus
    Friend UpdateTime As Date = Now
    ''' <summary>
    ''' Accumulated pending update kinds, cleared by UpdateState after the pending updates are
    ''' processed.
    ''' </summary>
    Friend UpdateMode As UpdateModes
    Private Sub MarkForUpdate(ByVal Mode As UpdateModes)
        ' Modes accumulate with Or until UpdateState clears them, and each marking also restamps
        ' UpdateTime.
        Me.UpdateMode = Me.UpdateMode Or Mode
        Me.UpdateTime = Now
    End Sub

    ''' <summary>
    ''' Guards the new-call event so it is sent at most once per call object.
    ''' </summary>
    Private _IsNew_sendet As Boolean = False

    Friend Sub UpdateState()
        ' Nothing is sent unless a notification has marked the call. In this class only
        ' HANDLE_LINE_CALLSTATE does so.
        If Me.UpdateMode = UpdateModes.no Then
            Exit Sub
        End If

        If Me._IsNew_sendet = False Then
            Me._IsNew_sendet = True
            ' The first processed update announces the call to the line, and the ACD test then
            ' decides whether the incoming-ACD event follows.
            Me.Line.Send_NewCall(Me)
            ' Bei neuem Call checken, ob es ein IncomingCall ist:
            If Me.ACDCall() Then
                Me.Line.Send_IncommingACDCall(Me)
            End If

        End If
        ' Pending modes are cleared after each pass, so the next pass waits for a new
        ' notification.
        Me.UpdateMode = UpdateModes.no
    End Sub

    ' *************************************************************** 
    ' Handle Line/CallInfo-Data
    Friend Sub HANDLE_LINE_CALLINFO(ByRef TraceMessage As String, ByVal CallInfo As LINECALLINFOSTATE, ByVal Parameter2 As Integer, ByVal Parameter3 As Integer)
        Dim Before, Before1, Before2 As String 'Behalten der vorigen Werte von ConnectdID usw, um festzustellen ob sich diese geändert haben
        ' Any exception inside this block is caught and discarded, so the rest of that
        ' notification's handling, including the change event, is skipped.
        Try
            If Not Line Is Nothing Then
                TraceMessage = TraceMessage & " LineName: " & Line.LineName
            End If
            TraceMessage = TraceMessage & " CallINFO--> " & CallInfo.ToString
            ' The snapshot is refreshed, and an event raised, only when the notification has a bit
            ' in this mask. Other info changes only extend the trace message.
            If (CallInfo And &HFFFF8440) > 0 Then

                ' The converted numbers are read before the refresh so that each can be compared
                ' with its value after the refresh.
                Before = Me.CallingNumber
                Before1 = Me.LastRedirectionNumber
                Before2 = Me.DestinationNumber
                Me.Call_Info.Refresh(CInt(Me.CallId))
                ' A changed number makes its cached name invalid, so the name is emptied and
                ' NamesChecked drops to False to trigger a new lookup.
                If Before <> Me.CallingNumber Then
                    Me.CallingName = ""
                    Me.NamesChecked = TriState.False
                End If
                If Before1 <> Me.LastRedirectionNumber Then
                    Me.LastRedirectionName = ""
                    Me.NamesChecked = TriState.False
                End If
                If Before2 <> Me.DestinationNumber Then
                    Me.DestinationName = ""
                    Me.NamesChecked = TriState.False
                End If
                If Not Me.Line Is Nothing Then
                    Logging.TraceInformation("TAPI --> CALLINFO --> LineID: " & Me.Line.LineID & " LineName: " & Me.Line.LineName & " ConnectedID: " & Me.Call_Info.ConnectedID & " CalledID: " & Me.Call_Info.CalledID _
                                            & " CallerID: " & Me.Call_Info.CallerID & " RedirectionID: " & Me.Call_Info.RedirectionID & " RelatedCallID: " & Me.Call_Info.RelatedCallID)
                    ' One change event is sent per relevant notification, and only when a line is
                    ' attached.
                    Me.Line.Send_CallInfoChanged(Me)
                End If
            Else
                TraceMessage = TraceMessage & " Send no CallInfoEvent"
            End If
        Catch ex As Exception

        End Try
    End Sub

    ' ***************************************************************
    ' Handle Line/CallStatus-Data
    Friend Sub HANDLE_LINE_CALLSTATE(ByRef TraceMessage As String, ByVal CallState As LINECALLSTATE, ByVal Parameter2 As Integer, ByVal Parameter3 As Integer)
        ' The trace message is passed ByRef and extended here, so the caller logs the line name,
        ' the state and any extra details collected below.
        If Not Me.Line Is Nothing Then
            TraceMessage = TraceMessage & " LineName: " & Me.Line.LineName
        End If
        TraceMessage = TraceMessage & " CallState--> " & CallState.ToString
        ' The previous state is kept for the failed-consultation rule after the mapping. For
        ' example, a DISCONNECTED that arrives while the call was RINGING qualifies, but one that
        ' arrives after TALKING does not.
        Dim Before As I_CTI.CallStates = Me._State
        Select Case CallState
            Case LINECALLSTATE.UNKNOWN
                Me._State = I_CTI.CallStates.UNKNOWN
            Case LINECALLSTATE.IDLE
                Me._State = I_CTI.CallStates.IDLE
                ' A call going idle releases the line's active-call slot only when it holds that
                ' slot, so another active call is left untouched.
                If Not Me.Line Is Nothing Then
                    If Not Me.Line.ActiveCall Is Nothing Then
                        If Me.Line.ActiveCall Is Me Then
                            Me.Line.SetActiveCall(Nothing)
                        End If
                    End If
                End If
            Case LINECALLSTATE.OFFERING
                Me._State = I_CTI.CallStates.OFFERING
                ' An offered call does not take the active slot. The line's current active call is
                ' set again instead.
                Me.Line.SetActiveCall(CType(Me.Line.ActiveCall, T_CALL))
            Case LINECALLSTATE.ACCEPTED ' gibt es/wird 2.0 nicht verwendet
                ' ACCEPTED is mapped to TALKING, the same as CONNECTED.
                Me._State = I_CTI.CallStates.TALKING
                Me.Line.SetActiveCall(Me)
            Case LINECALLSTATE.DIALTONE
                Me._State = I_CTI.CallStates.DIALTONE
                Me.Line.SetActiveCall(Me)
                ' The recording conference setup changes the current call, so the move from
                ' InitConference to CallToExtern is done here, when the new call reaches dial
                ' tone.
                If Me.Line.InternalRecordingState = T_Line.InternalRecordingStates.InitConference Then   ' Interne Änderung hat wegen Änderung currentcall nicht funktioniert
                    Me.Line.InternalRecordingState = T_Line.InternalRecordingStates.CallToExtern               ' wird nur benötigt bei Outboundaufzeichnung
                End If
                ' A number waiting on the line moves to the call that has just reached dial tone,
                ' and the line copy is cleared so no other call picks it up.
                If Me.Line.NumberToDial <> "" Then
                    Me.NumberToDial = Me.Line.NumberToDial
                    Me.Line.NumberToDial = ""
                End If
                If Me.NumberToDial <> "" Then
                    If Not T_Line._CommandQueue Is Nothing Then
                        ' Dialing is queued as a command, not run inside this notification. The
                        ' Dial method then clears the pending numbers.
                        T_Line._CommandQueue.Enqueue(New Dial(Me.Line.LineID, CInt(Me.CallId), Me.NumberToDial))
                    End If
                End If
            Case LINECALLSTATE.DIALING
                Me._State = I_CTI.CallStates.DIALING
                Me.Line.SetActiveCall(Me)
            Case LINECALLSTATE.RINGBACK
                Me._State = I_CTI.CallStates.RINGING
                Me.Line.SetActiveCall(Me)
            Case LINECALLSTATE.BUSY
                Me._State = I_CTI.CallStates.BUSYTONE
            Case LINECALLSTATE.SPECIALINFO
                Me._State = I_CTI.CallStates.SPECIALINFO
                Me._SpecialInfo = CType(Parameter2, LINESPECIALINFO)
                TraceMessage = TraceMessage & " SpecialInfo: " + Me.SpecialInfo.ToString
            Case LINECALLSTATE.CONFERENCED
                Me._State = I_CTI.CallStates.CONFERENCED
                Me.Line.SetActiveCall(Me)
            Case LINECALLSTATE.CONNECTED
                Me._State = I_CTI.CallStates.TALKING
                Me.Line.SetActiveCall(Me)
                ' Recorderzustandschange
                If Me.Line.RecordingNumber <> "" Then
                    ' A connected party whose ID starts with the recording number is the recorder
                    ' leg. Setting ImmediateAddToConference to 1 arms the automatic merge below,
                    ' and a stopped recording moves to Init.
                    If Me.Call_Info.ConnectedID.StartsWith(Me.Line.RecordingNumber) Then
                        Me.Line.ImmediateAddToConference = 1
                        If Me.Line.RecordingState = I_CTI.RecordingStates.Stopped Then
                            Me.Line.SetRecordingState(I_CTI.RecordingStates.Init)
                        End If
                    End If
                End If
            Case LINECALLSTATE.DISCONNECTED
                Me._State = I_CTI.CallStates.DISCONNECTED
                ' The second notification parameter carries the disconnect reason, kept for the
                ' DisconnectionMode property and added to the trace.
                Me._DisconnectionMode = CType(Parameter2, LINEDISCONNECTMODE)
                TraceMessage = TraceMessage & " Disconnectionmode: " & Me.DisconnectionMode.ToString
            Case LINECALLSTATE.ONHOLD
                Me._State = I_CTI.CallStates.HELD
            Case LINECALLSTATE.ONHOLDPENDCONF
                Me._State = I_CTI.CallStates.ONHOLDPENDCONF
            Case LINECALLSTATE.ONHOLDPENDTRANSFER
                ' Hold pending transfer is reported as plain HELD, while hold pending conference
                ' keeps its own state.
                Me._State = I_CTI.CallStates.HELD
            Case LINECALLSTATE.PROCEEDING
                ' PROCEEDING is reported as DIALING and makes the call active.
                Me._State = I_CTI.CallStates.DIALING
                Me.Line.SetActiveCall(Me)
            Case Else
        End Select
        ' An outgoing call beside another call on the line (a consultation call) that is busy, or is
        ' disconnected before it was connected, has failed.
        If (CallState = LINECALLSTATE.BUSY Or (CallState = LINECALLSTATE.DISCONNECTED And {I_CTI.CallStates.DIALTONE, I_CTI.CallStates.DIALING, I_CTI.CallStates.RINGING}.Contains(Before))) _
           AndAlso Not Me.Incoming AndAlso Me.Line IsNot Nothing AndAlso Me.Line.Calls.Count > 1 Then Me._State = I_CTI.CallStates.SubCall_failed
        ' The status snapshot is refreshed after the state mapping, so the capability tests and
        ' the immediate-add check below use TAPI's current features.
        Me.Call_Status.Refresh(CInt(Me.CallId))
        Me._LastStatusDate = Now
        If Not Me.Line Is Nothing Then
            ' Hihi, immediate-Sache
            If Me.Line.ImmediateAddToConference > 0 Then
                ' Comparisons bind tighter than And here. The state test yields -1 or 0 and masks
                ' the feature bits, so the branch runs only when both hold.
                If CType(Me.Call_Status, Line_CallStatus).CallFeatures And LINECALLFEATURE.ADDTOCONF _
                   And CType(Me.Call_Status, Line_CallStatus).CallState = LINECALLSTATE.ONHOLDPENDCONF Then
                    ' Die Suppressions funktioniert nicht, wenn es in Operant Event Handler geht
                    If Not T_Line._CommandQueue Is Nothing Then
                        ' A hold-pending-conference call that can be added to a conference gets an
                        ' AddToConference command queued. That command disarms the flag when it
                        ' runs.
                        T_Line._CommandQueue.Enqueue(New AddToConference(Me.Line.LineID, CInt(Me.CallId)))
                    End If
                ElseIf CType(Me.Call_Status, Line_CallStatus).CallFeatures And LINECALLFEATURE.COMPLETETRANSF _
                       And Me._State = I_CTI.CallStates.TALKING Then
                    If Not T_Line._CommandQueue Is Nothing Then
                        ' A talking call that can complete a transfer gets a conference completion
                        ' with no partner handle queued, so CompleteTransfer finds both calls by
                        ' state.
                        T_Line._CommandQueue.Enqueue(New CompleteTranfer(Me.Line.LineID, CInt(Me.CallId), "", LINETRANSFERMODE.CONFERENCE))
                    End If
                End If
            End If
            ' Recorderzustandschange
            If Me.Line.RecordingState = I_CTI.RecordingStates.Started Then
                ' While recording, a CONFERENCED notification keeps the state at Started. Any
                ' other state on a line left with fewer than two calls means the recorder leg is
                ' gone, so the recording stops.
                Select Case CallState
                    Case LINECALLSTATE.CONFERENCED
                        Logging.TraceInformation("Set RecordingState: Started (LINECALLSTATE.CONFERENCED)")
                        Me.Line.SetRecordingState(I_CTI.RecordingStates.Started)
                    Case LINECALLSTATE.CONNECTED
                        If Me.Line.Calls.Count < 2 Then
                            Logging.TraceInformation("Set RecordingState: Stopped (Nb of calls < 2; LINECALLSTATE.CONNECTED)")
                            If Me.Line.OutboundRecording Then
                                ' With outbound recording, the remaining call is also released
                                ' through the line before the state goes to Stopped.
                                Me.Line.ReleaseCall("")
                            End If
                            Me.Line.SetRecordingState(I_CTI.RecordingStates.Stopped)
                        End If
                    Case Else
                        If Me.Line.Calls.Count < 2 Then
                            Logging.TraceInformation("Set RecordingState: Stopped (other) (Nb of calls < 2; LINECALLSTATE.CONNECTED)")
                            If Me.Line.OutboundRecording Then
                                Me.Line.ReleaseCall("")
                            End If
                            Me.Line.SetRecordingState(I_CTI.RecordingStates.Stopped)
                        End If
                End Select
            End If
            If Me.Line.RecordingState = I_CTI.RecordingStates.Init Then
                ' A recording in Init becomes Started as soon as this call is reported
                ' conferenced, and the line's internal state follows.
                If Me.State = I_CTI.CallStates.CONFERENCED Then ' Collaboration in Click-To-Conf-Konfiguration
                    Logging.TraceInformation("Set RecordingState: Started from init (LINECALLSTATE.CONFERENCED)")
                    Me.Line.SetRecordingState(I_CTI.RecordingStates.Started)
                    Me.Line.InternalRecordingState = T_Line.InternalRecordingStates.Started
                End If
            End If
            ' Behandlung Aufzeichnung nach extern
            If Me.Line.RecordingState = I_CTI.RecordingStates.Init And Me.Line.OutboundRecording Then
                ' Outbound recording in its server stage: once the call talks and an external
                ' number is configured, the merge is armed again and a consultation to the
                ' external number is started, by conference when possible, else by transfer.
                If Me.State = I_CTI.CallStates.TALKING And Me.Line.InternalRecordingState = T_Line.InternalRecordingStates.CallToServer And Me.Line.RecordingToExternalNumber <> "" Then
                    Dim Nr As String = Me.Line.RecordingToExternalNumber
                    Me.Line.SetRecordingState(I_CTI.RecordingStates.Init)
                    Me.Line.ImmediateAddToConference = Math.Abs(Environment.TickCount)
                    ' InitConference tells the DIALTONE branch that the next dial tone belongs to
                    ' the external recording leg, and that branch moves the state to CallToExtern.
                    Me.Line.InternalRecordingState = T_Line.InternalRecordingStates.InitConference
                    If (Me.Call_Status.CallFeatures) And LINECALLFEATURE.SETUPCONF Then
                        SetupConference(Nr)
                    ElseIf (Me.Call_Status.CallFeatures) And LINECALLFEATURE.SETUPTRANSFER Then
                        TranferSetup(Nr)
                    End If
                ElseIf Me.Line.InternalRecordingState = T_Line.InternalRecordingStates.CallToExtern And Me.Line.Calls.Count < 2 Then
                    ' Once the external recording leg is active and the line has dropped to one
                    ' call, the remaining call is released and the recording stops.
                    If Me.Line.OutboundRecording Then
                        Me.Line.ReleaseCall("")
                    End If
                    Me.Line.SetRecordingState(I_CTI.RecordingStates.Stopped)
                Else
                    Logging.TraceInformation(" -----------> " & CType(Me.State, String))
                End If
            End If
            ' The state event is sent only when a line is attached, after the recording logic so
            ' listeners see the updated recording state.
            Me.Line.Send_CallStateChanged(Me)
        End If
        ' Every state notification marks the call, so the next UpdateState pass sends the one-time
        ' new-call announcement.
        Me.MarkForUpdate(UpdateModes.State)
    End Sub

#End Region

End Class
End Namespace
