Imports System.Runtime.InteropServices

Namespace TK.TAPI
    ''' <summary>
    ''' Declarations of tapi32.dll as the TAPI classes of this namespace call them. A class, not a
    ''' module, so that its enums do not clash with those of Public_Enums.
    ''' The structures hold the fixed part the callers count with (_HEADERLENGTH) followed by
    ''' Buffer, whose characters are the bytes of the variable part.
    ''' </summary>
    Public NotInheritable Class TAPI32

        ''' <summary>
        ''' Private so that no instance can be made. Declare functions in a class are Shared, and
        ''' the enums and structures are nested types, so everything is reached as TAPI32.member.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "Enums"
        ''' <summary>
        ''' The tapi32 functions return 0 on success. Every error code has the top bit set, so it is
        ''' negative as an Integer: &amp;H80000043 is -2147483581 and casts to NODEVICE.
        ''' Asynchronous calls such as lineMakeCall or lineDrop return a positive request ID
        ''' instead, and their result arrives later in a LINE.REPLY message.
        ''' </summary>
        Public Enum LINEERR As Integer
            OK = 0
            ALLOCATED = &H80000001
            BADDEVICEID = &H80000002
            BEARERMODEUNAVAIL = &H80000003
            ''' <summary>
            ''' &amp;H80000004 and &amp;H80000006 have no member here, nor has &amp;H80000032 below.
            ''' Casting such a result still gives a LINEERR, whose ToString is then just the number.
            ''' </summary>
            CALLUNAVAIL = &H80000005
            COMPLETIONOVERRUN = &H80000007
            CONFERENCEFULL = &H80000008
            DIALBILLING = &H80000009
            DIALDIALTONE = &H8000000A
            DIALPROMPT = &H8000000B
            DIALQUIET = &H8000000C
            INCOMPATIBLEAPIVERSION = &H8000000D
            INCOMPATIBLEEXTVERSION = &H8000000E
            INIFILECORRUPT = &H8000000F
            INUSE = &H80000010
            INVALADDRESS = &H80000011
            INVALADDRESSID = &H80000012
            INVALADDRESSMODE = &H80000013
            INVALADDRESSSTATE = &H80000014
            INVALAPPHANDLE = &H80000015
            INVALAPPNAME = &H80000016
            INVALBEARERMODE = &H80000017
            INVALCALLCOMPLMODE = &H80000018
            INVALCALLHANDLE = &H80000019
            INVALCALLPARAMS = &H8000001A
            INVALCALLPRIVILEGE = &H8000001B
            INVALCALLSELECT = &H8000001C
            INVALCALLSTATE = &H8000001D
            INVALCALLSTATELIST = &H8000001E
            INVALCARD = &H8000001F
            INVALCOMPLETIONID = &H80000020
            INVALCONFCALLHANDLE = &H80000021
            INVALCONSULTCALLHANDLE = &H80000022
            INVALCOUNTRYCODE = &H80000023
            INVALDEVICECLASS = &H80000024
            INVALDEVICEHANDLE = &H80000025
            INVALDIALPARAMS = &H80000026
            INVALDIGITLIST = &H80000027
            INVALDIGITMODE = &H80000028
            INVALDIGITS = &H80000029
            INVALEXTVERSION = &H8000002A
            INVALGROUPID = &H8000002B
            INVALLINEHANDLE = &H8000002C
            INVALLINESTATE = &H8000002D
            INVALLOCATION = &H8000002E
            INVALMEDIALIST = &H8000002F
            INVALMEDIAMODE = &H80000030
            INVALMESSAGEID = &H80000031
            INVALPARAM = &H80000033
            INVALPARKID = &H80000034
            INVALPARKMODE = &H80000035
            INVALPOINTER = &H80000036
            INVALPRIVSELECT = &H80000037
            INVALRATE = &H80000038
            INVALREQUESTMODE = &H80000039
            INVALTERMINALID = &H8000003A
            INVALTERMINALMODE = &H8000003B
            INVALTIMEOUT = &H8000003C
            INVALTONE = &H8000003D
            INVALTONELIST = &H8000003E
            INVALTONEMODE = &H8000003F
            INVALTRANSFERMODE = &H80000040
            LINEMAPPERFAILED = &H80000041
            NOCONFERENCE = &H80000042
            NODEVICE = &H80000043
            NODRIVER = &H80000044
            NOMEM = &H80000045
            NOREQUEST = &H80000046
            NOTOWNER = &H80000047
            NOTREGISTERED = &H80000048
            OPERATIONFAILED = &H80000049
            OPERATIONUNAVAIL = &H8000004A
            RATEUNAVAIL = &H8000004B
            RESOURCEUNAVAIL = &H8000004C
            REQUESTOVERRUN = &H8000004D
            STRUCTURETOOSMALL = &H8000004E
            TARGETNOTFOUND = &H8000004F
            TARGETSELF = &H80000050
            UNINITIALIZED = &H80000051
            USERUSERINFOTOOBIG = &H80000052
            REINIT = &H80000053
            ADDRESSBLOCKED = &H80000054
            BILLINGREJECTED = &H80000055
            INVALFEATURE = &H80000056
            ''' <summary>
            ''' This is the highest code listed; a result beyond it still casts to LINEERR but
            ''' matches no member.
            ''' </summary>
            NOMULTIPLEINSTANCE = &H80000057
        End Enum

        ''' <summary>
        ''' Message IDs of LINEMESSAGE.dwMessageID.
        ''' </summary>
        Public Enum LINE As Integer
            ''' <summary>
            ''' These values also arrive as the dwMsg argument of lineCallbackFuncDelegate. The
            ''' meaning of hDevice and dwParam1 to dwParam3 depends on which ID came in.
            ''' </summary>
            ADDRESSSTATE = 0
            CALLINFO = 1
            ''' <summary>
            ''' For CALLSTATE, hDevice is the call handle to pass to lineGetCallInfo or
            ''' lineGetCallStatus, and dwParam1 carries the new call state.
            ''' </summary>
            CALLSTATE = 2
            CLOSE = 3
            DEVSPECIFIC = 4
            DEVSPECIFICFEATURE = 5
            GATHERDIGITS = 6
            GENERATE = 7
            LINEDEVSTATE = 8
            MONITORDIGITS = 9
            MONITORMEDIA = 10
            MONITORTONE = 11
            ''' <summary>
            ''' For REPLY, dwParam1 is the request ID an asynchronous call returned, and dwParam2 is
            ''' its result: 0 or a LINEERR value.
            ''' </summary>
            REPLY = 12
            REQUEST = 13
            ''' <summary>
            ''' The numbering jumps from 13 to 19, so IDs 14 to 18 have no member. [Enum].IsDefined
            ''' tells such IDs apart from the named ones.
            ''' </summary>
            CREATE = 19
            CREATEbyPHONE = 20
        End Enum

        ''' <summary>
        ''' A bit value for dwMediaMode of LINECALLPARAMS and the dwMediaModes of LineOpen; it can
        ''' be combined with Or with other mode bits.
        ''' </summary>
        Public Enum LINEMEDIAMODE As Integer
            INTERACTIVEVOICE = &H4
        End Enum

        ''' <summary>
        ''' Goes into dwBearerMode of LINECALLPARAMS.
        ''' </summary>
        Public Enum LINEBEARERMODE As Integer
            VOICE = &H1
        End Enum

        ''' <summary>
        ''' With this value in dwAddressMode, dwAddressID of LINECALLPARAMS picks the address on the
        ''' line by its index.
        ''' </summary>
        Public Enum LINEADDRESSMODE As Integer
            ADDRESSID = &H1
        End Enum

        ''' <summary>
        ''' Values for LINEINITIALIZEEXPARAMS.dwOptions; they choose how lineInitializeEx delivers
        ''' line messages.
        ''' </summary>
        Public Enum LINEINITIALIZEEXOPTION As Integer
            ''' <summary>
            ''' TAPI calls the lpfnCallback given to lineInitializeEx through a hidden window, so
            ''' the thread that initialized needs a running message loop.
            ''' </summary>
            LINEINITIALIZEEXOPTION_USEHIDDENWINDOW = 1
            ''' <summary>
            ''' TAPI puts an event handle into hEvent of the params, signalled while messages are
            ''' waiting; lineGetMessage then fetches them one by one.
            ''' </summary>
            LINEINITIALIZEEXOPTION_USEEVENT = 2
            ''' <summary>
            ''' hEvent carries an existing completion port and dwCompletionKey its key; messages are
            ''' posted to that port.
            ''' </summary>
            LINEINITIALIZEEXOPTION_USECOMPLETIONPORT = 3
        End Enum
#End Region

#Region "Structures"
        ''' <summary>
        ''' 16 bytes, embedded by value, so each use adds 16 to the fixed part of the enclosing
        ''' structure. LINEDEVCAPS holds three, which adds 48.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Structure LINEDIALPARAMS
            Public dwDialPause As Integer
            Public dwDialSpeed As Integer
            Public dwDigitDuration As Integer
            Public dwWaitForDialtone As Integer
        End Structure

        ''' <summary>
        ''' Fixed part 296 bytes.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Public Structure LINECALLINFO
            ''' <summary>
            ''' In each variable-size structure here, the caller sets dwTotalSize to the full
            ''' marshalled size, fixed part plus Buffer, before the call. With CharSet.Ansi each
            ''' Char of Buffer takes one byte, so here that is 296 + 4096 = 4392.
            ''' </summary>
            Public dwTotalSize As Integer
            ''' <summary>
            ''' TAPI reports here how many bytes the complete data would need. A value above
            ''' dwTotalSize means the variable part was cut off and did not fit into Buffer.
            ''' </summary>
            Public dwNeededSize As Integer
            ''' <summary>
            ''' Bytes actually written; anything in Buffer beyond dwUsedSize is not valid data.
            ''' </summary>
            Public dwUsedSize As Integer
            Public hLine As Integer
            Public dwLineDeviceID As Integer
            Public dwAddressID As Integer
            Public dwBearerMode As Integer
            Public dwRate As Integer
            Public dwMediaMode As Integer
            Public dwAppSpecific As Integer
            Public dwCallID As Integer
            Public dwRelatedCallID As Integer
            Public dwCallParamFlags As Integer
            Public dwCallStates As Integer
            Public dwMonitorDigitModes As Integer
            Public dwMonitorMediaModes As Integer
            ''' <summary>
            ''' The 16 Integers before DialParams take 64 bytes, DialParams takes 16, and the 54
            ''' Integers after it take 216, giving the 296-byte fixed part.
            ''' </summary>
            Public DialParams As LINEDIALPARAMS
            Public dwOrigin As Integer
            Public dwReason As Integer
            Public dwCompletionID As Integer
            Public dwNumOwners As Integer
            Public dwNumMonitors As Integer
            Public dwCountryCode As Integer
            Public dwTrunk As Integer
            Public dwCallerIDFlags As Integer
            ''' <summary>
            ''' Each Size/Offset pair locates one item in the variable part, counted from the start
            ''' of the structure. Offset 300 with size 10 is Buffer(4) to Buffer(13), since 300 -
            ''' 296 = 4; a size of 0 means the item is absent.
            ''' </summary>
            Public dwCallerIDSize As Integer
            Public dwCallerIDOffset As Integer
            Public dwCallerIDNameSize As Integer
            Public dwCallerIDNameOffset As Integer
            Public dwCalledIDFlags As Integer
            Public dwCalledIDSize As Integer
            Public dwCalledIDOffset As Integer
            Public dwCalledIDNameSize As Integer
            Public dwCalledIDNameOffset As Integer
            Public dwConnectedIDFlags As Integer
            Public dwConnectedIDSize As Integer
            Public dwConnectedIDOffset As Integer
            Public dwConnectedIDNameSize As Integer
            Public dwConnectedIDNameOffset As Integer
            Public dwRedirectionIDFlags As Integer
            Public dwRedirectionIDSize As Integer
            Public dwRedirectionIDOffset As Integer
            Public dwRedirectionIDNameSize As Integer
            Public dwRedirectionIDNameOffset As Integer
            Public dwRedirectingIDFlags As Integer
            Public dwRedirectingIDSize As Integer
            Public dwRedirectingIDOffset As Integer
            Public dwRedirectingIDNameSize As Integer
            Public dwRedirectingIDNameOffset As Integer
            Public dwAppNameSize As Integer
            Public dwAppNameOffset As Integer
            Public dwDisplayableAddressSize As Integer
            Public dwDisplayableAddressOffset As Integer
            Public dwCalledPartySize As Integer
            Public dwCalledPartyOffset As Integer
            Public dwCommentSize As Integer
            Public dwCommentOffset As Integer
            Public dwDisplaySize As Integer
            Public dwDisplayOffset As Integer
            Public dwUserUserInfoSize As Integer
            Public dwUserUserInfoOffset As Integer
            Public dwHighLevelCompSize As Integer
            Public dwHighLevelCompOffset As Integer
            Public dwLowLevelCompSize As Integer
            Public dwLowLevelCompOffset As Integer
            Public dwChargingInfoSize As Integer
            Public dwChargingInfoOffset As Integer
            Public dwTerminalModesSize As Integer
            Public dwTerminalModesOffset As Integer
            Public dwDevSpecificSize As Integer
            Public dwDevSpecificOffset As Integer
            ''' <summary>
            ''' 4096 bytes of room for the data the Size/Offset pairs above point to.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4096)> Public Buffer As Char()
        End Structure

        ''' <summary>
        ''' Fixed part 36 bytes.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Public Structure LINECALLSTATUS
            ''' <summary>
            ''' 9 Integers make the 36 bytes before Buffer, so dwDevSpecificOffset - 36 is the
            ''' Buffer index of the device-specific block.
            ''' </summary>
            Public dwTotalSize As Integer
            Public dwNeededSize As Integer
            Public dwUsedSize As Integer
            Public dwCallState As Integer
            Public dwCallStateMode As Integer
            Public dwCallPrivilege As Integer
            Public dwCallFeatures As Integer
            Public dwDevSpecificSize As Integer
            Public dwDevSpecificOffset As Integer
            ''' <summary>
            ''' 1024 bytes, so dwTotalSize is 36 + 1024 = 1060.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1024)> Public Buffer As Char()
        End Structure

        ''' <summary>
        ''' Fixed part 180 bytes. Buffer holds the 2048 characters InsertString creates.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Public Structure LINECALLPARAMS
            ''' <summary>
            ''' An input structure: the caller fills the Size/Offset pairs and the data they point
            ''' to. dwTotalSize is 180 + 2048 = 2228 bytes.
            ''' </summary>
            Public dwTotalSize As Integer
            Public dwBearerMode As Integer
            Public dwMinRate As Integer
            Public dwMaxRate As Integer
            Public dwMediaMode As Integer
            Public dwCallParamFlags As Integer
            Public dwAddressMode As Integer
            Public dwAddressID As Integer
            ''' <summary>
            ''' 8 Integers (32 bytes), 16 bytes for DialParams, then 33 Integers (132 bytes) make
            ''' the fixed 180.
            ''' </summary>
            Public DialParams As LINEDIALPARAMS
            Public dwOrigAddressSize As Integer
            Public dwOrigAddressOffset As Integer
            Public dwDisplayableAddressSize As Integer
            Public dwDisplayableAddressOffset As Integer
            Public dwCalledPartySize As Integer
            Public dwCalledPartyOffset As Integer
            Public dwCommentSize As Integer
            Public dwCommentOffset As Integer
            Public dwUserUserInfoSize As Integer
            Public dwUserUserInfoOffset As Integer
            Public dwHighLevelCompSize As Integer
            Public dwHighLevelCompOffset As Integer
            Public dwLowLevelCompSize As Integer
            Public dwLowLevelCompOffset As Integer
            Public dwDevSpecificSize As Integer
            Public dwDevSpecificOffset As Integer
            Public dwPredictiveAutoTransferStates As Integer
            Public dwTargetAddressSize As Integer
            Public dwTargetAddressOffset As Integer
            Public dwSendingFlowspecSize As Integer
            Public dwSendingFlowspecOffset As Integer
            Public dwReceivingFlowspecSize As Integer
            Public dwReceivingFlowspecOffset As Integer
            Public dwDeviceClassSize As Integer
            Public dwDeviceClassOffset As Integer
            Public dwDeviceConfigSize As Integer
            Public dwDeviceConfigOffset As Integer
            Public dwCallDataSize As Integer
            Public dwCallDataOffset As Integer
            Public dwNoAnswerTimeout As Integer
            Public dwCallingPartyIDSize As Integer
            Public dwCallingPartyIDOffset As Integer
            Public dwAddressType As Integer
            ''' <summary>
            ''' A string written at Buffer index i gets 180 + i in its Offset field, so Buffer(0) is
            ''' offset 180.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2048)> Public Buffer As Char()
        End Structure

        ''' <summary>
        ''' Fixed part 240 bytes.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Public Structure LINEDEVCAPS
            ''' <summary>
            ''' Filled by lineGetDevCaps. 39 Integers (156 bytes), three LINEDIALPARAMS (48) and
            ''' nine Integers (36) make 240, so dwTotalSize is 240 + 1024 = 1264.
            ''' </summary>
            Public dwTotalSize As Integer
            Public dwNeededSize As Integer
            Public dwUsedSize As Integer
            Public dwProviderInfoSize As Integer
            Public dwProviderInfoOffset As Integer
            Public dwSwitchInfoSize As Integer
            Public dwSwitchInfoOffset As Integer
            Public dwPermanentLineID As Integer
            ''' <summary>
            ''' The line name starts at Buffer(dwLineNameOffset - 240) and is dwLineNameSize bytes
            ''' long.
            ''' </summary>
            Public dwLineNameSize As Integer
            Public dwLineNameOffset As Integer
            Public dwStringFormat As Integer
            Public dwAddressModes As Integer
            Public dwNumAddresses As Integer
            Public dwBearerModes As Integer
            Public dwMaxRate As Integer
            ''' <summary>
            ''' A bit set of supported media modes; test it with And LINEMEDIAMODE.INTERACTIVEVOICE.
            ''' </summary>
            Public dwMediaModes As Integer
            Public dwGenerateToneModes As Integer
            Public dwGenerateToneMaxNumFreq As Integer
            Public dwGenerateDigitModes As Integer
            Public dwMonitorToneMaxNumFreq As Integer
            Public dwMonitorToneMaxNumEntries As Integer
            Public dwMonitorDigitModes As Integer
            Public dwGatherDigitsMinTimeout As Integer
            Public dwGatherDigitsMaxTimeout As Integer
            Public dwMedCtlDigitMaxListSize As Integer
            Public dwMedCtlMediaMaxListSize As Integer
            Public dwMedCtlToneMaxListSize As Integer
            Public dwMedCtlCallStateMaxListSize As Integer
            Public dwDevCapFlags As Integer
            Public dwMaxNumActiveCalls As Integer
            Public dwAnswerMode As Integer
            Public dwRingModes As Integer
            Public dwLineStates As Integer
            Public dwUUIAcceptSize As Integer
            Public dwUUIAnswerSize As Integer
            Public dwUUIMakeCallSize As Integer
            Public dwUUIDropSize As Integer
            Public dwUUISendUserUserInfoSize As Integer
            Public dwUUICallInfoSize As Integer
            Public MinDialParams As LINEDIALPARAMS
            Public MaxDialParams As LINEDIALPARAMS
            Public DefaultDialParams As LINEDIALPARAMS
            Public dwNumTerminals As Integer
            Public dwTerminalCapsSize As Integer
            Public dwTerminalCapsOffset As Integer
            Public dwTerminalTextEntrySize As Integer
            Public dwTerminalTextSize As Integer
            Public dwTerminalTextOffset As Integer
            Public dwDevSpecificSize As Integer
            Public dwDevSpecificOffset As Integer
            Public dwLineFeatures As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1024)> Public Buffer As Char()
        End Structure

        ''' <summary>
        ''' Fixed part 180 bytes.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Public Structure LINEADDRESSCAPS
            ''' <summary>
            ''' Filled by lineGetAddressCaps for one address of a line: 45 Integers (180 bytes) plus
            ''' 2048 bytes of Buffer, 2228 in all.
            ''' </summary>
            Public dwTotalSize As Integer
            Public dwNeededSize As Integer
            Public dwUsedSize As Integer
            Public dwLineDeviceID As Integer
            ''' <summary>
            ''' The address text is at Buffer(dwAddressOffset - 180) and is dwAddressSize bytes
            ''' long.
            ''' </summary>
            Public dwAddressSize As Integer
            Public dwAddressOffset As Integer
            Public dwDevSpecificSize As Integer
            Public dwDevSpecificOffset As Integer
            Public dwAddressSharing As Integer
            Public dwAddressStates As Integer
            Public dwCallInfoStates As Integer
            Public dwCallerIDFlags As Integer
            Public dwCalledIDFlags As Integer
            Public dwConnectedIDFlags As Integer
            Public dwRedirectionIDFlags As Integer
            Public dwRedirectingIDFlags As Integer
            Public dwCallStates As Integer
            Public dwDialToneModes As Integer
            Public dwBusyModes As Integer
            Public dwSpecialInfo As Integer
            Public dwDisconnectModes As Integer
            Public dwMaxNumActiveCalls As Integer
            Public dwMaxNumOnHoldCalls As Integer
            Public dwMaxNumOnHoldPendingCalls As Integer
            Public dwMaxNumConference As Integer
            Public dwMaxNumTransConf As Integer
            Public dwAddrCapFlags As Integer
            Public dwCallFeatures As Integer
            Public dwRemoveFromConfCaps As Integer
            Public dwRemoveFromConfState As Integer
            Public dwTransferModes As Integer
            Public dwParkModes As Integer
            Public dwForwardModes As Integer
            Public dwMaxForwardEntries As Integer
            Public dwMaxSpecificEntries As Integer
            Public dwMinFwdNumRings As Integer
            Public dwMaxFwdNumRings As Integer
            Public dwMaxCallCompletions As Integer
            Public dwCallCompletionConds As Integer
            Public dwCallCompletionModes As Integer
            Public dwNumCompletionMessages As Integer
            Public dwCompletionMsgTextEntrySize As Integer
            Public dwCompletionMsgTextSize As Integer
            Public dwCompletionMsgTextOffset As Integer
            Public dwAddressFeatures As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2048)> Public Buffer As Char()
        End Structure

        ''' <summary>
        ''' Fixed part 88 bytes.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Public Structure LINEDEVSTATUS
            ''' <summary>
            ''' Filled by lineGetLineDevStatus for an open line: 22 Integers (88 bytes) plus 512
            ''' bytes of Buffer, 600 in all.
            ''' </summary>
            Public dwTotalSize As Integer
            Public dwNeededSize As Integer
            Public dwUsedSize As Integer
            Public dwNumOpens As Integer
            Public dwOpenMediaModes As Integer
            Public dwNumActiveCalls As Integer
            Public dwNumOnHoldCalls As Integer
            Public dwNumOnHoldPendCalls As Integer
            Public dwLineFeatures As Integer
            Public dwNumCallCompletions As Integer
            Public dwRingMode As Integer
            Public dwSignalLevel As Integer
            Public dwBatteryLevel As Integer
            Public dwRoamMode As Integer
            Public dwDevStatusFlags As Integer
            Public dwTerminalModesSize As Integer
            Public dwTerminalModesOffset As Integer
            Public dwDevSpecificSize As Integer
            Public dwDevSpecificOffset As Integer
            Public dwAvailableMediaModes As Integer
            Public dwAppInfoSize As Integer
            Public dwAppInfoOffset As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=512)> Public Buffer As Char()
        End Structure

        ''' <summary>
        ''' Fixed part 64 bytes.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
        Public Structure LINEADDRESSSTATUS
            ''' <summary>
            ''' Filled by lineGetAddressStatus: 16 Integers (64 bytes) plus 512 bytes of Buffer, 576
            ''' in all.
            ''' </summary>
            Public dwTotalSize As Integer
            Public dwNeededSize As Integer
            Public dwUsedSize As Integer
            Public dwNumInUse As Integer
            Public dwNumActiveCalls As Integer
            Public dwNumOnHoldCalls As Integer
            Public dwNumOnHoldPendCalls As Integer
            Public dwAddressFeatures As Integer
            Public dwNumRingsNoAnswer As Integer
            Public dwForwardNumEntries As Integer
            Public dwForwardSize As Integer
            Public dwForwardOffset As Integer
            Public dwTerminalModesSize As Integer
            Public dwTerminalModesOffset As Integer
            Public dwDevSpecificSize As Integer
            Public dwDevSpecificOffset As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=512)> Public Buffer As Char()
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Public Structure LPLINEMESSAGE
            ''' <summary>
            ''' A line handle or a call handle depending on dwMessageID, for example the call handle
            ''' for LINE.CALLSTATE.
            ''' </summary>
            Public hDevice As Integer
            Public dwMessageID As Integer
            ''' <summary>
            ''' The dwCallbackInstance given to LineOpen comes back here for that line's messages,
            ''' which ties a message to its line.
            ''' </summary>
            Public dwCallbackInstance As Integer
            Public dwParam1 As Integer
            Public dwParam2 As Integer
            Public dwParam3 As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Public Structure LINEEXTENSIONID
            ''' <summary>
            ''' Filled by lineNegotiateAPIVersion with the extension ID of the line's service
            ''' provider.
            ''' </summary>
            Public dwExtensionID0 As Integer
            Public dwExtensionID1 As Integer
            Public dwExtensionID2 As Integer
            Public dwExtensionID3 As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Public Structure LINEINITIALIZEEXPARAMS
            ''' <summary>
            ''' Set to Marshal.SizeOf of this structure before calling lineInitializeEx; that is 24
            ''' bytes in a 32-bit process, where IntPtr takes 4.
            ''' </summary>
            Public dwTotalSize As Integer
            Public dwNeededSize As Integer
            Public dwUsedSize As Integer
            ''' <summary>
            ''' One of the LINEINITIALIZEEXOPTION values.
            ''' </summary>
            Public dwOptions As Integer
            ''' <summary>
            ''' Pointer-sized so that it holds a handle in both 32- and 64-bit processes. TAPI fills
            ''' it for USEEVENT; the caller supplies it for USECOMPLETIONPORT.
            ''' </summary>
            Public hEvent As IntPtr
            Public dwCompletionKey As Integer
        End Structure
