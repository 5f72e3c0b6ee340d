' Wraps the TAPI32 structures for a single call and exposes their fields as typed read-only
' properties. Line_CallInfo and Line_CallStatus each hold one structure. Their Refresh sets
' dwTotalSize and passes the structure to a TAPI32 query, so every property returns data from the
' most recent Refresh. Variable-length strings sit in a trailing Char buffer and are found through
' offset and size fields. ExractString turns those into text, and InsertString writes them for
' Line_CallParams. CheckError converts TAPI32 result codes into logged exceptions or Nothing.
Imports System.Runtime.InteropServices

Namespace TK.TAPI
''' <summary>
''' Gives read access to one call's LINECALLINFO. Properties return whatever the last Refresh left
''' in the structure. Before the first Refresh they return default values and empty strings.
''' </summary>
Public Class Line_CallInfo
    ''' <summary>
    ''' Value-type structure owned by this instance. Refresh passes it to lineGetCallInfo to be
    ''' filled, and every property reads from it.
    ''' </summary>
    Dim CallInfo As TAPI32.LINECALLINFO



    ''' <summary>
    ''' Sets the capacity and asks TAPI32 to fill CallInfo for the given call. The raw TAPI32 result
    ''' is returned unchanged, so callers must test it themselves; unlike Line_CallStatus.Refresh,
    ''' no CheckError is applied here. An exception during the call is traced and reported as -1.
    ''' </summary>
    Friend Function Refresh(CallId As Integer) As Integer
        Try
            ' dwTotalSize is set before every query, because TAPI32 reads it to know how much of
            ' the structure it may write.
            CallInfo.dwTotalSize = 4392
            Return TAPI32.lineGetCallInfo(CallId, CallInfo)
        Catch ex As Exception
            TraceError(ex)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Every string property below follows this pattern. The offset and size from the last Refresh
    ''' locate the text in Buffer. The value 296 is passed as the header length subtracted from each
    ''' offset. A zero offset yields an empty string.
    ''' </summary>
    Public ReadOnly Property CalledID As String
        Get
            With CallInfo
                Return ExractString(.dwCalledIDOffset, .dwCalledIDSize, .Buffer, 296)
            End With

        End Get
    End Property

    Public ReadOnly Property CalledName As String
        Get
            With CallInfo
                Return ExractString(.dwCalledIDNameOffset, .dwCalledIDNameSize, .Buffer, 296)
            End With

        End Get
    End Property
    Public ReadOnly Property CallerID As String
        Get
            With CallInfo
                Return ExractString(.dwCallerIDOffset, .dwCallerIDSize, .Buffer, 296)
            End With

        End Get
    End Property

    Public ReadOnly Property CallerName As String
        Get
            With CallInfo
                Return ExractString(.dwCallerIDNameOffset, .dwCallerIDNameSize, .Buffer, 296)
            End With

        End Get
    End Property

    Public ReadOnly Property CalledParty As String
        Get
            With CallInfo
                Return ExractString(.dwCalledPartyOffset, .dwCalledPartySize, .Buffer, 296)
            End With

        End Get
    End Property
    Public ReadOnly Property AddressID As Integer
        Get
            With CallInfo
                Return .dwAddressID
            End With
        End Get
    End Property

    Public ReadOnly Property AppName As String
        Get
            With CallInfo
                Return ExractString(.dwAppNameOffset, .dwAppNameSize, .Buffer, 296)
            End With
        End Get
    End Property
    ''' <summary>
    ''' Flag properties cast the raw dw field to the enum type. Bits that the enum does not name
    ''' still come through as numbers.
    ''' </summary>
    Public ReadOnly Property CalledIDFlags As LINECALLPARTYID
        Get
            With CallInfo
                Return .dwCalledIDFlags
            End With
        End Get
    End Property

    Public ReadOnly Property ChargingInfo As String
        Get
            With CallInfo
                Return ExractString(.dwChargingInfoOffset, .dwChargingInfoSize, .Buffer, 296)
            End With
        End Get
    End Property
    Public ReadOnly Property Comment As String
        Get
            With CallInfo
                Return ExractString(.dwCommentOffset, .dwCommentSize, .Buffer, 296)
            End With
        End Get
    End Property
    Public ReadOnly Property ConnectedIDName As String
        Get
            With CallInfo
                Return ExractString(.dwConnectedIDNameOffset, .dwConnectedIDNameSize, .Buffer, 296)
            End With
        End Get
    End Property

    Public ReadOnly Property ConnectedID As String
        Get
            With CallInfo
                Return ExractString(.dwConnectedIDOffset, .dwConnectedIDSize, .Buffer, 296)
            End With
        End Get
    End Property


    Public ReadOnly Property DevSpecific As String
        Get
            With CallInfo
                Return ExractString(.dwDevSpecificOffset, .dwDevSpecificSize, .Buffer, 296)
            End With
        End Get
    End Property

    Public ReadOnly Property DisplayableAddress As String
        Get
            With CallInfo
                Return ExractString(.dwDisplayableAddressOffset, .dwDisplayableAddressSize, .Buffer, 296)
            End With
        End Get
    End Property
    Public ReadOnly Property Display As String
        Get
            With CallInfo
                Return ExractString(.dwDisplayOffset, .dwDisplaySize, .Buffer, 296)
            End With
        End Get
    End Property
    Public ReadOnly Property HighLevelComp As String
        Get
            With CallInfo
                Return ExractString(.dwHighLevelCompOffset, .dwHighLevelCompSize, .Buffer, 296)
            End With
        End Get
    End Property
    Public ReadOnly Property LowLevelComp As String
        Get
            With CallInfo
                Return ExractString(.dwLowLevelCompOffset, .dwLowLevelCompSize, .Buffer, 296)
            End With
        End Get
    End Property
    Public ReadOnly Property RedirectingIDName As String
        Get
            With CallInfo
                Return ExractString(.dwRedirectingIDNameOffset, .dwRedirectingIDNameSize, .Buffer, 296)
            End With
        End Get
    End Property
    Public ReadOnly Property RedirectingID As String
        Get
            With CallInfo
                Return ExractString(.dwRedirectingIDOffset, .dwRedirectingIDSize, .Buffer, 296)
            End With
        End Get
    End Property

    Public ReadOnly Property RedirectionIDName As String
        Get
            With CallInfo
                Return ExractString(.dwRedirectionIDNameOffset, .dwRedirectionIDNameSize, .Buffer, 296)
            End With
        End Get
    End Property

    Public ReadOnly Property RedirectionID As String
        Get
            With CallInfo
                Return ExractString(.dwRedirectionIDOffset, .dwRedirectionIDSize, .Buffer, 296)
            End With
        End Get
    End Property

    Public ReadOnly Property TerminalModes As String
        Get
            With CallInfo
                Return ExractString(.dwTerminalModesOffset, .dwTerminalModesSize, .Buffer, 296)
            End With
        End Get
    End Property

    Public ReadOnly Property UserUserInfo As String
        Get
            With CallInfo
                Return ExractString(.dwUserUserInfoOffset, .dwUserUserInfoSize, .Buffer, 296)
            End With
        End Get
    End Property

    Public ReadOnly Property BearerMode As LINEBEARERMODE
        Get
            With CallInfo
                Return .dwBearerMode
            End With
        End Get
    End Property

    Public ReadOnly Property CallerIDFlags As LINECALLPARTYID
        Get
            With CallInfo
                Return .dwCallerIDFlags
            End With
        End Get
    End Property

    Public ReadOnly Property ConnectedIDFlags As LINECALLPARTYID
        Get
            With CallInfo
                Return .dwConnectedIDFlags
            End With
        End Get
    End Property

    Public ReadOnly Property CallID As Integer
        Get
            With CallInfo
                Return .dwCallID
            End With
        End Get
    End Property

    Public ReadOnly Property CallParamFlags As LINECALLPARAMFLAGS
        Get
            With CallInfo
                Return .dwCallParamFlags
            End With
        End Get
    End Property

    Public ReadOnly Property CallStates As Integer
        Get
            With CallInfo
                Return .dwCallStates
            End With
        End Get
    End Property
    Public ReadOnly Property CompletionID As Integer
        Get
            With CallInfo
                Return .dwCompletionID
            End With
        End Get
    End Property

    Public ReadOnly Property CountryCode As Integer
        Get
            With CallInfo
                Return .dwCountryCode
            End With
        End Get
    End Property

    ''' <summary>
    ''' Returns hLine, the line handle of the call, not a device number. LineDeviceID returns
    ''' dwLineDeviceID.
    ''' </summary>
    Public ReadOnly Property LineID As Integer
        Get
            With CallInfo
                Return .hLine
            End With
        End Get
    End Property


    Public ReadOnly Property LineDeviceID As Integer
        Get
            With CallInfo
                Return .dwLineDeviceID
            End With
        End Get
    End Property

    Public ReadOnly Property MediaMode As LINEMEDIAMODE
        Get
            With CallInfo
                Return .dwMediaMode
            End With
        End Get
    End Property

    Public ReadOnly Property MonitorMediaModes As Integer
        Get
            With CallInfo
                Return .dwMonitorMediaModes
            End With
        End Get
    End Property


    ''' <summary>
    ''' After Refresh, a NeededSize larger than TotalSize means TAPI32 had more data than the
    ''' capacity set in Refresh allowed. Some variable-length strings may then be missing.
    ''' </summary>
    Public ReadOnly Property NeededSize As Integer
        Get
            With CallInfo
                Return .dwNeededSize
            End With
        End Get
    End Property
    Public ReadOnly Property NumMonitors As Integer
        Get
            With CallInfo
                Return .dwNumMonitors
            End With
        End Get
    End Property

    Public ReadOnly Property NumOwners As Integer
        Get
            With CallInfo
                Return .dwNumOwners
            End With
        End Get
    End Property

    Public ReadOnly Property Origin As LINECALLORIGIN
        Get
            With CallInfo
                Return .dwOrigin
            End With
        End Get
    End Property

    Public ReadOnly Property Rate As Integer
        Get
            With CallInfo
                Return .dwRate
            End With
        End Get
    End Property

    Public ReadOnly Property Reason As LINECALLREASON
        Get
            With CallInfo
                Return .dwReason
            End With
        End Get
    End Property
    Public ReadOnly Property RedirectionIDFlags As LINECALLPARTYID
        Get
            With CallInfo
                Return .dwRedirectionIDFlags
            End With
        End Get
    End Property

    Public ReadOnly Property RedirectingIDFlags As LINECALLPARTYID
        Get
            With CallInfo
                Return .dwRedirectingIDFlags
            End With
        End Get
    End Property

    Public ReadOnly Property RelatedCallID As Integer
        Get
            With CallInfo
                Return .dwRelatedCallID
            End With
        End Get
    End Property

    Public ReadOnly Property TotalSize As Integer
        Get
            With CallInfo
                Return .dwTotalSize
            End With
        End Get
    End Property


    Public ReadOnly Property Trunk As Integer
        Get
            With CallInfo
                Return .dwTrunk
            End With
        End Get
    End Property

    Public ReadOnly Property UsedSize As Integer
        Get
            With CallInfo
                Return .dwUsedSize
            End With
        End Get
    End Property

