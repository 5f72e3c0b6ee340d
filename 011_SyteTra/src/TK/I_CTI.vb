' Declares the telephony line contract: opening a line, tracking its calls, call control,
' forwarding and voice recording. Changes come back through events such as NewCall,
' CallStateChanged and ActiveCallChanged, each passing the line and the affected I_Call.
' Call-control methods take CallIDs, and each has an Is...Possible property for whether the action
' applies now. Initialize, ShutDown, Open and Close return an Exception, so failure is read from
' the return value.
Namespace TK
    Public Interface I_CTI

#Region " Properties "
        ''' <summary>
        ''' ForwardingModes has no Flags attribute, yet each member is a distinct power of two;
        ''' Unknown is &amp;H10000, between BusyNoAnswerSpecific (&amp;H8000) and Unavailable
        ''' (&amp;H20000), so no member equals 0.
        ''' </summary>
        Enum ForwardingModes
            Unknown = &H10000
            Unconditional = 1
            UnconditionalInternal = 2
            UnconditionalExternal = 4
            UnconditionaSpecific = 8
            Busy = &H10
            BusyInternal = &H20
            BusyExternal = &H40
            BusySpecific = &H80
            NoAnswer = &H100
            NoAnswerInternal = &H200
            NoAnswerExternal = &H400
            NoAnswerSpecific = &H800
            BusyNoAnswer = &H1000
            BusyNoAnswerInternal = &H2000
            BusyNoAnswerExternal = &H4000
            BusyNoAnswerSpecific = &H8000
            Unavailable = &H20000
        End Enum

        ''' <summary>
        ''' CallStates is a plain run of codes from BLOCKED = 0 to 21, one state per value, and has
        ''' no Flags attribute.
        ''' </summary>
        Enum CallStates
            BLOCKED = 0
            BUSYTONE = 1
            CALLING = 2
            CONFERENCED = 3
            DIALING = 4
            DIALTONE = 5
            DISCONNECTED = 6
            HELD = 7
            INIT = 8
            RECORDING = 9
            RELEASING = 10
            RINGING = 11
            SPECIALINFO = 12
            OFFERING = 13
            TALKING = 14
            UNKNOWN = 15
            WAITING = 16
            IDLE = 17
            ONHOLDPENDCONF = 18
            ONHOLDPENDTRANSFER = 19
            SubCall_failed = 20
            incomingABrandTransferRequest = 21
        End Enum

        ''' <summary>
        ''' Each feature is one bit, so a call's features combine in one value; SETCALLDATA is
        ''' &amp;H80000000, which as a VB Integer is -2147483648, the sign bit, so test it with And,
        ''' not with a greater-than check.
        ''' </summary>
        <Flags()> Enum CallFeatures
            ACCEPT = &H1
            ADDTOCONF = &H2
            ANSWER = &H4
            BLINDTRANSFER = &H8
            COMPLETECALL = &H10
            COMPLETETRANSF = &H20
            DIAL = &H40
            DROP = &H80
            GATHERDIGITS = &H100
            GENERATEDIGITS = &H200
            GENERATETONE = &H400
            HOLD = &H800
            MONITORDIGITS = &H1000
            MONITORMEDIA = &H2000
            MONITORTONES = &H4000
            PARK = &H8000
            PREPAREADDCONF = &H10000
            REDIRECT = &H20000
            REMOVEFROMCONF = &H40000
            SECURECALL = &H80000
            SENDUSERUSER = &H100000
            SETCALLPARAMS = &H200000
            SETMEDIACONTROL = &H400000
            SETTERMINAL = &H800000
            SETUPCONF = &H1000000
            SETUPTRANSFER = &H2000000
            SWAPHOLD = &H4000000
            UNHOLD = &H8000000
            RELEASEUSERUSERINFO = &H10000000
            SETTREATMENT = &H20000000
            SETQOS = &H40000000
            SETCALLDATA = &H80000000
        End Enum

        ''' <summary>
        ''' None = 0 is the empty combination; for example, Transfer Or Pickup gives &amp;H110,
        ''' which is non-zero when masked with either bit.
        ''' </summary>
        <Flags()> Enum CallReasons
            None = &H0

            Direct = &H1
            BusyForward = &H2
            NoAnswerForward = &H4
            UnconditionalForward = &H8
            Pickup = &H10
            Unpark = &H20
            Redirect = &H40
            CallCompletion = &H80
            Transfer = &H100
            Reminder = &H200
            Unknown = &H400
            Unavailable = &H800
            Intrude = &H1000
            Parked = &H2000
            CampedOn = &H4000
            RouteRequest = &H8000

        End Enum


        ''' <summary>
        ''' The values skip 8, so Unknown is 16; Outbound (1) and Inbound (128) are separate bits.
        ''' </summary>
        <Flags()> Enum CallOrigins
            None = 0
            Outbound = 1
            Internal = 2
            External = 4
            Unknown = 16
            Unavailable = 32
            Conference = 64
            Inbound = 128
        End Enum

        ''' <summary>
        ''' Stopped takes 0 implicitly, Init is 1 and Started 9, so the states are not consecutive.
        ''' </summary>
        Enum RecordingStates
            Stopped
            Init = 1
            Started = 9
        End Enum

        Property CTI_ContextMenu As ContextMenuStrip
        Property AgentStatusHandler() As I_AgentStatus
        Property RecordingNumber() As String

        ReadOnly Property MakeCallImageSmall() As Image
        ReadOnly Property MakeCallImageLarge() As Image

        ReadOnly Property IsLineOpen() As Boolean
        ReadOnly Property IsInitialised() As Boolean
        ReadOnly Property IsMakeCallPossible() As Boolean
        ReadOnly Property IsTransferCallPossible() As Boolean
        ReadOnly Property IsReleaseCallPossible(ByVal CallID As String) As Boolean
        ReadOnly Property IsReleaseCallPossible() As Boolean
        ReadOnly Property IsTakeCallPossible() As Boolean
        ReadOnly Property IsConferenceCallPossible() As Boolean
        ReadOnly Property IsSwapHoldPossible() As Boolean
        ReadOnly Property IsHoldPossible() As Boolean
        ReadOnly Property IsUnHoldPossible() As Boolean
        ReadOnly Property IsStartRecordingPossible() As Boolean
        ReadOnly Property IsRedirectPossible(ByVal CallID As String) As Boolean

        ReadOnly Property ActiveCall() As I_Call

        ''' <summary>
        ''' Calls is overloaded: with a CallID it gives that one call, and with no argument the
        ''' whole list.
        ''' </summary>
        ReadOnly Property Calls(ByVal CallID As String) As I_Call
        ReadOnly Property Calls() As List(Of I_Call)

        ''' <summary>
        ''' TK_Settings holds the dialing settings; MakeCall has an IgnoreTK_Settings flag to bypass
        ''' them.
        ''' </summary>
        Property TK_Settings() As I_TKSetting

        ReadOnly Property LineName() As String
        ReadOnly Property LineAddressNumber() As String
        ReadOnly Property RecordingState() As RecordingStates