#End Region

        ''' <summary>
        ''' The shape of the callback used with LINEINITIALIZEEXOPTION_USEHIDDENWINDOW; its
        ''' arguments match the fields of LPLINEMESSAGE. The delegate instance passed to
        ''' lineInitializeEx must stay referenced until lineShutdown. The garbage collector does not
        ''' see the native copy and could collect the delegate while TAPI still calls it.
        ''' </summary>
        Public Delegate Sub lineCallbackFuncDelegate(ByVal hDevice As Integer, ByVal dwMsg As Integer, ByVal dwCallbackInstance As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)

#Region "Functions"
        ''' <summary>
        ''' The first call of a session. It returns the application handle in lphLineApp and the
        ''' number of line devices in lpdwNumDevs; device IDs run from 0 to that count - 1.
        ''' lpdwAPIVersion goes in as the highest version the caller supports.
        ''' </summary>
        Public Declare Function lineInitializeEx Lib "tapi32.dll" Alias "lineInitializeExA" (ByRef lphLineApp As Integer, ByVal hInstance As Integer, ByVal lpfnCallback As lineCallbackFuncDelegate, ByVal lpszFriendlyAppName As String, ByRef lpdwNumDevs As Integer, ByRef lpdwAPIVersion As Integer, ByRef lpLineInitializeExParams As LINEINITIALIZEEXPARAMS) As Integer
        ''' <summary>
        ''' The last call, ending the session begun by lineInitializeEx; lines still open under that
        ''' handle are closed with it.
        ''' </summary>
        Public Declare Function lineShutdown Lib "tapi32.dll" (ByVal hLineApp As Integer) As Integer
        ''' <summary>
        ''' Must come before LineOpen and lineGetDevCaps for each device ID. The agreed version
        ''' comes back in lpdwAPIVersion, and those calls take it as dwAPIVersion.
        ''' </summary>
        Public Declare Function lineNegotiateAPIVersion Lib "tapi32.dll" (ByVal hLineApp As Integer, ByVal dwDeviceID As Integer, ByVal dwAPILowVersion As Integer, ByVal dwAPIHighVersion As Integer, ByRef lpdwAPIVersion As Integer, ByRef lpExtensionID As LINEEXTENSIONID) As Integer
        ''' <summary>
        ''' Needed only for device-specific extensions; its result is the dwExtVersion of later
        ''' calls, which is 0 otherwise.
        ''' </summary>
        Public Declare Function lineNegotiateExtVersion Lib "tapi32.dll" (ByVal hLineApp As Integer, ByVal dwDeviceID As Integer, ByVal dwAPIVersion As Integer, ByVal dwExtLowVersion As Integer, ByVal dwExtHighVersion As Integer, ByRef lpdwExtVersion As Integer) As Integer
        ''' <summary>
        ''' Returns the line handle in lphLine. dwCallbackInstance reappears in the messages of this
        ''' line, and dwMediaModes takes LINEMEDIAMODE bits.
        ''' </summary>
        Public Declare Function LineOpen Lib "tapi32.dll" Alias "lineOpenA" (ByVal hLineApp As Integer, ByVal dwDeviceID As Integer, ByRef lphLine As Integer, ByVal dwAPIVersion As Integer, ByVal dwExtVersion As Integer, ByVal dwCallbackInstance As Integer, ByVal dwPrivileges As Integer, ByVal dwMediaModes As Integer, ByRef lpCallParams As LINECALLPARAMS) As Integer
        ''' <summary>
        ''' Closes a line opened by LineOpen, together with its calls.
        ''' </summary>
        Public Declare Function lineClose Lib "tapi32.dll" (ByVal hLine As Integer) As Integer
        ''' <summary>
        ''' Waits up to dwTimeout milliseconds for the next message when the event or
        ''' completion-port option was chosen; it returns a LINEERR value if none arrives.
        ''' </summary>
        Public Declare Function lineGetMessage Lib "tapi32.dll" (ByVal hLineApp As Integer, ByRef lpMessage As LPLINEMESSAGE, ByVal dwTimeout As Integer) As Integer
        ''' <summary>
        ''' Set dwTotalSize of lpLineDevCaps first. If dwNeededSize comes back larger, the 1024-byte
        ''' Buffer did not hold all the data.
        ''' </summary>
        Public Declare Function lineGetDevCaps Lib "tapi32.dll" Alias "lineGetDevCapsA" (ByVal hLineApp As Integer, ByVal dwDeviceID As Integer, ByVal dwAPIVersion As Integer, ByVal dwExtVersion As Integer, ByRef lpLineDevCaps As LINEDEVCAPS) As Integer
        Public Declare Function lineGetAddressCaps Lib "tapi32.dll" Alias "lineGetAddressCapsA" (ByVal hLineApp As Integer, ByVal dwDeviceID As Integer, ByVal dwAddressID As Integer, ByVal dwAPIVersion As Integer, ByVal dwExtVersion As Integer, ByRef lpAddressCaps As LINEADDRESSCAPS) As Integer
        Public Declare Function lineGetLineDevStatus Lib "tapi32.dll" Alias "lineGetLineDevStatusA" (ByVal hLine As Integer, ByRef lpLineDevStatus As LINEDEVSTATUS) As Integer
        Public Declare Function lineGetAddressStatus Lib "tapi32.dll" Alias "lineGetAddressStatusA" (ByVal hLine As Integer, ByVal dwAddressID As Integer, ByRef lpAddressStatus As LINEADDRESSSTATUS) As Integer
        ''' <summary>
        ''' hCall comes from lineMakeCall or from hDevice of a call message. The same dwTotalSize
        ''' rule applies, here 4392.
        ''' </summary>
        Public Declare Function lineGetCallInfo Lib "tapi32.dll" Alias "lineGetCallInfoA" (ByVal hCall As Integer, ByRef lpCallInfo As LINECALLINFO) As Integer
        Public Declare Function lineGetCallStatus Lib "tapi32.dll" (ByVal hCall As Integer, ByRef lpCallStatus As LINECALLSTATUS) As Integer
        ''' <summary>
        ''' Asynchronous: a positive return is a request ID matched later by LINE.REPLY, and a
        ''' negative one is a LINEERR. Declare marshals the destination String as ANSI by default,
        ''' which matches the A entry point.
        ''' </summary>
        Public Declare Function lineMakeCall Lib "tapi32.dll" Alias "lineMakeCallA" (ByVal hLine As Integer, ByRef lphCall As Integer, ByVal lpszDestAddress As String, ByVal dwCountryCode As Integer, ByRef lpCallParams As LINECALLPARAMS) As Integer
        ''' <summary>
        ''' Sends further digits on an existing call.
        ''' </summary>
        Public Declare Function lineDial Lib "tapi32.dll" Alias "lineDialA" (ByVal hCall As Integer, ByVal lpszDestAddress As String, ByVal dwCountryCode As Integer) As Integer
        ''' <summary>
        ''' Answer and drop take optional user-user info; an empty string goes with dwSize 0.
        ''' </summary>
        Public Declare Function lineAnswer Lib "tapi32.dll" (ByVal hCall As Integer, ByVal lpsUserUserInfo As String, ByVal dwSize As Integer) As Integer
        Public Declare Function lineDrop Lib "tapi32.dll" (ByVal hCall As Integer, ByVal lpsUserUserInfo As String, ByVal dwSize As Integer) As Integer
        Public Declare Function lineHold Lib "tapi32.dll" (ByVal hCall As Integer) As Integer
        Public Declare Function lineUnhold Lib "tapi32.dll" (ByVal hCall As Integer) As Integer
        ''' <summary>
        ''' Puts hActiveCall on hold and makes hHeldCall active in one step.
        ''' </summary>
        Public Declare Function lineSwapHold Lib "tapi32.dll" (ByVal hActiveCall As Integer, ByVal hHeldCall As Integer) As Integer
        Public Declare Function lineRedirect Lib "tapi32.dll" Alias "lineRedirectA" (ByVal hCall As Integer, ByVal lpszDestAddress As String, ByVal dwCountryCode As Integer) As Integer
        ''' <summary>
        ''' Creates the consultation call in lphConsultCall; lineCompleteTransfer then transfers or
        ''' joins it with the original call.
        ''' </summary>
        Public Declare Function lineSetupTransfer Lib "tapi32.dll" Alias "lineSetupTransferA" (ByVal hCall As Integer, ByRef lphConsultCall As Integer, ByRef lpCallParams As LINECALLPARAMS) As Integer
        ''' <summary>
        ''' lphConfCall is filled only when dwTransferMode turns the two calls into a conference.
        ''' </summary>
        Public Declare Function lineCompleteTransfer Lib "tapi32.dll" (ByVal hCall As Integer, ByVal hConsultCall As Integer, ByRef lphConfCall As Integer, ByVal dwTransferMode As Integer) As Integer
        ''' <summary>
        ''' Returns a conference handle and a consultation call; lineAddToConference then adds that
        ''' call to the conference.
        ''' </summary>
        Public Declare Function lineSetupConference Lib "tapi32.dll" Alias "lineSetupConferenceA" (ByVal hCall As Integer, ByVal hLine As Integer, ByRef lphConfCall As Integer, ByRef lphConsultCall As Integer, ByVal dwNumParties As Integer, ByRef lpCallParams As LINECALLPARAMS) As Integer
        Public Declare Function lineAddToConference Lib "tapi32.dll" (ByVal hConfCall As Integer, ByVal hConsultCall As Integer) As Integer
        ''' <summary>
        ''' Changes this application's privilege on the call, for example from monitor to owner
        ''' before it can answer or drop the call.
        ''' </summary>
        Public Declare Function lineSetCallPrivilege Lib "tapi32.dll" (ByVal hCall As Integer, ByVal dwCallPrivilege As Integer) As Integer
#End Region

    End Class
End Namespace