End Class


''' <summary>
''' Holds the status of one call, read with lineGetCallStatus. State, privilege and features come
''' straight from the structure, and DevSpecific is located using a 36-character header.
''' </summary>
Public Class Line_CallStatus
    Friend LineCallStatus As TAPI32.LINECALLSTATUS

    Private _CallID As Integer
    ''' <summary>
    ''' Header length used both to size the request in Refresh and to convert the offset in
    ''' DevSpecific.
    ''' </summary>
    Private _HEADERLENGTH As Integer = 36

    ''' <summary>
    ''' Fills LineCallStatus for the call and logs its state and features. It returns Nothing on
    ''' success or a positive result, and an Exception for a negative TAPI32 result. An exception
    ''' thrown during the query or the logging is traced and returned rather than rethrown, so
    ''' callers test the return value for Nothing.
    ''' </summary>
    Friend Function Refresh(CallID As Integer) As Exception
        Try
            _CallID = CallID
            ' Capacity is the header plus 1024, so 36 + 1024 = 1060 is set before each query.
            LineCallStatus.dwTotalSize = 1024 + _HEADERLENGTH
            Dim lResult As Integer = TAPI32.lineGetCallStatus(CallID, LineCallStatus)
            ' The trace reads CallState and CallFeatures from the structure just passed in. It
            ' runs before the result is checked, so after a failed query it shows whatever the
            ' structure holds.
            TraceInformation("CALLID: " & CallID & " State: " & Me.CallState.ToString & " Features: " & Me.CallFeatures.ToString)
            Return CheckError(lResult, "Line_CallStatus")
        Catch ex As Exception
            TraceError(ex)
            Return ex
        End Try
    End Function
    Public ReadOnly Property CallFeatures As LINECALLFEATURE
        Get
            ' &HFFFFFFF clears the top four bits of the feature mask, so a raw value of &HF0000005
            ' is reported as &H5.
            Return LineCallStatus.dwCallFeatures And CType(&HFFFFFFF, LINECALLFEATURE)
        End Get
    End Property

    Public ReadOnly Property CallPrivilege As LINECALLPRIVILEGE
        Get
            Return LineCallStatus.dwCallPrivilege
        End Get
    End Property

    Public ReadOnly Property CallState As LINECALLSTATE
        Get
            Return LineCallStatus.dwCallState
        End Get
    End Property

    Public ReadOnly Property CallStateMode As Integer
        Get
            Return LineCallStatus.dwCallStateMode
        End Get
    End Property
    ''' <summary>
    ''' Same offset conversion as in Line_CallInfo, but with this structure's 36-character header
    ''' instead of 296.
    ''' </summary>
    Public ReadOnly Property DevSpecific As String
        Get
            With LineCallStatus
                Return ExractString(.dwDevSpecificOffset, .dwDevSpecificSize, .Buffer, _HEADERLENGTH)
            End With
        End Get
    End Property