#End Region

#Region " Events "

        Event LineStateChanged(ByVal Sender As Object)
        Event ActiveCallChanged(ByVal CTI As I_CTI, ByVal _Call As I_Call)
        Event CallStateChanged(ByVal CTI As I_CTI, ByVal _Call As I_Call)
        Event CallInfoChanged(ByVal CTI As I_CTI, ByVal _Call As I_Call)
        Event IncommingACDCall(ByVal CTI As I_CTI, ByVal newCall As I_Call)
        Event NewCall(ByVal CTI As I_CTI, ByVal newCall As I_Call)
        Event CallsInQueueChanged(ByVal CallsInQueue As Collection)
        Event OnError(ByVal Exception As Exception)
        Event RecordingStateChanged(ByVal CTI As I_CTI, ByVal State As RecordingStates)
        Event AddressChanged(ByVal Sender As Object, ByVal e As EventArgs)
        Event ActiveLineChanged(ByVal NewCTILine As I_CTI)

#End Region

#Region " Methods "

        ''' <summary>
        ''' The optional flags default to False, so a caller must opt in to skipping TK_Settings or
        ''' to starting voice recording.
        ''' </summary>
        Sub MakeCall(ByVal PhoneNumber As String, ByVal ProjektCode As String, ByVal CallingNumber As String, Optional ByVal IgnoreTK_Settings As Boolean = False, Optional ByVal StartVoiceRecording As Boolean = False, Optional ByVal RecordingSuffix As String = "")
        ''' <summary>
        ''' Both call IDs are optional, so a transfer can be requested without naming either call.
        ''' </summary>
        Sub TransferCall(Optional ByVal CallID As String = "", Optional ByVal CallID2 As String = "")
        Sub ConferenceCall(ByVal CallID As String, ByVal CallID2 As String)
        Sub StartRecording(ByVal RecorderSuffix As String)
        Sub ReleaseCall(ByVal CallID As String)
        Sub Redirect(ByVal CallID As String, ByVal DestinationNumber As String)
        Sub Dial(ByVal CallID As String, ByVal Destination As String)
        Sub TakeCall(ByVal CallID As String)
        Sub HoldCall(ByVal CallID As String)
        Sub UnHoldCall(ByVal CallID As String)
        Sub SwapHold(ByVal CallID As String, ByVal CallID2 As String)

        Sub Forward(ByVal Destination As String, ByVal ForwardMode As ForwardingModes)
        Sub CancelForward()


        Function Initialize() As Exception
        Function ShutDown() As Exception

        Function Open() As Exception
        ''' <summary>
        ''' Open has three overloads: no argument, a numeric device ID, or a line name with provider
        ''' info.
        ''' </summary>
        Function Open(ByVal DeviceID As Integer) As Exception
        Function Open(ByVal LineName As String, ByVal ProviderInfo As String) As Exception

        Function Close() As Exception


#End Region
    End Interface
End Namespace
