' Drives one telephony line through the Windows TAPI line API behind I_CTI, with shared state that
' serves every line in the process. InitializeTAPI starts one TAPI session and two threads:
' MS_Start polls lineGetMessage into _MessageQueue, and CS_Start drains that queue through
' Handle_LINE_EVENT, then runs at most one queued command and from time to time purges finished
' calls. MakeCall, ReleaseCall, TakeCall and StartRecording only enqueue work, whereas hold,
' transfer, conference and swap act at once on the caller's thread. Calls sit in the shared
' ListOfAllCalls, keyed by call handle as text, and reach their T_Line in ListOfLines through its
' line handle.
Imports System.ComponentModel
Imports SyteTra.TK.TAPI.ECSTA
Imports System.Text.RegularExpressions

Namespace TK.TAPI
Public Class T_Line
    Implements I_CTI, IDisposable

    Public Event NewCall As I_CTI.NewCallEventHandler Implements I_CTI.NewCall
    Public Event IncommingACDCall As I_CTI.IncommingACDCallEventHandler Implements I_CTI.IncommingACDCall
    Public Event ActiveCallChanged As I_CTI.ActiveCallChangedEventHandler Implements I_CTI.ActiveCallChanged
    Public Event CallsInQueueChanged As I_CTI.CallsInQueueChangedEventHandler Implements I_CTI.CallsInQueueChanged
    Public Event CallStateChanged As I_CTI.CallStateChangedEventHandler Implements I_CTI.CallStateChanged
    Public Event CallInfoChanged As I_CTI.CallInfoChangedEventHandler Implements I_CTI.CallInfoChanged
    Public Event OnError As I_CTI.OnErrorEventHandler Implements I_CTI.OnError
    Public Event AddressChanged As I_CTI.AddressChangedEventHandler Implements I_CTI.AddressChanged
    Public Event ActiveLineChanged As I_CTI.ActiveLineChangedEventHandler Implements I_CTI.ActiveLineChanged

    ''' <summary>
    ''' Created lazily by the CTI_ContextMenu getter, which also fills it with the device selection
    ''' entry.
    ''' </summary>
    Private WithEvents _CTI_ContextMenu As ContextMenuStrip
    ''' <summary>
    ''' Cached active call; the ActiveCall getter drops it once its status is missing or IDLE and
    ''' then recomputes it through FindActiveCall.
    ''' </summary>
    Private _ActiveCall As T_CALL
    Private _TK_Setting As I_TKSetting
    ''' <summary>
    ''' Set by Handle_LINE_EVENT when a SetupConference LINE_REPLY arrives, using the number stored
    ''' with that request.
    ''' </summary>
    Friend NumberToDial As String
    ''' <summary>
    ''' Reset to 0 by FindActiveCall whenever this line has no listed calls left.
    ''' </summary>
    Friend ImmediateAddToConference As Integer
    Private WithEvents _AgentStatushandler As I_AgentStatus
    ''' <summary>
    ''' True only between a successful Open_Line and the next Close or ShutDown.
    ''' </summary>
    Private _IsLineOpen As Boolean = False

#Region "Public API"
    Public Property AgentStatusHandler As I_AgentStatus Implements I_CTI.AgentStatusHandler
        Get
            Return _AgentStatushandler
        End Get
        Set(value As I_AgentStatus)
            _AgentStatushandler = value
        End Set
    End Property

    Public ReadOnly Property LineName As String Implements I_CTI.LineName
        Get
            Return DevCaps.LineName
        End Get
    End Property

    ''' <summary>
    ''' Address of the first address reported by the device, or an empty string when Open found no
    ''' address.
    ''' </summary>
    Public ReadOnly Property LineAddressNumber As String Implements I_CTI.LineAddressNumber
        Get
            If AddressCaps IsNot Nothing Then
                Return AddressCaps.Address
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Each instance adds itself to the shared ListOfLines, which is how queued commands and TAPI
    ''' events find it by line handle; Dispose removes it again, so an instance that is never
    ''' disposed stays reachable there.
    ''' </summary>
    Public Sub New(ByVal TK_Setting As I_TKSetting)
        _TK_Setting = TK_Setting
        ListOfLines.Add(Me)
    End Sub

    ''' <summary>
    ''' Logs, as a warning, the canonical form that the cached PhoneNumberConverter produces for n.
    ''' </summary>
    Public Sub Test(ByVal n As String)
        Logging.TraceWarning("TEST:" & n & " --> " & Me.PhoneNumberConverter.GetCanonicalFromLine(n))
    End Sub