End Class


''' <summary>
''' Prepares a LINECALLPARAMS structure. Unlike the other two classes, it has no Refresh; its values
''' come from the constructor and the property setters.
''' </summary>
Public Class Line_CallParams

    Friend LineCallParams As TAPI32.LINECALLPARAMS
    Private _LineID As Integer
    Private _HEADERLENGTH As Integer = 180
    ''' <summary>
    ''' dwTotalSize is set to 1868 once, here. If the buffer is still Nothing, InsertString
    ''' allocates it on the first CallingParty set.
    ''' </summary>
    Sub New()

        LineCallParams.dwTotalSize = 1868
    End Sub
    ''' <summary>
    ''' The getter returns an empty string while the offset is zero, as it is in a new instance.
    ''' Each set writes at the same fixed place and repoints offset and size, so a later value
    ''' replaces an earlier one. With a 2048-character buffer created by InsertString, texts longer
    ''' than 2036 characters do not fit.
    ''' </summary>
    Public Property CallingParty As String
        Get
            With LineCallParams
                Return ExractString(.dwCallingPartyIDOffset, .dwCallingPartyIDSize, .Buffer, _HEADERLENGTH)
            End With
        End Get
        Set(value As String)
            With LineCallParams
                InsertString(10, value, .dwCallingPartyIDOffset, .dwCallingPartyIDSize, .Buffer, _HEADERLENGTH)
            End With
        End Set
    End Property
    Public ReadOnly Property DevSpecific As String
        Get
            With LineCallParams
                Return ExractString(.dwDevSpecificOffset, .dwDevSpecificSize, .Buffer, _HEADERLENGTH)
            End With
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes dwMediaMode as a plain Integer, so any combination of media mode bits is
    ''' stored as given.
    ''' </summary>
    Public Property MediaMode As Integer
        Get
            Return LineCallParams.dwMediaMode
        End Get
        Set(value As Integer)
            LineCallParams.dwMediaMode = value
        End Set
    End Property

End Class

''' <summary>
''' Helpers shared by the three wrapper classes: reading and writing strings in the trailing
''' character buffers, and converting TAPI32 result codes.
''' </summary>
Module HelpFunctions
    ''' <summary>
    ''' Subtracting HEADERLENGTH from Offset gives a zero-based Buffer index, and the +1 makes it a
    ''' 1-based Mid position. Size counts the terminating null, which Size - 1 leaves out. Example:
    ''' Offset 300, Size 6 and header 296 give Mid(Buffer, 5, 5), which is Buffer(4) to Buffer(8).
    ''' </summary>
    Public Function ExractString(Offset As Integer, Size As Integer, Buffer As Char(), ByVal HEADERLENGTH As Integer) As String

        ' A zero offset means the field carries no text, so Buffer is not touched and an empty
        ' string is returned.
        If Offset > 0 Then
            Return Mid(Buffer, Offset - HEADERLENGTH + 1, Size - 1)
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Writes Text into Buffer starting at index PrefOffset + 1 and sets Offset and Size so that
    ''' ExractString can find it again. For example, with PrefOffset 10 and header 180, Offset
    ''' becomes 191, ExractString starts at Mid position 12, and that is Buffer(11). When Buffer is
    ''' Nothing, a 2048-character buffer is created first. Size is the text length plus one for the
    ''' null terminator written after it. The return value is the text length.
    ''' </summary>
    Public Function InsertString(ByVal PrefOffset As Integer, ByVal Text As String, ByRef Offset As Integer, ByRef Size As Integer, ByRef Buffer As Char(), ByVal HEADERLENGTH As Integer) As Integer
        If Buffer Is Nothing Then
            Buffer = CType(Array.CreateInstance(GetType(Char), 2048), Char())
        End If
        Offset = PrefOffset + HEADERLENGTH + 1
        For iLetter = 0 To Text.Length - 1
            Buffer(PrefOffset + iLetter + 1) = Text.Chars(iLetter)
        Next
        ' The null sits right after the text and is counted in Size, so ExractString, reading Size
        ' - 1 characters, stops just before it.
        Buffer(PrefOffset + Text.Length + 1) = ChrW(0)
        Size = Text.Length + 1
        Return Text.Length

    End Function

    ''' <summary>
    ''' OK returns Nothing. A negative code is an error: its exception text joins FunctionName, the
    ''' enum name and the number, so a code of -5 from Line_CallStatus reads as "Line_CallStatus: "
    ''' followed by the enum name, " - " and -5. A positive value, which TAPI32 uses for
    ''' asynchronous request identifiers, is logged as information and also returns Nothing.
    ''' </summary>
    Friend Function CheckError(ByRef LineError As TAPI32.LINEERR, ByRef FunctionName As String, Optional LogLevel As System.Diagnostics.TraceLevel = TraceLevel.Error) As Exception


        If LineError = TAPI32.LINEERR.OK Then
            Return Nothing
        ElseIf LineError < 0 Then
            Dim lException = New Exception(FunctionName & ": " & LineError.ToString & " - " & CInt(LineError))
            ' Only TraceLevel.Warning logs as a warning. Every other level, including the default
            ' Error, logs as an error, and both use the Log_Only display type.
            If LogLevel = TraceLevel.Warning Then
                TraceWarning("TAPI", lException, Log.TraceMessage.DisplayTypes.Log_Only)
            Else
                TraceError("TAPI", FunctionName, lException, Log.TraceMessage.DisplayTypes.Log_Only)

            End If
            Return lException
        Else
            ' Positive results are logged but not treated as failures, so the caller gets Nothing
            ' just as for OK.
            TraceInformation("Result of " & FunctionName & ": " & CInt(LineError))
            Return Nothing
        End If


    End Function


End Module

End Namespace