#Region "Call-Handling"
    ''' <summary>
    ''' Reading this property can change state: when the line has no calls, FindActiveCall resets
    ''' ImmediateAddToConference and sets the recording state to Stopped, which may raise
    ''' RecordingStateChanged.
    ''' </summary>
    Public ReadOnly Property ActiveCall As I_Call Implements I_CTI.ActiveCall
        Get
            'Durch einen CallBack kann bereits das Ende detektiert worden sein
            If _ActiveCall IsNot Nothing Then
                ' A call whose status object is gone or whose TAPI state is IDLE can no longer be
                ' the active call, so the cache is cleared and recomputed below.
                If _ActiveCall.Call_Status Is Nothing Then
                    _ActiveCall = Nothing
                Else
                    If _ActiveCall.Call_Status.CallState = Public_Enums.LINECALLSTATE.IDLE Then
                        _ActiveCall = Nothing
                    End If
                End If
            End If

            If _ActiveCall Is Nothing Then
                _ActiveCall = FindActiveCall()
            End If
            Return _ActiveCall
        End Get
    End Property

    ''' <summary>
    ''' LINECALLSTATE values are bit flags, so Status may combine several states; the first call in
    ''' list order whose state shares any bit with Status wins. For example, passing CONNECTED Or
    ''' ONHOLD returns whichever such call comes first. A Nothing list means this line's Calls,
    ''' which already leave out IDLE and BLOCKED calls.
    ''' </summary>
    Friend Function FindCallInState(ByVal Status As Public_Enums.LINECALLSTATE, ByVal List As List(Of I_Call)) As T_CALL
        If List Is Nothing Then List = Calls

        For Each aCall As T_CALL In List
            If aCall.Call_Status IsNot Nothing Then
                If (aCall.Call_Status.CallState And Status) <> 0 Then
                    Return aCall
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Picks the active call of this line. A single call is taken unless IDLE; with several, the
    ''' first CONNECTED call wins, then CONFERENCED, RINGBACK and OFFERING in that order. So a line
    ''' with one held and one offering call yields the offering call, while two held calls yield
    ''' Nothing. With no calls, per-line conference and recording state is reset.
    ''' </summary>
    Friend Function FindActiveCall() As T_CALL
        Dim theLIst As List(Of I_Call) = Calls
        If theLIst.Count = 1 Then
            If theLIst(0).State <> I_CTI.CallStates.IDLE Then
                Return theLIst(0)
            Else
                Return Nothing
            End If
        ElseIf theLIst.Count > 1 Then
            Dim aCall As T_CALL = FindCallInState(Public_Enums.LINECALLSTATE.CONNECTED, theLIst)
            If aCall Is Nothing Then
                aCall = FindCallInState(Public_Enums.LINECALLSTATE.CONFERENCED, theLIst)
            End If
            If aCall Is Nothing Then
                aCall = FindCallInState(Public_Enums.LINECALLSTATE.RINGBACK, theLIst)
            End If
            If aCall Is Nothing Then
                aCall = FindCallInState(Public_Enums.LINECALLSTATE.OFFERING, theLIst)
            End If
            Return aCall
        Else
            ' No call remains on this line, so state that spans calls is reset; SetRecordingState
            ' also clears the outbound recording fields.
            ImmediateAddToConference = 0
            SetRecordingState(I_CTI.RecordingStates.Stopped)
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' With a call, ActiveCallChanged is raised only when it differs from the cached one. With
    ''' Nothing, the active call is recomputed from the current calls and the event is raised every
    ''' time, even when the result is Nothing or unchanged.
    ''' </summary>
    Friend Sub SetActiveCall(ByVal _Call As T_CALL)
        If _Call IsNot Nothing Then
            If _ActiveCall IsNot Nothing Then
                If _ActiveCall IsNot _Call Then
                    _ActiveCall = _Call
                    Send_ActiveCallChanged(_ActiveCall)
                End If
            Else
                _ActiveCall = _Call
                Send_ActiveCallChanged(_ActiveCall)
            End If
        Else
            _ActiveCall = Nothing
            _ActiveCall = FindActiveCall()
            Send_ActiveCallChanged(_ActiveCall)
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the device status and, if the device has addresses, the status of address 0, which
    ''' DoMakeCall reads to decide whether a call can be placed. LineStateChanged is raised
    ''' synchronously after the device refresh but before the address refresh, so its handlers still
    ''' see the previous address status.
    ''' </summary>
    Friend Sub UpdateLineStates()
        Logging.TraceInformation(">>>> UpdateLineStates")
        DevStatus.Refresh(LineID)
        Logging.TraceInformation("DevStatus for: " & LineName & " : NumActiveCalls: " & DevStatus.NumActiveCalls & " LineFeatures: " & DevStatus.LineFeatures.ToString())
        Send_LineStateChanged()

        If DevCaps.NumAddresses > 0 Then
            AddressStatus.Refresh(LineID, 0)
            Logging.TraceInformation("AddressStatus: NumActiveCalls: " & AddressStatus.NumActiveCalls & " AddressFeatures: " & AddressStatus.AddressFeatures.ToString())
        End If
        Logging.TraceInformation("UpdateLineStates OK")
    End Sub

    ''' <summary>
    ''' Builds a new list on every read, so callers may keep it while the shared dictionary changes.
    ''' The dictionary lock is held during the scan so Call_Add and the cleanup removal cannot alter
    ''' it mid-enumeration; a call that throws is logged and skipped instead of aborting the list.
    ''' </summary>
    Public ReadOnly Property Calls As List(Of I_Call) Implements I_CTI.Calls
        Get
            Dim form As New List(Of I_Call)
            If ListOfAllCalls IsNot Nothing Then
                Try
                    SyncLock ListOfAllCalls
                        For Each _Call As T_CALL In ListOfAllCalls.Values
                            Try
                                If _Call.Call_Status Is Nothing Then Continue For

                                'Abfangen der 4-Sekunden Abweiser
                                If _Call.State = I_CTI.CallStates.BLOCKED Then
                                Else
                                    ' Only calls of this line that are not IDLE are returned;
                                    ' calls of other lines in the shared dictionary are left out.
                                    If _Call.LineId = LineID And _Call.State <> I_CTI.CallStates.IDLE Then form.Add(_Call)
                                End If
                            Catch ex As Exception
                                Logging.TraceError(ex)
                            End Try
                        Next
                    End SyncLock
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try
            Else
                Beep()
            End If

            Return form
        End Get
    End Property

    ''' <summary>
    ''' Looks the ID up in the shared dictionary without checking the line, so a call of another
    ''' line is returned too. CInt throws for text that is not a number, which the callers catch and
    ''' log; an unknown numeric ID yields Nothing.
    ''' </summary>
    Public ReadOnly Property Calls(ByVal CallID As String) As I_Call Implements I_CTI.Calls
        Get
            Return ListOfAllCalls(CInt(CallID))
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The getter creates and fills a menu on first use; a menu assigned through the setter skips
    ''' Initialize_ContextMenu and keeps whatever items it has.
    ''' </summary>
    Public Property CTI_ContextMenu As ContextMenuStrip Implements I_CTI.CTI_ContextMenu
        Get
            If _CTI_ContextMenu Is Nothing Then
                _CTI_ContextMenu = New ContextMenuStrip()
                Initialize_ContextMenu()
            End If
            Return _CTI_ContextMenu
        End Get
        Set(value As ContextMenuStrip)
            _CTI_ContextMenu = value
        End Set
    End Property

    ''' <summary>
    ''' Runs at once on the calling thread instead of going through the command queue. An empty
    ''' CallID means the active call; any exception, including one from an invalid ID, is logged and
    ''' swallowed.
    ''' </summary>
    Public Sub HoldCall(ByVal CallID As String) Implements I_CTI.HoldCall
        Try
            If CallID <> "" Then
                Dim theCall As T_CALL = Calls(CallID)
                If theCall IsNot Nothing Then theCall.HoldCall()
            Else
                If ActiveCall IsNot Nothing Then ActiveCall.HoldCall()
            End If

        Catch ex As Exception
            Logging.TraceError("Error in TakeCall ", ex)
        End Try

    End Sub

    ''' <summary>
    ''' lineClose is only called for a line handle above 0; either way the open flag is cleared and
    ''' LineStateChanged is raised. _LineID keeps its old value, so ListOfLines still finds this
    ''' line by it.
    ''' </summary>
    Public Function Close() As Exception Implements I_CTI.Close
        If LineID > 0 Then
            _IsLineOpen = False
            Dim lret As TAPI32.LINEERR = TAPI32.lineClose(LineID)
            Dim x As Exception = HelpFunctions.CheckError(lret, "LineClose")
            Send_LineStateChanged()
            Return x
        Else
            _IsLineOpen = False
            Send_LineStateChanged()
            Return Nothing
        End If
    End Function

    Public ReadOnly Property IsLineOpen As Boolean Implements I_CTI.IsLineOpen
        Get
            Return _IsLineOpen
        End Get
    End Property

    Private _LineID As Integer
    ''' <summary>
    ''' Delegates to the shared InitializeTAPI, so a second line reuses the session started by the
    ''' first.
    ''' </summary>
    Public Function Initialize() As Exception Implements I_CTI.Initialize
        Return InitializeTAPI()
    End Function

    ''' <summary>
    ''' Chooses the device to open from the stored settings and falls back step by step before
    ''' asking the user. The returned error only reflects Initialize; a failure inside
    ''' Open(DeviceID) or the selection dialog is not passed back.
    ''' </summary>
    Public Function Open() As Exception Implements I_CTI.Open
        Logging.TraceInformation("Line Open()")
        Dim theError As Exception = Initialize()
        Logging.TraceInformation("Line Open() : 1")
        If theError Is Nothing Then
            Dim LineName As String = ""
            ' The LineName and LineID pair from GetKey is used first; only when that name is empty
            ' is the pair read through GetLocalKey instead. Val turns a non-numeric stored ID into
            ' 0.
            LineName = Registry.GetKey("TAPI", "LineName", "", "")
            Dim DeviceId As Integer = Val(Registry.GetKey("TAPI", "LineID", 0, ""))
            If LineName = "" Then
                LineName = Registry.GetLocalKey("TAPI", "LineName", "")
                DeviceId = Val(Registry.GetLocalKey("TAPI", "LineID", 0))
            End If
            Logging.TraceInformation("Line Open() : 2")

            Dim selectedSevice As Line_DevCaps = Nothing
            If LineName <> "" Then
                ' First try: the stored device ID must still carry the stored line name, compared
                ' without regard to case.
                selectedSevice = FindDevice(DeviceId, LineName)
                Logging.TraceInformation("Line Open() : 3")

                'try is LineName=SearchString exist
                If selectedSevice Is Nothing Then
                    ' Second try: the stored name becomes a search string, matched exactly against
                    ' a device's first address or as a pattern against an address-less device's
                    ' line name.
                    selectedSevice = FindDevice(LineName, "")
                    Logging.TraceInformation("Line Open() : 4")

                    ' Third try: a device whose provider matches ECSTA and whose first address is
                    ' exactly PRIMARY or, having no address, whose line name matches PRIMARY.
                    If selectedSevice Is Nothing Then
                        'LineName did not worked out
                        'Try Default ECSTA
                        selectedSevice = FindDevice("PRIMARY", "ECSTA")
                        If selectedSevice Is Nothing Then
                            ' DevCaps still holds whatever this instance last loaded, and that is
                            ' what SaveDevice writes back to the settings before the dialog is
                            ' shown.
                            SaveDevice()
                        End If
                    End If
                    Logging.TraceInformation("Line Open() : 5")
                End If
            Else
                'no Line selected for the first time!
                'Try Default ECSTA
                If selectedSevice Is Nothing Then
                    Logging.TraceInformation("Line Open() : 6")
                    ' With nothing stored, the ECSTA default is the only automatic choice tried
                    ' before the dialog.
                    selectedSevice = FindDevice("PRIMARY", "ECSTA")
                    Logging.TraceInformation("Line Open() : 7")
                End If

            End If
            Logging.TraceInformation("Line Open() : 8")
            ' No device was found, so the user picks one; Show_DeviceSelection opens it and saves
            ' it only when opening succeeds.
            If selectedSevice Is Nothing Then
                Show_DeviceSelection()
            Else
                Logging.TraceInformation("Line Open() : 9")
                Open(selectedSevice.DeviceID)
            End If
        End If
        Logging.TraceInformation("Line Open() Done")
        Return theError
    End Function

    ''' <summary>
    ''' Loads the capabilities of DeviceID, checks that the device can carry voice calls, opens the
    ''' line, refreshes its status and announces it. Each step runs only when the previous one
    ''' returned Nothing, and the first error found is returned. The agent status handler, if set,
    ''' is refreshed twice after a 200 ms pause on the calling thread.
    ''' </summary>
    Public Function Open(ByVal DeviceID As Integer) As Exception Implements I_CTI.Open
        Logging.TraceInformation("Line Open(ByVal DeviceID As Integer)")
        Dim aError As Exception = Initialize()
        aError = DevCaps.Refresh(_LineApp, DeviceID)
        If aError Is Nothing Then
            DevCaps.AddressCaps = Nothing
            ' Only the first address is kept as AddressCaps; LineAddressNumber and
            ' UpdateLineStates both work on address 0.
            If DevCaps.AddressCaps.Count > 0 Then
                AddressCaps = DevCaps.AddressCaps(0)
            Else
                AddressCaps = Nothing
            End If

            'Device check
            aError = CheckDeviceForVoice()
            If aError Is Nothing Then
                aError = Open_Line()
                If aError Is Nothing Then
                    UpdateLineStates()

                    ' Raised without a call object right after opening, as a line-wide
                    ' notification.
                    Send_CallStateChanged(Nothing)

                    If _AgentStatushandler IsNot Nothing Then
                        Threading.Thread.Sleep(200)
                        _AgentStatushandler.RefreshStatus()
                        _AgentStatushandler.RefreshStatus()
                    End If
                End If
            End If
        End If
        Logging.TraceInformation("Line Open(ByVal DeviceID As Integer) Done")
        Return aError
    End Function

    ''' <summary>
    ''' Both arguments are regular-expression search strings handed to FindDevice. When no device
    ''' matches, a new exception is returned and nothing is opened; the error from Initialize is not
    ''' returned.
    ''' </summary>
    Public Function Open(ByVal LineName As String, ByVal ProviderInfo As String) As Exception Implements I_CTI.Open
        Dim aError As Exception = Initialize()
        Dim Device As Line_DevCaps = FindDevice(LineName, ProviderInfo)

        If Device IsNot Nothing Then
            Return Open(Device.DeviceID)
        Else
            Return New Exception("LineName: " & LineName & " ProviderInfo: " & ProviderInfo & " not found!")
        End If
    End Function

    ''' <summary>
    ''' Ends the shared TAPI session for every line. Setting _ShutDown makes both worker loops exit
    ''' at their next check, which for the message thread can take up to its 2000 ms wait; clearing
    ''' _IsInitialised lets a later Initialize start a fresh session. A repeated call does nothing
    ''' and returns Nothing.
    ''' </summary>
    Public Function ShutDown() As Exception Implements I_CTI.ShutDown
        Try
            If _ShutDown = False Then
                _IsLineOpen = False
                _IsInitialised = False
                Logging.TraceInformation("TAPI ShutDown")
                Dim aError As Exception = HelpFunctions.CheckError(TAPI32.lineShutdown(_LineApp), "lineShutdown")
                _ShutDown = True
                Return aError
            End If
        Catch ex As Exception
            Return ex
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Shows the device list modally; on OK an open line is closed first, the chosen device is
    ''' opened and, only if that succeeds, stored with SaveDevice so the next Open finds it.
    ''' </summary>
    Public Sub Show_DeviceSelection()
        Dim DeviceList As New Form_DeviceList()
        If DeviceList.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            If _LineID <> 0 Then Close()
            Dim theError As Exception = Open(DeviceList.SelectedID)
            If theError Is Nothing Then
                SaveDevice()
            End If
        End If
    End Sub

    Public ReadOnly Property IsInitialised() As Boolean Implements I_CTI.IsInitialised
        Get
            Return _IsInitialised
        End Get
    End Property

    ''' <summary>
    ''' With no active call, either the device-specific feature bit or the MAKECALL bit in the
    ''' device capabilities is enough; otherwise the active call decides.
    ''' </summary>
    Public ReadOnly Property IsMakeCallPossible As Boolean Implements I_CTI.IsMakeCallPossible
        Get
            If ActiveCall Is Nothing Then
                Return (DevCaps.LineFeatures And (Public_Enums.LINEFEATURE.DEVSPECIFICFEAT Or Public_Enums.LINEFEATURE.MAKECALL)) <> 0
            Else
                Return ActiveCall.IsMakeCallPossible
            End If
        End Get
    End Property

    Public ReadOnly Property IsReleaseCallPossible As Boolean Implements I_CTI.IsReleaseCallPossible
        Get
            If ActiveCall IsNot Nothing Then
                Return ActiveCall.IsReleaseCallPossible
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsReleaseCallPossible(CallID As String) As Boolean Implements I_CTI.IsReleaseCallPossible
        Get
            Dim theCall As I_Call = Calls(CallID)
            If theCall IsNot Nothing Then
                Return theCall.IsReleaseCallPossible
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only the first offering call of this line is asked; other offering calls are not considered.
    ''' </summary>
    Public ReadOnly Property IsTakeCallPossible As Boolean Implements I_CTI.IsTakeCallPossible
        Get
            Dim aCall As T_CALL = FindCallInState(Public_Enums.LINECALLSTATE.OFFERING, Nothing)
            If aCall IsNot Nothing Then
                Return aCall.IsTakeCallPossible
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Not part of I_CTI; checks the given call even when it belongs to another line, because
    ''' Calls(CallID) does not filter by line.
    ''' </summary>
    Public ReadOnly Property IsTakeCallPossible(CallID As String) As Boolean
        Get
            Dim theCall As I_Call = Calls(CallID)
            If theCall IsNot Nothing Then
                Return theCall.IsTakeCallPossible
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' This and the four checks below all defer to the active call and report False when there is
    ''' none.
    ''' </summary>
    Public ReadOnly Property IsTransferCallPossible As Boolean Implements I_CTI.IsTransferCallPossible
        Get
            If ActiveCall Is Nothing Then
                Return False
            Else
                Return ActiveCall.IsTransferCallPossible
            End If
        End Get
    End Property
    Public ReadOnly Property IsConferenceCallPossible As Boolean Implements I_CTI.IsConferenceCallPossible
        Get
            If ActiveCall Is Nothing Then
                Return False
            Else
                Return ActiveCall.IsConferenceCallPossible
            End If
        End Get
    End Property
    Public ReadOnly Property IsHoldPossible As Boolean Implements I_CTI.IsHoldPossible
        Get
            If ActiveCall Is Nothing Then
                Return False
            Else
                Return ActiveCall.IsHoldPossible
            End If
        End Get
    End Property
    Public ReadOnly Property IsSwapHoldPossible As Boolean Implements I_CTI.IsSwapHoldPossible
        Get
            If ActiveCall Is Nothing Then
                Return False
            Else
                Return ActiveCall.IsSwapHoldPossible
            End If
        End Get
    End Property
    Public ReadOnly Property IsUnHoldPossible As Boolean Implements I_CTI.IsUnHoldPossible
        Get
            If ActiveCall Is Nothing Then
                Return False
            Else
                Return ActiveCall.IsUnHoldPossible
            End If
        End Get
    End Property


    Public Event LineStateChanged As I_CTI.LineStateChangedEventHandler Implements I_CTI.LineStateChanged

    ''' <summary>
    ''' Serialises the lineMakeCall call itself across threads.
    ''' </summary>
    Private MK_Lock As New Object
    ''' <summary>
    ''' One call-parameter object per line, reused for each call; its media mode and calling party
    ''' are overwritten before every lineMakeCall.
    ''' </summary>
    Private CallParams As New Line_CallParams()
    ''' <summary>
    ''' Only queues a MakeCallMessage; the call is placed later on the callback thread by
    ''' DoMakeCall, so nothing is reported back to the caller and errors reach only the log.
    ''' </summary>
    Public Sub MakeCall(ByVal PhoneNumber As String, ByVal ProjektCode As String, ByVal CallingNumber As String, Optional ByVal IgnoreTK_Settings As Boolean = False, Optional ByVal StartVoiceRecording As Boolean = False, Optional ByVal RecordingSuffix As String = "") Implements I_CTI.MakeCall
        If _CommandQueue IsNot Nothing Then _CommandQueue.Enqueue(New MakeCallMessage(LineID, PhoneNumber, ProjektCode, CallingNumber, IgnoreTK_Settings, StartVoiceRecording, RecordingSuffix))
    End Sub
    ''' <summary>
    ''' Runs on the callback thread. The number is converted with the line's settings unless
    ''' IgnoreTK_Settings is set, and an empty result places no call. When the address or the line
    ''' reports the MAKECALL feature a new call is dialled; otherwise the active call, if its
    ''' features include SETUPTRANSFER, receives the number through TranferSetup.
    ''' </summary>
    Private Sub DoMakeCall(ByVal PhoneNumber As String, ByVal ProjektCode As String, ByVal CallingNumber As String, ByVal IgnoreTK_Settings As Boolean, ByVal StartVoiceRecording As Boolean, ByVal RecordingSuffix As String)
        Try
            Dim N As String = ""
            If IgnoreTK_Settings = False Then
                ' A fresh converter is built per call from the current settings, separate from the
                ' cached PhoneNumberConverter.
                Dim Converter As New PhoneNumberConverter(PhoneNumber, ProjektCode, TK_Settings)
                N = Converter.NumberToCall
            Else
                N = PhoneNumber
            End If

            ' The number actually passed to lineMakeCall; it differs from N only for outbound
            ' recording.
            Dim RecorderSuffixNumber As String = N

            If N <> "" Then
                If _IsInitialised = True Then
                    UpdateLineStates()
                    If (AddressStatus.AddressFeatures And Public_Enums.LINEADDRFEATURE.MAKECALL) <> 0 Or (DevStatus.LineFeatures And Public_Enums.LINEFEATURE.MAKECALL) <> 0 Then
                        ' Outbound recording dials the recording suffix and keeps the real target
                        ' for later. For example, with N = 5551234 and RecordingSuffix = 99,
                        ' lineMakeCall dials 99, RecordingToExternalNumber becomes 5551234 and the
                        ' internal step becomes CallToServer.
                        If StartVoiceRecording Then
                            OutboundRecording = True
                            RecordingToExternalNumber = N
                            RecorderSuffixNumber = RecordingSuffix
                            InternalRecordingState = InternalRecordingStates.CallToServer
                            SetRecordingState(I_CTI.RecordingStates.Init)
                            Logging.TraceInformation("MakeCall with OutboundRecording to: " & RecorderSuffixNumber & " - External: " & RecordingToExternalNumber)

                        End If


                        CallParams.MediaMode = TAPI32.LINEMEDIAMODE.INTERACTIVEVOICE
                        CallParams.CallingParty = CallingNumber
                        SyncLock MK_Lock
                            Dim theCallID As Integer
                            Dim lreturn As TAPI32.LINEERR = TAPI32.lineMakeCall(_LineID, theCallID, RecorderSuffixNumber, 0, CallParams.LineCallParams)
                            ' For an asynchronous TAPI function a positive return value is the
                            ' request ID that the later LINE_REPLY carries in Parameter1, and a
                            ' negative value is an error. Handle_LINE_EVENT fetches the
                            ' AsyncMessage by that ID and, for the MakeCall reason, registers the
                            ' new call with Call_Add.
                            If lreturn > 0 Then
                                Dim AMessage As New AsyncMessage(lreturn, LineID, lreturn, AsyncMessage.Reasons.MakeCall, "")
                            End If
                            Dim X As Exception = HelpFunctions.CheckError(lreturn, "MakeCall", TraceLevel.Error)
                        End SyncLock
                        ' These pauses run on the callback thread, so they delay the next queued
                        ' command and the handling of incoming TAPI messages by the same time.
                        Threading.Thread.Sleep(300)
                    Else
                        ' Fallback when the line cannot make a new call: the active call is asked
                        ' to set up a transfer instead.
                        Dim theCall As T_CALL = ActiveCall
                        If theCall IsNot Nothing Then
                            If (theCall.Call_Status.CallFeatures And Public_Enums.LINECALLFEATURE.SETUPTRANSFER) <> 0 Then
                                theCall.TranferSetup(N)
                            End If
                            Threading.Thread.Sleep(500)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub

    Public ReadOnly Property MakeCallImageLarge As Image Implements I_CTI.MakeCallImageLarge
        Get
            Return My.Resources.Icon_32x32_anrufen
        End Get
    End Property

    Public ReadOnly Property MakeCallImageSmall As Image Implements I_CTI.MakeCallImageSmall
        Get
            Return My.Resources.icon_16x16_anrufen
        End Get
    End Property

    ''' <summary>
    ''' Queued like MakeCall; DoReleaseCall runs later on the callback thread.
    ''' </summary>
    Public Sub ReleaseCall(ByVal CallID As String) Implements I_CTI.ReleaseCall
        If _CommandQueue IsNot Nothing Then _CommandQueue.Enqueue(New ReleaseCall(LineID, CallID))
    End Sub
    ''' <summary>
    ''' An empty CallID means the active call. With no active call, SetActiveCall(Nothing)
    ''' recomputes it and raises ActiveCallChanged, so listeners still get an event although nothing
    ''' was dropped.
    ''' </summary>
    Public Sub DoReleaseCall(ByVal CallID As String)
        Try
            If CallID <> "" Then
                Dim theCall As I_Call = Calls(CallID)
                If theCall IsNot Nothing Then theCall.ReleaseCall()
            Else
                If ActiveCall IsNot Nothing Then
                    ActiveCall.ReleaseCall()
                Else
                    SetActiveCall(Nothing)
                End If
            End If
        Catch ex As Exception
            Logging.TraceError("Error in ReleaseCall ", ex)
        End Try

    End Sub

    Public Sub TakeCall(ByVal CallID As String) Implements I_CTI.TakeCall
        If _CommandQueue IsNot Nothing Then _CommandQueue.Enqueue(New TakeCall(LineID, CallID))
    End Sub

    ''' <summary>
    ''' With a CallID, an offering call is answered and a held call is resumed; any other state does
    ''' nothing. Without one, the first offering call of this line is answered, else the first held
    ''' call is resumed.
    ''' </summary>
    Public Sub DoTakeCall(ByVal CallID As String)
        Try
            If CallID <> "" Then
                Dim theCall As T_CALL = Calls(CallID)
                If theCall IsNot Nothing Then
                    If theCall.State = I_CTI.CallStates.OFFERING Then
                        theCall.TakeCall()
                    ElseIf theCall.State = I_CTI.CallStates.HELD Then
                        theCall.UnHold()
                    End If
                End If
            Else
                Dim P As T_CALL
                P = FindCallInState(Public_Enums.LINECALLSTATE.OFFERING, Nothing)
                If P IsNot Nothing Then
                    P.TakeCall()
                Else
                    P = FindCallInState(Public_Enums.LINECALLSTATE.ONHOLD, Nothing)
                    If P IsNot Nothing Then
                        Logging.TraceInformation("Unhold Posible")
                        P.UnHold()
                    End If
                End If

            End If
        Catch ex As Exception
            Logging.TraceError("Error in TakeCall ", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Runs immediately on the calling thread; CallID2 is passed unchanged to the call, which
    ''' decides how to use it. Errors are logged, not returned, as in SwapHold and TransferCall
    ''' below.
    ''' </summary>
    Public Sub ConferenceCall(ByVal CallID As String, ByVal CallID2 As String) Implements I_CTI.ConferenceCall
        Try
            If CallID <> "" Then
                Dim theCall As T_CALL = Calls(CallID)
                If theCall IsNot Nothing Then
                    theCall.Conference(CallID2)
                End If
            Else
                If ActiveCall IsNot Nothing Then ActiveCall.Conference(CallID2)
            End If
        Catch ex As Exception
            Logging.TraceError("Error in TakeCall ", ex)
        End Try

    End Sub

    Public Sub SwapHold(CallID As String, CallID2 As String) Implements I_CTI.SwapHold
        Try
            If CallID <> "" Then
                Dim theCall As T_CALL = Calls(CallID)
                If theCall IsNot Nothing Then
                    theCall.SwapHold(CallID2)
                End If
            Else
                If ActiveCall IsNot Nothing Then ActiveCall.SwapHold(CallID2)
            End If
        Catch ex As Exception
            Logging.TraceError("Error in TakeCall ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both IDs default to empty; an empty CallID means the active call.
    ''' </summary>
    Public Sub TransferCall(Optional ByVal CallID As String = "", Optional ByVal CallID2 As String = "") Implements I_CTI.TransferCall
        Try
            If CallID <> "" Then
                Dim theCall As T_CALL = Calls(CallID)
                If theCall IsNot Nothing Then
                    theCall.Transfer(CallID2)
                End If
            Else
                If ActiveCall IsNot Nothing Then ActiveCall.Transfer(CallID2)
            End If
        Catch ex As Exception
            Logging.TraceError("Error in TakeCall ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Without an ID, the first held call of this line is resumed; the warning is logged when none
    ''' is held.
    ''' </summary>
    Public Sub UnHoldCall(ByVal CallId As String) Implements I_CTI.UnHoldCall
        Try
            If CallId <> "" Then
                Dim theCall As T_CALL = Calls(CallId)
                If theCall IsNot Nothing Then theCall.UnHold()
            Else
                Dim theCall As T_CALL = FindCallInState(Public_Enums.LINECALLSTATE.ONHOLD, Nothing)
                If theCall IsNot Nothing Then
                    theCall.UnHold()
                Else
                    Logging.TraceWarning("no active call")
                End If
            End If
        Catch ex As Exception
            Logging.TraceError("Error in TakeCall ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Queued; DoStartRecording later asks whichever call is active at that moment, which may
    ''' differ from the one active when this was called.
    ''' </summary>
    Public Sub StartRecording(ByVal RecorderSuffix As String) Implements I_CTI.StartRecording
        If _CommandQueue IsNot Nothing Then _CommandQueue.Enqueue(New StartRecordingMessage(LineID, RecorderSuffix))
    End Sub
    Public Sub DoStartRecording(ByVal RecorderSuffix As String)
        Try
            If ActiveCall IsNot Nothing Then
                ActiveCall.StartRecording(RecorderSuffix)
            Else
                Logging.TraceInformation("No Active for StartRecording")
            End If
        Catch ex As Exception
            Logging.TraceError("Error in StartRecording ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The setter also pushes the value into the converter, creating it through
    ''' PhoneNumberConverter if it does not exist yet.
    ''' </summary>
    Public Property TK_Settings As I_TKSetting Implements I_CTI.TK_Settings
        Get
            Return _TK_Setting
        End Get
        Set(ByVal value As I_TKSetting)
            _TK_Setting = value
            PhoneNumberConverter.TK_Setting = value
        End Set
    End Property


    Private _PhoneNumberConverter As PhoneNumberConverter
    ''' <summary>
    ''' Created lazily with the settings present at first use; later settings reach it only through
    ''' the TK_Settings setter.
    ''' </summary>
    Public ReadOnly Property PhoneNumberConverter As PhoneNumberConverter
        Get
            If _PhoneNumberConverter Is Nothing Then
                _PhoneNumberConverter = New PhoneNumberConverter(TK_Settings)
            End If
            Return _PhoneNumberConverter
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Clears the menu and adds the single entry that opens the device selection dialog; a failure
    ''' is only logged.
    ''' </summary>
    Private Sub Initialize_ContextMenu()
        Try
            _CTI_ContextMenu.Items.Clear()
            Settings_MenuItem = New ToolStripMenuItem("TAPI-Leitung auswählen", Nothing, AddressOf Settings_Click)
            _CTI_ContextMenu.Items.Add(Settings_MenuItem)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    Private Sub Settings_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Show_DeviceSelection()
    End Sub

    Private Settings_MenuItem As ToolStripMenuItem
#Region "Events"
    ''' <summary>
    ''' These helpers let T_CALL and the shared handlers raise this line's events. RaiseEvent runs
    ''' handlers synchronously, so for events caused by TAPI messages the handlers run on the
    ''' callback thread.
    ''' </summary>
    Friend Sub Send_ActiveCallChanged(ByVal aCall As T_CALL)
        RaiseEvent ActiveCallChanged(Me, aCall)
    End Sub
    Friend Sub Send_CallStateChanged(ByVal aCall As T_CALL)
        RaiseEvent CallStateChanged(Me, aCall)
    End Sub
    Friend Sub Send_CallInfoChanged(ByVal aCall As T_CALL)
        RaiseEvent CallInfoChanged(Me, aCall)
    End Sub
    Friend Sub Send_IncommingACDCall(ByVal aCall As T_CALL)
        RaiseEvent IncommingACDCall(Me, aCall)
    End Sub
    Friend Sub Send_NewCall(ByVal aCall As T_CALL)
        RaiseEvent NewCall(Me, aCall)
    End Sub

    Friend Sub Send_LineStateChanged()
        RaiseEvent LineStateChanged(Me)
    End Sub
#End Region


    Public ReadOnly Property IsStartRecordingPossible As Boolean Implements I_CTI.IsStartRecordingPossible
        Get

        End Get
    End Property

    Public Event RecordingStateChanged As I_CTI.RecordingStateChangedEventHandler Implements I_CTI.RecordingStateChanged

    Private _RecordingState As I_CTI.RecordingStates
    Public ReadOnly Property RecordingState As I_CTI.RecordingStates Implements I_CTI.RecordingState
        Get
            Return _RecordingState
        End Get
    End Property
    Private _InternalRecordingState As InternalRecordingStates
    ''' <summary>
    ''' Steps of outbound recording; in this class DoMakeCall enters CallToServer and
    ''' SetRecordingState(Stopped) returns to No, while the other steps are not set here.
    ''' </summary>
    Public Enum InternalRecordingStates
        [No] = 0
        CallToServer
        InitConference
        CallToExtern
        RingExtern
        Started
    End Enum
    Public Property InternalRecordingState As InternalRecordingStates
        Get
            Return _InternalRecordingState
        End Get
        Set(value As InternalRecordingStates)
            If _InternalRecordingState <> value Then
                Logging.TraceInformation("Set InternalRecordingState = " & value)
                _InternalRecordingState = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Acts only on a real change. Stopped also clears the outbound flag, the external number and
    ''' the internal step, so the next recording starts from No.
    ''' </summary>
    Friend Sub SetRecordingState(ByVal RecordingState As I_CTI.RecordingStates)
        If _RecordingState <> RecordingState Then
            _RecordingState = RecordingState
            If RecordingState = I_CTI.RecordingStates.Stopped Then
                OutboundRecording = False
                RecordingToExternalNumber = ""
                InternalRecordingState = InternalRecordingStates.No
            End If
            RaiseEvent RecordingStateChanged(Me, RecordingState)
        End If
    End Sub

    Private _RecordingNumber As String = ""
    Public Property RecordingNumber As String Implements SyteTra.TK.I_CTI.RecordingNumber
        Get
            Return _RecordingNumber
        End Get
        Set(ByVal value As String)
            _RecordingNumber = value
        End Set
    End Property

    Private _RecordingToExternalNumber As String = ""
    ''' <summary>
    ''' Real target number kept while an outbound recording dials the recording suffix first;
    ''' cleared when recording stops.
    ''' </summary>
    Public Property RecordingToExternalNumber As String
        Get
            Return _RecordingToExternalNumber
        End Get
        Set(value As String)
            _RecordingToExternalNumber = value
        End Set
    End Property

    Private _OutboundRecording As Boolean
    Public Property OutboundRecording As Boolean
        Get
            Return _OutboundRecording
        End Get
        Set(value As Boolean)
            _OutboundRecording = value
        End Set
    End Property

    Private _RecordingCallId As String = ""
    Public Property RecordingCallId As String
        Get
            Return _RecordingCallId
        End Get
        Set(value As String)
            _RecordingCallId = value
        End Set
    End Property

#Region "forwarding"

    Public Sub Redirect(ByVal CallID As String, ByVal DestinationNumber As String) Implements I_CTI.Redirect

    End Sub

    Public ReadOnly Property IsRedirectPossible(ByVal CallID As String) As Boolean Implements I_CTI.IsRedirectPossible
        Get
            Return False
        End Get
    End Property

    Public Sub CancelForward() Implements I_CTI.CancelForward
    End Sub

    Public Sub Forward(ByVal Destination As String, ByVal ForwardMode As I_CTI.ForwardingModes) Implements I_CTI.Forward
    End Sub

    Public Sub Dial(ByVal CallID As String, ByVal Destination As String) Implements I_CTI.Dial
    End Sub


#End Region


#Region "LineOpen"
    ''' <summary>
    ''' Line handle filled by LineOpen; 0 until a line has been opened, and kept after Close.
    ''' </summary>
    Public ReadOnly Property LineID As Integer
        Get
            Return _LineID
        End Get
    End Property

    ''' <summary>
    ''' Lower and upper bound for API version negotiation; being equal, they accept exactly one
    ''' version.
    ''' </summary>
    Public Const TAPI_VERSION_LOW As Integer = 131072
    Public Const TAPI_VERSION_HIGH As Integer = 131072

    ''' <summary>
    ''' Device ID of the loaded capabilities, which Open_Line negotiates with and opens.
    ''' </summary>
    Public ReadOnly Property DeviceId As Integer
        Get
            Return DevCaps.DeviceID
        End Get
    End Property


    ''' <summary>
    ''' TAPI needs dwTotalSize set to the buffer size before the call; the raw buffer is logged as
    ''' returned.
    ''' </summary>
    Private Function mLineGetAddressCaps(ByRef mLineAddressCaps As TAPI32.LINEADDRESSCAPS, ByRef DeviceId As Integer, ByRef AddressId As Integer, ByRef APIVersion As Integer, ByRef dwExtVersion As Integer) As Integer
        mLineAddressCaps.dwTotalSize = 2228
        Dim lReturn As Integer = TAPI32.lineGetAddressCaps(_LineApp, DeviceId, AddressId, APIVersion, 0, mLineAddressCaps)
        Logging.TraceInformation(mLineAddressCaps.Buffer)
        Return lReturn
    End Function


    ''' <summary>
    ''' Checked in order, so only the first missing capability is reported: voice bearer mode, then
    ''' the MAKECALL line feature, then the media mode bit tested with mask 4.
    ''' </summary>
    Private Function CheckDeviceForVoice() As Exception
        If (DevCaps.BearerModes And TAPI32.LINEBEARERMODE.VOICE) = 0 Then
            Return New Exception("Das ausgewählte Gerät unterstüzt keine Sprache!")
        End If
        If (DevCaps.LineFeatures And Public_Enums.LINEFEATURE.MAKECALL) = 0 Then
            Return New Exception("Das ausgewählte Gerät unterstüzt keinen Rufaufbau!")
        End If
        If (DevCaps.MediaModes And 4) = 0 Then
            Return New Exception("Das ausgewählte Gerät unterstüzt kein INTERACTIVEVOICE!")
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Negotiates the API and extension versions, opens the line into _LineID and sets the _IsECSTA
    ''' flag. Each result passes through CheckError, but theError is overwritten each time, so only
    ''' the LineOpen result decides the return value and the open flag.
    ''' </summary>
    Private Function Open_Line() As Exception
        Dim theError As Exception = Nothing
        Dim APIVersion As Integer = TAPI_VERSION_HIGH
        Dim LineCallParams As New TAPI32.LINECALLPARAMS

        LineCallParams.dwMediaMode = TAPI32.LINEMEDIAMODE.INTERACTIVEVOICE
        Dim lExtensionID As New TAPI32.LINEEXTENSIONID
        Dim ExtVersion As Integer
        Dim lReturn As TAPI32.LINEERR = TAPI32.lineNegotiateAPIVersion(_LineApp, DeviceId, TAPI_VERSION_LOW, TAPI_VERSION_HIGH, APIVersion, lExtensionID)
        theError = HelpFunctions.CheckError(lReturn, "NegotiateAPIVersion")

        lReturn = TAPI32.lineNegotiateExtVersion(_LineApp, DeviceId, TAPI_VERSION_HIGH, 0, -1, ExtVersion)
        theError = HelpFunctions.CheckError(lReturn, "lineNegotiateExtVersion")
        lReturn = TAPI32.LineOpen(_LineApp, DeviceId, _LineID, APIVersion, ExtVersion, 0, _
                                  6, TAPI32.LINEMEDIAMODE.INTERACTIVEVOICE, LineCallParams)
        theError = HelpFunctions.CheckError(lReturn, "LineOpen", TraceLevel.Error)
        ' The flag is set only when the negotiated extension ID equals this one fixed four-part
        ' value.
        If lExtensionID.dwExtensionID0 = 394786960 And lExtensionID.dwExtensionID1 = 736760276 And lExtensionID.dwExtensionID2 = -1629159200 And lExtensionID.dwExtensionID3 = 690305481 Then
            _IsECSTA = True
        Else
            _IsECSTA = False
        End If

        If theError Is Nothing Then
            _IsLineOpen = True
            Logging.TraceInformation("Line opend:  LineApp," & _LineApp & " DeviceId: " & DeviceId & " LineID: " & _LineID)
        Else
            _IsLineOpen = False
        End If
        Return theError
    End Function

    Private Sub CreateCallParams(ByRef mCallParams As TAPI32.LINECALLPARAMS, ByRef DisplayableAddress As String)
        mCallParams.dwTotalSize = 2228
        mCallParams.dwBearerMode = TAPI32.LINEBEARERMODE.VOICE
        mCallParams.dwMediaMode = TAPI32.LINEMEDIAMODE.INTERACTIVEVOICE
        mCallParams.dwAddressMode = TAPI32.LINEADDRESSMODE.ADDRESSID
        mCallParams.dwDisplayableAddressOffset = 244
        mCallParams.dwDisplayableAddressSize = Len(DisplayableAddress) - 1
        Try

            Dim arr As Object = Array.CreateInstance(GetType(Char), 2048)
            mCallParams.Buffer = arr
            Dim SerialNumber As Char() = DisplayableAddress.ToCharArray
            Dim Test As String
            For i As Integer = 0 To 40
                mCallParams.Buffer(i) = Chr(0)
            Next
            For i As Integer = 0 To mCallParams.dwDisplayableAddressSize - 1
                mCallParams.Buffer(i + 64) = SerialNumber(i)
            Next
            Test = HelpFunctions.ExractString(mCallParams.dwDisplayableAddressOffset, mCallParams.dwDisplayableAddressSize, mCallParams.Buffer, 180)
            Beep()

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Device count reported by lineInitializeEx and raised by LINE_CREATE messages; shared by
    ''' every line.
    ''' </summary>
    Public ReadOnly Property CountOfDevice As Integer
        Get
            Return _CountOfDevice
        End Get
    End Property

    ''' <summary>
    ''' Stores the loaded device name and ID under the TAPI key that Open reads first.
    ''' </summary>
    Public Sub SaveDevice()
        Registry.SetKey("TAPI", "LineName", DevCaps.LineName, "")
        Registry.SetKey("TAPI", "LineID", DevCaps.DeviceID, "")
    End Sub

#End Region

#Region "StaticCallBack"

    ''' <summary>
    ''' Per-line TAPI data: DevCaps and AddressCaps are loaded by Open, DevStatus and AddressStatus
    ''' by UpdateLineStates.
    ''' </summary>
    Public DevCaps As New Line_DevCaps
    Friend DevStatus As New Line_DevStatus()
    Friend AddressStatus As New Line_AdressStatus
    Friend AddressCaps As Line_AddressCaps
    Friend _IsECSTA As Boolean = False
    Private Shared _CallbackDelegate As TAPI32.lineCallbackFuncDelegate
    ''' <summary>
    ''' Shared TAPI application handle from lineInitializeEx, used by every line and every device
    ''' query.
    ''' </summary>
    Friend Shared _LineApp As Integer
    Friend Shared _CountOfDevice As Integer
    ''' <summary>
    ''' Ticking is True while the callback thread runs a pass and is used by BlockTicking; TickNb
    ''' counts passes since the last handled message or command.
    ''' </summary>
    Private Shared Ticking As Boolean
    Private Shared Requesting As Boolean
    Private Shared TickNb As Integer
    ''' <summary>
    ''' Lazy cache behind Devices; ResetDevices and Dispose clear it.
    ''' </summary>
    Private Shared _Devices As Dictionary(Of Integer, Line_DevCaps)
    Private Shared _InstanceID As Integer
    ''' <summary>
    ''' Every call of every line, keyed by call handle as decimal text; writers and the Calls
    ''' property lock this dictionary.
    ''' </summary>
    Private Shared _ListOfAllCalls As New Dictionary(Of String, T_CALL)
    ''' <summary>
    ''' Every constructed T_Line until it is disposed.
    ''' </summary>
    Private Shared _ListOfLines As New List(Of T_Line)

    ''' <summary>
    ''' _IsInitialised and _DoInitialising keep InitializeTAPI from starting a second session;
    ''' _ShutDown stops both worker loops once True.
    ''' </summary>
    Private Shared _IsInitialised As Boolean = False
    Private Shared _DoInitialising As Boolean = False
    Private Shared _ShutDown As Boolean = False
    Public Shared CallDisposeTime As Integer = 1000

    Public Shared ReadOnly Property ListOfAllCalls As Dictionary(Of String, T_CALL)
        Get
            Return _ListOfAllCalls
        End Get
    End Property

    ''' <summary>
    ''' Converts the integer handle to its text key; an unknown handle returns Nothing instead of
    ''' throwing.
    ''' </summary>
    Public Shared ReadOnly Property ListOfAllCalls(ByVal CallId As Integer) As T_CALL
        Get
            If _ListOfAllCalls.ContainsKey(CallId.ToString) Then
                Return _ListOfAllCalls(CallId.ToString)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Shared ReadOnly Property ListOfLines As List(Of T_Line)
        Get
            Return _ListOfLines
        End Get
    End Property

    ''' <summary>
    ''' Linear search by line handle; lines not yet opened have handle 0, so asking for 0 returns
    ''' the first of them.
    ''' </summary>
    Public Shared ReadOnly Property ListOfLines(ByVal LineId As Integer) As T_Line
        Get
            For Each aLine As T_Line In _ListOfLines
                If aLine._LineID = LineId Then
                    Return aLine
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the existing call or creates one bound to the given line; when no line has that
    ''' handle, nothing is created and Nothing is returned. The add runs under the dictionary lock;
    ''' a concurrent add of the same key throws there and is only logged. LineStateChanged is raised
    ''' only for a new call.
    ''' </summary>
    Friend Shared Function Call_Add(CallId As Integer, ByVal LineId As Integer) As T_CALL
        Dim theline As T_Line = ListOfLines(LineId)
        If theline IsNot Nothing Then
            Dim theCall As T_CALL = ListOfAllCalls(CallId)
            If theCall Is Nothing Then
                theCall = New T_CALL(theline, CallId, LineId)
                Try
                    SyncLock ListOfAllCalls
                        ListOfAllCalls.Add(CallId.ToString, theCall)
                    End SyncLock
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try

                theline.Send_LineStateChanged()
                Logging.TraceInformation("Call Added LineID:" & LineId & " CallId: " & CallId & " - Number of all Calls: " & ListOfAllCalls.Count)
            End If
            Return theCall
        Else
            Logging.TraceInformation("No matching LineiD: " & LineId)
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Used when a call message arrives for an unknown handle. The call is built from its handle
    ''' alone and attached to the line whose handle equals the call's LineId, if one exists; without
    ''' a line it is still stored.
    ''' </summary>
    Friend Shared Function Call_Add(ByVal CallId As Integer) As T_CALL
        Dim theCall As T_CALL = ListOfAllCalls(CallId)
        If theCall Is Nothing Then
            theCall = New T_CALL(CallId)
            Dim theLine As T_Line = ListOfLines(theCall.LineId)
            If theLine IsNot Nothing Then
                theCall.Line = theLine
            End If
            Try
                SyncLock ListOfAllCalls
                    ListOfAllCalls.Add(CallId.ToString, theCall)
                End SyncLock
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try

        End If
        Return theCall
    End Function

    ''' <summary>
    ''' Commands from the public methods, consumed only by CS_Start; the synchronized wrapper makes
    ''' each Enqueue and Dequeue thread-safe.
    ''' </summary>
    Friend Shared _CommandQueue As Queue = Queue.Synchronized(New Queue)

    ''' <summary>
    ''' Starts the shared TAPI session once. On success it fills the application handle, instance
    ''' and device count, clears _ShutDown so the worker loops can run, and starts the message and
    ''' callback threads. A failed start leaves _IsInitialised False, so the next Open tries again.
    ''' </summary>
    Public Shared Function InitializeTAPI() As Exception
        Dim aError As Exception = Nothing
        If _IsInitialised = False And _DoInitialising = False Then
            _DoInitialising = True

            Try
                Dim RequestetAPIVersion As Integer = T_Line.TAPI_VERSION_HIGH
                Dim mLineInitializeExParams As New TAPI32.LINEINITIALIZEEXPARAMS

                ' With the event option TAPI delivers messages through lineGetMessage, which
                ' MS_Start polls, rather than through a callback function.
                mLineInitializeExParams.dwOptions = TAPI32.LINEINITIALIZEEXOPTION.LINEINITIALIZEEXOPTION_USEEVENT
                mLineInitializeExParams.dwTotalSize = 2048
                Dim lReturn As TAPI32.LINEERR = TAPI32.lineInitializeEx(_LineApp, _InstanceID, Nothing, My.Application.Info.AssemblyName, _CountOfDevice, RequestetAPIVersion, mLineInitializeExParams)
                aError = HelpFunctions.CheckError(lReturn, "InitializeTAPI", TraceLevel.Error)
                If aError Is Nothing Then
                    _IsInitialised = True
                    _ShutDown = False
                    MW = New Threading.Thread(AddressOf MS_Start)
                    MW.Name = "TAPI Message Handler"
                    MW.Start()
                    CW = New Threading.Thread(AddressOf CS_Start)
                    CW.Name = "TAPI Callback Handler"
                    CW.Start()

                Else
                    _IsInitialised = False
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
                aError = ex
            End Try
            _DoInitialising = False
        End If
        Return aError
    End Function
    Private Shared MW As Threading.Thread
    Private Shared CW As Threading.Thread
    ''' <summary>
    ''' Queries every device anew on each call, unlike the cached Devices.
    ''' </summary>
    Public Shared Function GetDevices() As List(Of Line_DevCaps)
        Dim s As New List(Of Line_DevCaps)
        For i As Integer = 0 To _CountOfDevice - 1
            Dim LineInfo As New Line_DevCaps()
            LineInfo.Refresh(_LineApp, i)
            s.Add(LineInfo)
        Next
        Return s
    End Function
    ''' <summary>
    ''' Only address 0 is queried, and only when the bearer modes share a bit with mask 3 and the
    ''' address mode is above 0; otherwise an empty object is returned.
    ''' </summary>
    Public Shared Function GetAddressCaps(ByVal device As Line_DevCaps) As Line_AddressCaps
        Dim LineInfo As New Line_AddressCaps()
        If (device.BearerModes And 3) <> 0 Then
            If device.AddressMode > 0 Then
                LineInfo.Refresh(_LineApp, device.DeviceID, 0)
            End If
        End If
        Return LineInfo
    End Function

    ''' <summary>
    ''' Single shared buffer reused by every lineGetMessage; its fields are copied into a
    ''' TapiMessage before the next poll overwrites them.
    ''' </summary>
    Private Shared _LineMessage As New TAPI32.LPLINEMESSAGE
    ''' <summary>
    ''' Message counter; the first message gets 10001, and the same number appears in the Ignored ID
    ''' log entries of CS_Start.
    ''' </summary>
    Private Shared MCount As Integer = 10000
    ''' <summary>
    ''' Message thread: waits up to 2000 ms for each TAPI message and queues it for CS_Start, so no
    ''' message handling runs here. It exits once _ShutDown is set and the current wait has ended.
    ''' </summary>
    Public Shared Sub MS_Start()
        ThreadTracker.AddThread("CTI MS_Start")
        Do While _ShutDown = False
            Try
                Dim lReturn = TAPI32.lineGetMessage(_LineApp, _LineMessage, 2000)
                ' lineGetMessage returns 0 when a message arrived; a timeout or error queues
                ' nothing and the loop polls again after 20 ms.
                If lReturn = 0 Then
                    MCount += 1
                    Logging.TraceInformation("TI $$$$ " & MCount & " -> " & _LineMessage.hDevice & " mgs: " & _LineMessage.dwMessageID & " P1: " & _LineMessage.dwParam1)


                    _MessageQueue.Enqueue(New TapiMessage(MCount, _LineMessage.hDevice, _LineMessage.dwMessageID, _LineMessage.dwCallbackInstance, _LineMessage.dwParam1, _LineMessage.dwParam2, _LineMessage.dwParam3))

                End If
                Threading.Thread.Sleep(20)
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        Loop
        Logging.TraceWarning("TAPI EXIT Message Handler Thread")
    End Sub

    ''' <summary>
    ''' Waits until the callback thread is between passes, then sets the flag; each call needs a
    ''' matching UnBlockTicking.
    ''' </summary>
    Public Shared Sub BlockTicking()
        Do While Ticking = True
            Threading.Thread.Sleep(1)
        Loop
        Ticking = True
    End Sub
    Public Shared Sub UnBlockTicking()
        Ticking = False
    End Sub


    ''' <summary>
    ''' Filled only by MS_Start and drained only by CS_Start.
    ''' </summary>
    Private Shared _MessageQueue As Queue = Queue.Synchronized(New Queue)
    ''' <summary>
    ''' Callback thread: each pass handles every queued TAPI message, then at most one command, then
    ''' counts an idle pass and sleeps 100 ms. All message handling and all queued commands run here
    ''' one after another, so a slow command delays incoming events.
    ''' </summary>
    Private Shared Sub CS_Start()
        ThreadTracker.AddThread("CTI CS_Start")
        Do While _ShutDown = False
            Ticking = True
            Try
                If _MessageQueue IsNot Nothing Then
                    Do While _MessageQueue.Count <> 0
                        Dim message As TapiMessage = _MessageQueue.Dequeue
                        If message IsNot Nothing Then
                            'Kill all Duplice LineDev Messages
                            If _MessageQueue.Count > 0 Then
                                Dim next_message As TapiMessage = _MessageQueue.Peek
                                If message IsNot Nothing AndAlso next_message IsNot Nothing Then
                                    ' A message is dropped when the very next queued one has the
                                    ' same message ID and the same non-zero handle, so only the
                                    ' last of a run is handled. For example, two CALLSTATE
                                    ' messages for call handle 65538 in a row lead only to the
                                    ' second being processed; only the direct neighbour is
                                    ' compared.
                                    If message.DeviceID > 0 AndAlso next_message.DeviceID = message.DeviceID AndAlso next_message.MsgID = message.MsgID Then
                                        Logging.TraceInformation("Ignored ID " & message.ID)
                                        Continue Do
                                    End If
                                End If
                            End If
                            lineCallbackFunc(message.ID, message.DeviceID, message.MsgID, message.CallbackInstance, message.Parameter1, message.Parameter2, message.Parameter3)
                            ' Any handled message or command resets the idle count and so
                            ' postpones the cleanup.
                            TickNb = 0
                        End If


                    Loop

                End If

                If _CommandQueue IsNot Nothing Then
                    If _CommandQueue.Count > 0 Then
                        ' One command per pass, so messages that arrived meanwhile are handled
                        ' before the next command.
                        Dim LINEMessage = _CommandQueue.Dequeue
                        'Select Line from LineList
                        Dim theLine As T_Line = ListOfLines(CInt(LINEMessage.LineID))
                        ' A command whose line handle belongs to no registered line is dropped
                        ' without a log entry.
                        If theLine IsNot Nothing Then

                            If TypeOf (LINEMessage) Is MakeCallMessage Then
                                Dim MakeMessage As MakeCallMessage = LINEMessage
                                Logging.TraceInformation(">>>> Start MakeCall: " & MakeMessage.PhoneNumber & " as " & MakeMessage.CallingNumber)
                                theLine.DoMakeCall(MakeMessage.PhoneNumber, MakeMessage.ProjektCode, MakeMessage.CallingNumber, MakeMessage.IgnoreTK_Settings, MakeMessage.StartVoiceRecording, MakeMessage.RecordingSuffix)
                                Logging.TraceInformation(">>>> Done MakeCall: " & MakeMessage.PhoneNumber & " as " & MakeMessage.CallingNumber)
                                MakeMessage = Nothing
                            ElseIf TypeOf (LINEMessage) Is StartRecordingMessage Then
                                Dim RecordingMessage As StartRecordingMessage = LINEMessage
                                Logging.TraceInformation(">>>> Start StartRecording: " & RecordingMessage.RecorderSuffix)
                                theLine.DoStartRecording(RecordingMessage.RecorderSuffix)
                                Logging.TraceInformation(">>>> Done StartRecording: " & RecordingMessage.RecorderSuffix)
                                RecordingMessage = Nothing
                            ElseIf TypeOf (LINEMessage) Is TakeCall Then
                                Dim Message As TakeCall = LINEMessage
                                Logging.TraceInformation(">>>> Start TakeCall: " & Message.CallID)
                                theLine.DoTakeCall(Message.CallID)
                                Logging.TraceInformation(">>>> Done TakeCall: " & Message.CallID)
                                Message = Nothing
                            ElseIf TypeOf (LINEMessage) Is ReleaseCall Then
                                Dim Message As ReleaseCall = LINEMessage
                                Logging.TraceInformation(">>>> Start ReleaseCall: " & Message.CallID)
                                theLine.DoReleaseCall(Message.CallID)
                                Logging.TraceInformation(">>>> Done ReleaseCall: " & Message.CallID)
                                Message = Nothing

                            ElseIf TypeOf (LINEMessage) Is Dial Then
                                Dim Message As Dial = LINEMessage
                                Logging.TraceInformation(">>>> Start Dial:  CallID: " & Message.CallID & " Number: " & Message.NumberToDial)
                                ' Dial, CompleteTranfer and AddToConference look their call up
                                ' through the line by ID; a missing call is only logged.
                                Dim theCall As T_CALL = theLine.Calls(CStr(Message.CallID))
                                If theCall IsNot Nothing Then
                                    theCall.Dial(Message.NumberToDial, 0)
                                    Logging.TraceInformation(">>>> Done Dial: " & Message.NumberToDial)
                                Else
                                    Logging.TraceInformation(">>>> FAILD Dial: " & Message.CallID)
                                End If
                                Message = Nothing
                            ElseIf TypeOf (LINEMessage) Is RefeshAgentStatus Then
                                Dim Message As RefeshAgentStatus = LINEMessage
                                Logging.TraceInformation(">>>> Start RefeshAgentStatus")

                                Message = Nothing
                            ElseIf TypeOf (LINEMessage) Is CompleteTranfer Then
                                Dim Message As CompleteTranfer = LINEMessage
                                Logging.TraceInformation(">>>> Start CompleteTranfer:  CallID: " & Message.CallID)
                                Dim theCall As T_CALL = theLine.Calls(CStr(Message.CallID))
                                If theCall IsNot Nothing Then
                                    theCall.CompleteTransfer(Message.CallId_2, Message.Mode)
                                    Logging.TraceInformation(">>>> Done CompleteTranfer: CallID: " & Message.CallID)
                                Else
                                    Logging.TraceInformation(">>>> FAILD CompleteTranfer: " & Message.CallID)
                                End If
                                Message = Nothing
                            ElseIf TypeOf (LINEMessage) Is AddToConference Then
                                Dim Message As AddToConference = LINEMessage
                                Logging.TraceInformation(">>>> Start AddToConference:  CallID: " & Message.CallID)
                                Dim theCall As T_CALL = theLine.Calls(CStr(Message.CallID))
                                If theCall IsNot Nothing Then
                                    theCall.AddToConference()
                                    Logging.TraceInformation(">>>> Done AddToConference: CallID: " & Message.CallID)
                                Else
                                    Logging.TraceInformation(">>>> FAILD AddToConference: " & Message.CallID)
                                End If
                                Message = Nothing
                            End If

                            TickNb = 0
                            ' After a command the thread pauses 100 ms on top of the sleep at the
                            ' end of the pass.
                            Threading.Thread.Sleep(100)

                        End If

                    End If
                End If


            Catch ex As Exception
                Logging.TraceError(ex)
            End Try

            Try

                ' After more than 10 passes without a handled message or command, that is at least
                ' 11 quiet passes of about 100 ms each, the cleanup runs and the count starts
                ' over.
                TickNb += 1
                If TickNb > 10 Then
                    TickNb = 0
                    Timer_CleanUp_Tick(Nothing)
                End If
            Catch
            End Try
            Ticking = False
            Threading.Thread.Sleep(100)
        Loop
        Logging.TraceWarning("TAPI EXIT CallBack Handler Thread")
    End Sub

    ''' <summary>
    ''' Updates calls whose pending update is older than 50 ms, and removes at most one call per run
    ''' that is IDLE or BLOCKED and has had no update for more than 500 ms.
    ''' </summary>
    Private Shared Sub Timer_CleanUp_Tick(state As Object)

        Try

            For Each _call As T_CALL In _ListOfAllCalls.Values
                Try
                    If _call.UpdateMode <> 0 Then
                        If Now.Subtract(_call.UpdateTime).TotalMilliseconds > 50 Then
                            _call.UpdateState()
                        End If
                    End If

                    If Now.Subtract(_call.UpdateTime).TotalMilliseconds > 500 Then
                        ' A finished call first refreshes its line's status, is removed under the
                        ' lock and disposed. The loop then stops, because removing an entry during
                        ' a For Each over the dictionary makes the next enumeration step throw;
                        ' resetting TickNb makes the next finished call wait for another round of
                        ' quiet passes.
                        If _call.State = I_CTI.CallStates.IDLE Or _call.State = I_CTI.CallStates.BLOCKED Or _call.Call_Status.CallState = Public_Enums.LINECALLSTATE.IDLE Then
                            If _call.Line IsNot Nothing Then
                                _call.Line.UpdateLineStates()
                            End If
                            If _call.CallId.ToString <> "" Then
                                Logging.TraceInformation("Remove CallId: " & _call.CallId)
                                SyncLock _ListOfAllCalls
                                    _ListOfAllCalls.Remove(_call.CallId.ToString)
                                End SyncLock

                            Else
                                Logging.TraceInformation("Cannot remove CallId =''")
                            End If
                            _call.Dispose()
                            TickNb = 0
                            Exit For
                        End If
                    End If
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try
            Next

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try


    End Sub


    ''' <summary>
    ''' Re-reads the capabilities of DeviceID and returns them only if the line name matches without
    ''' regard to case, which rejects a stored ID that now belongs to another device.
    ''' </summary>
    Public Shared Function FindDevice(ByVal DeviceID As Integer, ByVal LineName As String) As Line_DevCaps
        Dim result As New Line_DevCaps()
        result.Refresh(_LineApp, DeviceID)

        If result.LineName.ToUpper = LineName.ToUpper Then
            Return result
        Else

            Return Nothing
        End If
    End Function

    Public Shared Function FindDevice(ByVal LineName_SearchString As String, ByVal ProviderInfo_SearchString As String) As Line_DevCaps
        Logging.TraceInformation("Search for Device: " & LineName_SearchString & " Provider: " & ProviderInfo_SearchString)
        Dim LineName As New Regex(LineName_SearchString, RegexOptions.IgnoreCase)
        Dim ProviderInfo As New Regex(ProviderInfo_SearchString, RegexOptions.IgnoreCase)
        For Each D As Line_DevCaps In Devices.Values
            If ProviderInfo.Match(D.ProviderInfo).Success Then
                Dim aLineName As String = D.LineName
                Dim LineAddress As String = ""
                If D.AddressCaps.Count > 0 Then LineAddress = D.AddressCaps(0).Address
                If (LineAddress <> "" And LineAddress = LineName_SearchString) Or (LineAddress = "" And LineName.Match(aLineName).Success) Then
                    Logging.TraceInformation("Found DeviceID: #" & D.DeviceID & "# --> LineAdress: " & LineAddress)
                    Return D
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Stricter search: line name and provider must both match their patterns and the first address
    ''' must equal Address exactly, so devices without an address never match.
    ''' </summary>
    Public Shared Function FindDevice(ByVal LineName_SearchString As String, ByVal ProviderInfo_SearchString As String, ByVal Address As String) As Line_DevCaps
        Logging.TraceInformation("Search for Device: " & LineName_SearchString & " Provider: " & ProviderInfo_SearchString & " Adress: " & Address)
        Dim LineName As New Regex(LineName_SearchString, RegexOptions.IgnoreCase)
        Dim ProviderInfo As New Regex(ProviderInfo_SearchString, RegexOptions.IgnoreCase)
        For Each D As Line_DevCaps In Devices.Values
            If LineName.Match(D.LineName).Success Then
                If ProviderInfo.Match(D.ProviderInfo).Success Then
                    If D.AddressCaps.Count > 0 AndAlso D.AddressCaps(0).Address = Address Then
                        Logging.TraceInformation("Found Device: " & D.LineName & " Provider: " & D.ProviderInfo & " Adress: " & D.AddressCaps(0).Address)
                        Return D
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Enumerated once from the shared session and cached; after ResetDevices, for instance
    ''' following a LINE_CREATE that raised the device count, the next read enumerates again.
    ''' </summary>
    Public Shared ReadOnly Property Devices As Dictionary(Of Integer, Line_DevCaps)
        Get
            If _Devices Is Nothing Then
                Logging.TraceInformation("Read all TAPI Devices:")
                _Devices = New Dictionary(Of Integer, Line_DevCaps)
                For i As Integer = 0 To _CountOfDevice - 1
                    Dim LineInfo As New Line_DevCaps()
                    LineInfo.Refresh(_LineApp, i)
                    _Devices.Add(i, LineInfo)
                    Logging.TraceInformation("-->DeviceID: #" & i & "# --> ProviderInfo: " & LineInfo.ProviderInfo & "  LineName: " & LineInfo.LineName)
                    For Each A As Line_AddressCaps In LineInfo.AddressCaps
                        Logging.TraceInformation("-->DeviceID: #" & i & "# --> Address: " & A.Address)
                    Next
                Next
            End If
            Return _Devices
        End Get
    End Property
    ''' <summary>
    ''' Drops the cache so the next read of Devices queries all devices again.
    ''' </summary>
    Public Shared Sub ResetDevices()
        If _Devices IsNot Nothing Then
            _Devices.Clear()
            _Devices = Nothing
        End If
    End Sub

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Disposing closes the line and unregisters it from ListOfLines, so commands and TAPI
        ' messages no longer reach it; it also clears the shared device cache, which affects every
        ' line.
        If Not Me.disposedValue Then
            If disposing Then
                Close()
                _TK_Setting = Nothing
                _ActiveCall = Nothing
                If _Devices IsNot Nothing Then
                    _Devices = Nothing
                End If
                If _CTI_ContextMenu IsNot Nothing Then
                    _CTI_ContextMenu = Nothing
                End If
                _PhoneNumberConverter = Nothing
                ListOfLines.Remove(Me)
                DevStatus = Nothing

                DevCaps = Nothing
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
    ''' Entry point for each queued TAPI message on the callback thread: logs it and hands it to
    ''' Handle_LINE_EVENT; exceptions are logged and the function returns its default value.
    ''' </summary>
    Public Shared Function lineCallbackFunc(ByVal ID As Integer, ByVal _DeviceID As Integer, ByVal MsgID As Integer, ByVal CallbackInstance As Integer, ByVal Parameter1 As Integer, ByVal Parameter2 As Integer, ByVal Parameter3 As Integer) As Integer
        If (CallbackInstance = CallbackInstance) Then
            Logging.TraceInformation("TAPI --> CallBack: " & ID & " Device: " & _DeviceID & " MGS: " & MsgID & " Instance: " & CallbackInstance & " P1: " & Parameter1 & " P2: " & Parameter2 & " P3: " & Parameter3)
            Dim TraceMessage As String = ""
            Dim UserInfo As String = ""
            Try
                Handle_LINE_EVENT(TraceMessage, _DeviceID, MsgID, CallbackInstance, Parameter1, Parameter2, Parameter3)
                Logging.TraceInformation(TraceMessage & " " & UserInfo)
            Catch ex As Exception
                Logging.TraceError(TraceMessage & " " & UserInfo, ex)
            End Try
        Else
            Logging.TraceInformation("Not for me!")
        End If
    End Function

    ''' <summary>
    ''' Dispatches one TAPI message. For call messages the handle is a call handle, for line
    ''' messages a line handle. Unknown calls in CALLINFO and CALLSTATE are created on the spot, so
    ''' the first message about a call is still applied.
    ''' </summary>
    Private Shared Function Handle_LINE_EVENT(ByRef TraceMessage As String, ByVal MSG_LineID_or_CAllID As Integer, ByVal LINE_EVENT As TAPI32.LINE, ByVal CallbackInstance As Integer, ByVal Parameter1 As Integer, ByVal Parameter2 As Integer, ByVal Parameter3 As Integer) As Integer

        TraceMessage &= "ID: " & MSG_LineID_or_CAllID & " --> " & LINE_EVENT.ToString & " "
        Try
            Select Case LINE_EVENT
                Case TAPI32.LINE.CALLINFO
                    Dim theCall As T_CALL = ListOfAllCalls(MSG_LineID_or_CAllID)
                    If theCall IsNot Nothing Then
                        theCall.HANDLE_LINE_CALLINFO(TraceMessage, Parameter1, Parameter2, Parameter3)
                    Else
                        theCall = Call_Add(MSG_LineID_or_CAllID)
                        theCall.HANDLE_LINE_CALLINFO(TraceMessage, Parameter1, Parameter2, Parameter3)
                    End If
                Case TAPI32.LINE.CALLSTATE
                    Dim theCall As T_CALL = ListOfAllCalls(MSG_LineID_or_CAllID)
                    If theCall IsNot Nothing Then
                        theCall.HANDLE_LINE_CALLSTATE(TraceMessage, Parameter1, Parameter2, Parameter3)
                    Else
                        theCall = Call_Add(MSG_LineID_or_CAllID)
                        theCall.HANDLE_LINE_CALLSTATE(TraceMessage, Parameter1, Parameter2, Parameter3)
                    End If

                Case TAPI32.LINE.CLOSE
                Case TAPI32.LINE.CREATE
                    ' Parameter1 carries the new device ID and the count grows to cover it: with 3
                    ' devices, new device 3 makes the count 4. The cache is dropped so Devices
                    ' includes the new device.
                    If _CountOfDevice <= Parameter1 Then _CountOfDevice = Parameter1 + 1
                    ResetDevices()
                Case TAPI32.LINE.DEVSPECIFIC
                    ' A device-specific message for a registered line triggers an agent status
                    ' refresh.
                    Dim theLine As T_Line = ListOfLines(MSG_LineID_or_CAllID)
                    If theLine IsNot Nothing Then
                        TraceMessage &= " LineName: " & theLine.LineName
                        If theLine._AgentStatushandler IsNot Nothing Then
                            theLine._AgentStatushandler.RefreshStatus()
                        End If
                    End If
                Case TAPI32.LINE.DEVSPECIFICFEATURE
                Case TAPI32.LINE.GATHERDIGITS
                Case TAPI32.LINE.GENERATE
                Case TAPI32.LINE.LINEDEVSTATE
                Case TAPI32.LINE.MONITORDIGITS
                Case TAPI32.LINE.MONITORMEDIA
                Case TAPI32.LINE.MONITORTONE
                Case TAPI32.LINE.REPLY
                    ' Parameter1 is the request ID returned by the asynchronous call and
                    ' Parameter2 its result; the matching AsyncMessage tells which request
                    ' finished and is disposed after handling.
                    Dim theMessage As AsyncMessage = AsyncMessage.FetchMessage(Parameter1)
                    If theMessage IsNot Nothing Then
                        Logging.TraceInformation("LINEREPLY for: " & theMessage.Reason.ToString)
                        Dim theLine As T_Line
                        Select Case theMessage.Reason
                            Case AsyncMessage.Reasons.DropCall
                                ' A finished drop marks the call IDLE directly, without waiting
                                ' for a CALLSTATE message, and the line recomputes its active
                                ' call.
                                If ListOfAllCalls.ContainsKey(CStr(theMessage.CallId)) Then
                                    Dim theCall As T_CALL = ListOfAllCalls(theMessage.CallId)
                                    theCall._State = I_CTI.CallStates.IDLE
                                    theLine = ListOfLines(theMessage.LineID)
                                    If theLine IsNot Nothing Then
                                        theLine.SetActiveCall(Nothing)
                                    End If
                                End If
                            Case AsyncMessage.Reasons.SetupTransfer
                                HelpFunctions.CheckError(Parameter2, "LINEREPLY ", TraceLevel.Error)
                                ' Parameter3 is taken as the handle of the call created by the
                                ' transfer setup, and the number stored with the request becomes
                                ' its number to dial.
                                Dim theCall As T_CALL = Call_Add(Parameter3, theMessage.LineID)
                                theCall.NumberToDial = theMessage.Parameter
                            Case AsyncMessage.Reasons.SetupConference
                                HelpFunctions.CheckError(Parameter2, "LINEREPLY ", TraceLevel.Error)
                                Logging.TraceInformation("LINEREPLY Reasons.SetupConference :P3: " & Parameter3 & " Orig-CallId" & theMessage.CallId)
                                theLine = ListOfLines(theMessage.LineID)
                                If theLine IsNot Nothing Then
                                    Logging.TraceInformation("LINEREPLY Set Line.NumberToDial: " & theMessage.Parameter)
                                    theLine.NumberToDial = theMessage.Parameter
                                Else
                                    Logging.TraceInformation("Reply: Reasons.SetupConference - No Line")
                                End If
                            Case AsyncMessage.Reasons.MakeCall
                                HelpFunctions.CheckError(Parameter2, "LINEREPLY ", TraceLevel.Error)
                                ' The new call is registered from Parameter3 on the line that
                                ' placed it; the check of Parameter2 only logs the result.
                                Call_Add(Parameter3, theMessage.LineID)
                            Case AsyncMessage.Reasons.SetAgentState
                                HelpFunctions.CheckError(Parameter2, "LINEREPLY ", TraceLevel.Error)
                                theLine = ListOfLines(theMessage.LineID)
                                If theLine IsNot Nothing Then
                                    ' The agent handler must be a T_Agent_RALLAREX4400. Any other
                                    ' I_AgentStatus makes this conversion throw, and the outer
                                    ' Catch logs it.
                                    Dim M As T_Agent_RALLAREX4400 = theLine._AgentStatushandler
                                    M.SetAgentStateOK()
                                End If

                            ' The agent handler is called before the result is checked; on an
                            ' error result a running status refresh is cancelled.
                            Case AsyncMessage.Reasons.GetAgentState
                                theLine = ListOfLines(theMessage.LineID)
                                Dim M As T_Agent_RALLAREX4400 = theLine.AgentStatusHandler
                                M.GetAGState(Nothing)
                                Dim X As Exception = HelpFunctions.CheckError(Parameter2, "LINEREPLY ", TraceLevel.Warning)
                                If X IsNot Nothing Then
                                    If theLine IsNot Nothing AndAlso theLine._AgentStatushandler IsNot Nothing Then
                                        theLine._AgentStatushandler.CancelRefreshStatus()
                                    End If
                                End If
                            Case Else
                                HelpFunctions.CheckError(Parameter2, "LINEREPLY", TraceLevel.Error)
                        End Select
                        theMessage.Dispose()
                    End If
                Case TAPI32.LINE.REQUEST

                Case TAPI32.LINE.CREATEbyPHONE
                    ' Parameter2 is taken as the handle of a call created on this line.
                    Call_Add(Parameter2, MSG_LineID_or_CAllID)
                Case Else
                    TraceMessage &= "LINE EVENT UNKNOWN"
            End Select
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Function

End Class
End Namespace
