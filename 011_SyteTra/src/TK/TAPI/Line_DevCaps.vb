Imports System.Runtime.InteropServices
Imports System.Text
Namespace TK.TAPI

#Region "SUB-Class"
    ''' <summary>
    ''' Capabilities of one address on a line, as last read by Refresh. Every property reads
    ''' LineAddressCaps, so each value is whatever the latest successful lineGetAddressCaps call
    ''' left there. A failed Refresh does not clear earlier values.
    ''' </summary>
    Public Class Line_AddressCaps
        Friend LineAddressCaps As New TAPI32.LINEADDRESSCAPS
        ''' <summary>
        ''' Passed to ExractString along with every offset and size. TAPI counts the offsets of
        ''' variable-length data from the start of the whole structure, so this value has to match
        ''' the size of the fixed part of LINEADDRESSCAPS as declared in TAPI32.
        ''' </summary>
        Private _HEADERLENGTH As Integer = 180



#Region "Methods"
        ''' <summary>
        ''' Refreshes this instance.
        ''' (includes lineNegotiateAPIVersion)
        ''' </summary>
        ''' <returns>System.Exception.</returns>
        Public Function Refresh(ByVal LineApp As Integer, ByVal DeviceID As Integer, ByVal AddressId As Integer) As System.Exception
            Try
                ' Stored before negotiation, so DeviceID reports the requested device even when
                ' the rest of Refresh fails and the caps still belong to an earlier call.
                _DeviceID = DeviceID
                Dim ApiVersion As Integer = 0
                Dim extensionID As TAPI32.LINEEXTENSIONID
                Dim r As Integer
                ' Extension version 0 asks for no provider-specific extension, so only the
                ' standard TAPI fields are filled.
                Dim ExtVerion As Integer = 0
                ' 131072 is &H20000: high word 2, low word 0, which TAPI reads as version 2.0.
                ' Both the lowest and highest acceptable version are set to it, so negotiation
                ' succeeds only if the device supports exactly 2.0. ApiVersion then holds 131072
                ' and is passed on to lineGetAddressCaps.
                Dim err As TAPI32.LINEERR = TAPI32.lineNegotiateAPIVersion(LineApp, DeviceID, T_Line.TAPI_VERSION_LOW, T_Line.TAPI_VERSION_HIGH, ApiVersion, extensionID)

                If err = TAPI32.LINEERR.OK Then
                    ' TAPI reads dwTotalSize to learn how many bytes of the structure it may fill.
                    ' It is set again before every call because the same structure is reused
                    ' across refreshes. 2228 equals 180 + 2048, the header length plus 2048. Keep
                    ' it, _HEADERLENGTH and the size of TAPI32.LINEADDRESSCAPS in step, or the
                    ' string properties will read from the wrong place.
                    Me.LineAddressCaps.dwTotalSize = 2228 '          'Fester wert aus tapi32 entnommen
                    r = TAPI32.lineGetAddressCaps(LineApp, DeviceID, AddressId, ApiVersion, ExtVerion, Me.LineAddressCaps)
                    ' CheckError turns the TAPI return code into the method result, under the name
                    ' shown in the message.
                    Return HelpFunctions.CheckError(CType(r, TAPI32.LINEERR), "lineGetAdressCaps")
                Else
                    Return New Exception("lineNegotiateAPIVersion: " & err.ToString)
                End If
            Catch EX As Exception
                ' Any exception, including one raised while marshalling the structure, is handed
                ' back as the return value rather than thrown. A caller that ignores the result
                ' will not notice the failure.
                Return EX
            End Try
        End Function

#End Region

#Region "Properties"

        Private _DeviceID As Integer
        ''' <summary>
        ''' Gets the device ID.
        ''' </summary>
        ''' <value>The device ID.</value>
        Public ReadOnly Property DeviceID As Integer
            Get
                Return _DeviceID
            End Get
        End Property

        ''' <summary>
        ''' Gets the AddrCapFlags.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.</value>
        Public ReadOnly Property AddrCapFlags() As Integer
            Get
                Return LineAddressCaps.dwAddrCapFlags
            End Get
        End Property

        ''' <summary>
        ''' Gets the supplementary services that can be invoked by the specified address when lineDial or lineSetupTransfer is called.
        ''' </summary>
        ''' <value>One of the following LINEADDRFEATURE-constants:			
        ''' LAF_FORWARD,
        ''' LAF_MAKECALL,
        ''' LAF_PICKUP,
        ''' LAF_SETMEDIACONTROL,
        ''' LAF_SETTERMINAL,
        ''' LAF_SETUPCONF,
        ''' LAF_SETUPTRANSFER,
        ''' LAF_UNPARK,
        ''' LAF_PARK.</value>
        Public ReadOnly Property AddressFeatures() As Public_Enums.LINEADDRFEATURE
            Get
                Return LineAddressCaps.dwAddressFeatures
            End Get
        End Property

        ''' <summary>
        ''' Gets the address on the given line device
        ''' </summary>
        ''' <value>A null-terminated ASCII string containing the specified line (not call) address.</value>
        Public ReadOnly Property Address() As String
            Get
                With LineAddressCaps
                    ' Reads the address string from Buffer using TAPI's offset and size together
                    ' with the 180-byte header. A zero size from the provider means no address is
                    ' reported.
                    Return HelpFunctions.ExractString(.dwAddressOffset, .dwAddressSize, .Buffer, _HEADERLENGTH)
                End With
            End Get
        End Property

        ''' <summary>
        ''' Gets the line address states
        ''' </summary>
        ''' <value>One of the following LINESTATUS-Values:
        ''' LAS_FULLTARGET,
        ''' LAS_MAYTARGET,
        ''' LAS_NOFORWARDOPERATION,
        ''' LAS_OUTSTANDINGNOTIFY.</value>
        Public ReadOnly Property AddressStates() As Integer
            Get
                Return LineAddressCaps.dwAddressStates
            End Get
        End Property

        ''' <summary>
        ''' Gets the sharing-mode
        ''' </summary>
        ''' <value>one of the following LINEADDRESSSHARING-values:
        ''' LINEADDRESSSHARING_PRIVATE,
        ''' LINEADDRESSSHARING_BRIDGEDEXCL,
        ''' LINEADDRESSSHARING_BRIDGEDNEW,
        ''' LINEADDRESSSHARING_BRIDGEDSHARED,
        ''' LINEADDRESSSHARING_MONITORED.</value>
        Public ReadOnly Property AddressSharing() As Integer
            Get
                Return LineAddressCaps.dwAddressSharing
            End Get
        End Property

        ''' <summary>
        ''' Gets the busy modes
        ''' </summary>
        ''' <value>One of the following LINEBUSYMODE-Values:
        ''' LINEBUSYMODE_ZZDONOTUSE,
        ''' LINEBUSYMODE_BUSY,
        ''' LINEBUSYMODE_TROUBLE.</value>
        Public ReadOnly Property BusyModes() As Public_Enums.LINEBUSYMODE
            Get
                Return LineAddressCaps.dwBusyModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the call completion events that can be requested by the specified address through lineSetCallCompletionCond.
        ''' </summary>
        ''' <value>One of the following LINECALLCOMPLCOND-values:
        ''' LINECALLCOMPLCOND_BUSY,
        ''' LINECALLCOMPLCOND_NOANSWER.</value>
        Public ReadOnly Property CallCompletionConds() As Public_Enums.LINECALLCOMPLCOND
            Get
                Return LineAddressCaps.dwCallCompletionConds
            End Get
        End Property

        ''' <summary>
        ''' Gets the call completion modes that can be requested by the specified address through lineCompleteCall when a request is successful.
        ''' </summary>
        ''' <value>One or more of the following LINECALLCOMPLMODE values:
        ''' LINECALLCOMPLMODE_CAMPON,
        ''' LINECALLCOMPLMODE_CALLBACK,
        ''' LINECALLCOMPLMODE_INTRUDE,
        ''' LINECALLCOMPLMODE_MESSAGE.</value>
        Public ReadOnly Property CallCompletionModes() As Public_Enums.LINECALLCOMPLMODE
            Get
                Return LineAddressCaps.dwCallCompletionModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the flags indicating the formats available for reporting the called-ID  of outgoing calls.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-intege value.
        ''' One or more of the following LINECALLPARAMFLAGS values:
        ''' LINECALLPARAMFLAGS_BLOCKID,
        ''' LINECALLPARAMFLAGS_NOTPRESENT,
        ''' LINECALLPARAMFLAGS_PRESENTATIONALLOWED,
        ''' LINECALLPARAMFLAGS_RESTRICTED,
        ''' LINECALLPARAMFLAGS_UNAVAIL,
        ''' .</value>
        Public ReadOnly Property CalledIDFlags() As Integer
            Get
                Return LineAddressCaps.dwCalledIDFlags
            End Get
        End Property

        ''' <summary>
        ''' Gets the flags indicating the formats available for reporting the caller ID of incoming calls.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-intege value.
        ''' One or more of the following LINECALLPARAMFLAGS values:
        ''' LINECALLPARAMFLAGS_BLOCKID,
        ''' LINECALLPARAMFLAGS_NOTPRESENT,
        ''' LINECALLPARAMFLAGS_PRESENTATIONALLOWED,
        ''' LINECALLPARAMFLAGS_RESTRICTED,
        ''' LINECALLPARAMFLAGS_UNAVAIL.</value>
        Public ReadOnly Property CallerIDFlags() As Public_Enums.LINEFEATURE
            Get
                Return LineAddressCaps.dwCallerIDFlags
            End Get
        End Property

        ''' <summary>
        ''' Gets the API functions that the specified address can perfom in calls
        ''' </summary>
        ''' <value>One or more of the following LINECALLFEATURE-values:
        ''' LINECALLFEATURE_ACCEPT,
        ''' LINECALLFEATURE_ADDTOCONF,
        ''' LINECALLFEATURE_ANSWER,
        ''' LINECALLFEATURE_BLINDTRANSFER,
        ''' LINECALLFEATURE_COMPLETECALL,
        ''' LINECALLFEATURE_COMPLETETRANSF,
        ''' LINECALLFEATURE_DIAL,
        ''' LINECALLFEATURE_DROP,
        ''' LINECALLFEATURE_GATHERDIGITS,
        ''' LINECALLFEATURE_GENERATEDIGITS,
        ''' LINECALLFEATURE_GENERATETONE,
        ''' LINECALLFEATURE_HOLD,
        ''' LINECALLFEATURE_MONITORDIGITS,
        ''' LINECALLFEATURE_MONITORMEDIA,
        ''' LINECALLFEATURE_MONITORTONES,
        ''' LINECALLFEATURE_PARK,
        ''' LINECALLFEATURE_PICKUP,
        ''' LINECALLFEATURE_PREPAREADDTOCONF,
        ''' LINECALLFEATURE_REDIRECT,
        ''' LINECALLFEATURE_REMOVEFROMCONF,
        ''' LINECALLFEATURE_SECURECALL,
        ''' LINECALLFEATURE_SENDUSERUSER,
        ''' LINECALLFEATURE_SETCALLDATA,
        ''' LINECALLFEATURE_SETCALLPARAMS,
        ''' LINECALLFEATURE_SETMEDIACONTROL,
        ''' LINECALLFEATURE_SETTERMINAL,
        ''' LINECALLFEATURE_SETUPCONF,
        ''' LINECALLFEATURE_SETUPTRANSFER,
        ''' LINECALLFEATURE_SWAPHOLD,
        ''' LINECALLFEATURE_UNHOLD,
        ''' LINECALLFEATURE_RELEASEUSERUSERINFO.</value>
        Public ReadOnly Property CallFeatures() As Public_Enums.LINECALLFEATURE
            Get
                Return LineAddressCaps.dwCallFeatures
            End Get
        End Property

        ''' <summary>
        ''' Gets the call information that the address can recieve. It is zero if no call information
        ''' </summary>
        ''' <value>One or more ok the following ALINECALLINFOSTATE-bits:
        ''' LINECALLINFOSTATE_APPSPECIFIC,
        ''' LINECALLINFOSTATE_BEARERMODE,
        ''' LINECALLINFOSTATE_CALLEDID,
        ''' LINECALLINFOSTATE_CALLEDPARTY,
        ''' LINECALLINFOSTATE_CALLID,
        ''' LINECALLINFOSTATE_CALLERID,
        ''' LINECALLINFOSTATE_CALLINGPARTY,
        ''' LINECALLINFOSTATE_COMPLETIONID,
        ''' LINECALLINFOSTATE_CONNECTEDID,
        ''' LINECALLINFOSTATE_DEVSPECIFIC,
        ''' LINECALLINFOSTATE_DIALPARAMS,
        ''' LINECALLINFOSTATE_DISPLAY,
        ''' LINECALLINFOSTATE_HIGHLEVELCOMP,
        ''' LINECALLINFOSTATE_LOWLEVELCOMP,
        ''' LINECALLINFOSTATE_MEDIAMODE,
        ''' LINECALLINFOSTATE_MONITORMODES,
        ''' LINECALLINFOSTATE_NUMMONITORS,
        ''' LINECALLINFOSTATE_NUMOWNERDECR,
        ''' LINECALLINFOSTATE_NUMOWNERINCR,
        ''' LINECALLINFOSTATE_NUMMONITORS,
        ''' LINECALLINFOSTATE_ORIGIN,
        ''' LINECALLINFOSTATE_OTHER,
        ''' LINECALLINFOSTATE_OTHER,
        ''' LINECALLINFOSTATE_REASON,
        ''' LINECALLINFOSTATE_RECALLI,
        ''' LINECALLINFOSTATE_REDIRECTIONID,
        ''' LINECALLINFOSTATE_REDIRECTINGID,
        ''' LINECALLINFOSTATE_REDIRECTINGPARTY,
        ''' LINECALLINFOSTATE_REDIRECTINGID,
        ''' LINECALLINFOSTATE_ROUTINGINFO,
        ''' LINECALLINFOSTATE_STATUS,
        ''' LINECALLINFOSTATE_TARGET,
        ''' LINECALLINFOSTATE_TREATMENT,
        ''' LINECALLINFOSTATE_USERUSERINFO.</value>
        Public ReadOnly Property CallInfoStates() As Public_Enums.LINECALLINFOSTATE
            Get
                Return LineAddressCaps.dwCallInfoStates
            End Get
        End Property

        ''' <summary>
        ''' Gets the states that the calls can experience for the address
        ''' </summary>
        ''' <value>WValues of the first 10 call-states.</value>
        Public ReadOnly Property CallStates() As Public_Enums.LINECALLSTATE
            Get
                Return LineAddressCaps.dwCallStates
            End Get
        End Property

        ''' <summary>
        ''' Gets the completion ID variable
        ''' </summary>
        ''' <value>A null-terminated ANSI string containing the ID.</value>
        Public ReadOnly Property CompletionMsgText() As String
            Get
                With Me.LineAddressCaps

                    ' Completion messages are NumCompletionMessages entries of
                    ' CompletionMsgTextEntrySize bytes each, all returned here as one string.
                    Return HelpFunctions.ExractString(.dwCompletionMsgTextOffset, .dwCompletionMsgTextSize, .Buffer, _HEADERLENGTH)



                End With
            End Get

        End Property

        ''' <summary>
        ''' Gets the size of a single completion message entry
        ''' </summary>
        ''' <value>The size of a single completion message entry, in bytes.</value>
        Public ReadOnly Property CompletionMsgTextEntrySize() As Integer
            Get
                Return LineAddressCaps.dwCompletionMsgTextEntrySize
            End Get
        End Property

        ''' <summary>
        ''' Gets the formats available for reporting the connected ID of incoming or outgoing calls
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.
        ''' One or more of the following LINECALLPARAMFLAGS-values:
        ''' LINECALLPARAMFLAGS_BLOCKID,
        ''' LINECALLPARAMFLAGS_NOTPRESENT,
        ''' LINECALLPARAMFLAGS_PRESENTATIONALLOWED,
        ''' LINECALLPARAMFLAGS_RESTRICTED,
        ''' LINECALLPARAMFLAGS_UNAVAIL.	</value>
        Public ReadOnly Property dwConnectedIDFlags() As Integer
            Get
                Return LineAddressCaps.dwConnectedIDFlags
            End Get
        End Property

        ''' <summary>
        ''' Gets the device specific information that is of interest to specific unmodified applications that are written to take advantage of it
        ''' </summary>
        ''' <value>Implementation details.</value>
        Public ReadOnly Property DevSpecific() As String
            Get
                With Me.LineAddressCaps
                    Return HelpFunctions.ExractString(.dwDevSpecificOffset, .dwDevSpecificSize, .Buffer, _HEADERLENGTH)
                End With
            End Get
        End Property

        ''' <summary>
        ''' Gets the dial tones that the address can generate. Applications can test for dial tones by calling the lineGetID function with a "tone/" prefix.
        ''' </summary>
        ''' <value>One of the following LINEDIALTONEMODE values:
        ''' LINEDIALTONEMODE_EXTERNAL,
        ''' LINEDIALTONEMODE_INTERNAL,
        ''' LINEDIALTONEMODE_INTERNAL2,
        ''' LINEDIALTONEMODE_NORMAL,
        ''' LINEDIALTONEMODE_SPECIAL.</value>
        Public ReadOnly Property DialToneModes() As Public_Enums.LINEDIALTONEMODE
            Get
                Return LineAddressCaps.dwDialToneModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the disconnect modes that the address supports in the lineDrop function.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.
        ''' Zero or more	 of the following LINEDISCONNECTMODE values:
        ''' LINEDISCONNECTMODE_ACCEPTED,
        ''' LINEDISCONNECTMODE_AGENTRELEASED,
        ''' LINEDISCONNECTMODE_BADADDRESS,
        ''' LINEDISCONNECTMODE_BLOCKED,
        ''' LINEDISCONNECTMODE_BUSY,
        ''' LINEDISCONNECTMODE_CANCELLED,
        ''' LINEDISCONNECTMODE_DESTBLOCKED,
        ''' LINEDISCONNECTMODE_DNDBUSY,
        ''' LINEDISCONNECTMODE_FORWARDED,
        ''' LINEDISCONNECTMODE_INCOMPATIBLE,
        ''' LINEDISCONNECTMODE_NOANSWER,
        ''' LINEDISCONNECTMODE_NOCALLBACK,
        ''' LINEDISCONNECTMODE_NORMAL,
        ''' LINEDISCONNECTMODE_NUMBERCHANGED,
        ''' LINEDISCONNECTMODE_OUTOFORDER,
        ''' LINEDISCONNECTMODE_PICKUP,
        ''' LINEDISCONNECTMODE_QUEFULL,
        ''' LINEDISCONNECTMODE_REJECT,
        ''' LINEDISCONNECTMODE_TEMPFAILURE,
        ''' LINEDISCONNECTMODE_UNAVAIL,
        ''' LINEDISCONNECTMODE_UNKNOWN.</value>
        Public ReadOnly Property DisconnectModes() As Public_Enums.LINEDISCONNECTMODE
            Get
                Return LineAddressCaps.dwDisconnectModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the call-forwarding modes supported for the address.
        ''' </summary>
        ''' <value>One or more of the following LINEFORWARDMODE values:
        ''' LINEFORWARDMODE_BUSY,
        ''' LINEFORWARDMODE_BUSYEXTERNAL,
        ''' LINEFORWARDMODE_BUSYINTERNAL,
        ''' LINEFORWARDMODE_BUSYNA,
        ''' LINEFORWARDMODE_BUSYNAEXTERNAL,
        ''' LINEFORWARDMODE_BUSYNAINTERNAL,
        ''' LINEFORWARDMODE_BUSYINTERNAL,
        ''' LINEFORWARDMODE_UNCOND,
        ''' LINEFORWARDMODE_UNCONDEXTERNAL,
        ''' LINEFORWARDMODE_UNCONDINTERNAL,
        ''' LINEFORWARDMODE_UNKNOWN, LINEFORWARDMODE_UNKNOWNEXTERNAL,
        ''' LINEFORWARDMODE_UNKNOWNINTERNAL.</value>
        Public ReadOnly Property ForwardModes() As Public_Enums.LINEFORWARDMODE
            Get
                Return LineAddressCaps.dwForwardModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the device ID of the line to which the address specified belongs.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.</value>
        Public ReadOnly Property LineDeviceID() As Integer
            Get
                Return LineAddressCaps.dwLineDeviceID
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of outstanding call completion requests allowed for the specified address.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.</value>
        Public ReadOnly Property MaxCallCompletions() As Integer
            Get
                Return LineAddressCaps.dwMaxCallCompletions
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of forwarding entries allowed for the address
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.</value>
        Public ReadOnly Property MaxForwardEntries() As Integer
            Get
                Return LineAddressCaps.dwMaxForwardEntries
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of rings of non-answer for incoming calls forwarded by the address	
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.</value>
        Public ReadOnly Property MaxFwdNumRings() As Integer
            Get
                Return LineAddressCaps.dwMaxFwdNumRings
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of active calls that can exist simultaneously on the specified address.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.</value>
        Public ReadOnly Property MaxNumActiveCalls() As Integer
            Get
                Return LineAddressCaps.dwMaxNumActiveCalls
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of calls that can exist on the specified address in a single conference.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer values; zero indicates maximum number of conference calls not enabled.</value>
        Public ReadOnly Property MaxNumConference() As Integer
            Get
                Return LineAddressCaps.dwMaxNumConference
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of on-hold calls that can exist simultaneously on the specified address.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer values.</value>
        Public ReadOnly Property MaxNumOnHoldCalls() As Integer
            Get
                Return LineAddressCaps.dwMaxNumOnHoldCalls
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of on-hold-pending calls that can exist simultaneously on the specified address.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value</value>
        Public ReadOnly Property MaxNumOnHoldPendingCalls() As Integer
            Get
                Return LineAddressCaps.dwMaxNumOnHoldPendingCalls
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of transfer requests of calls that can originate with or terminate on this address.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.</value>
        Public ReadOnly Property MaxNumTransConf() As Integer
            Get
                Return LineAddressCaps.dwMaxNumTransConf
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of specific-caller or specific-called forwarding entries allowed for the address.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.</value>
        Public ReadOnly Property MaxSpecificEntries() As Integer
            Get
                Return LineAddressCaps.dwMaxSpecificEntries
            End Get
        End Property

        ''' <summary>
        ''' Gets the minumum number of rings of non-answer for incoming calls forwarded by the address
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.</value>
        Public ReadOnly Property MinFwdNumRings() As Integer
            Get
                Return LineAddressCaps.dwMinFwdNumRings
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of completion-ID message names for the address.
        ''' </summary>
        ''' <value>The number of completion message names. </value>
        Public ReadOnly Property NumCompletionMessages() As Integer
            Get
                Return LineAddressCaps.dwNumCompletionMessages
            End Get
        End Property

        ''' <summary>
        ''' Gets the park modes supported for the address.
        ''' </summary>
        ''' <value>One or more of the following LINEPARKMODEvalues:
        ''' LINEPARKMODE_DIRECTED,
        ''' LINEPARKMODE_NONDIRECTED.	</value>
        Public ReadOnly Property [ParkModes]() As Public_Enums.LINEPARKMODE
            Get
                Return LineAddressCaps.dwParkModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the formats available for reporting the redirectiing ID of outgoing calls.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-intege value.
        ''' One or more of the following LINECALLPARAMFLAGS values:
        ''' LINECALLPARAMFLAGS_BLOCKID,
        ''' LINECALLPARAMFLAGS_NOTPRESENT,
        ''' LINECALLPARAMFLAGS_PRESENTATIONALLOWED,
        ''' LINECALLPARAMFLAGS_RESTRICTED,
        ''' LINECALLPARAMFLAGS_UNAVAIL.</value>
        Public ReadOnly Property RedirectingIDFlags() As Integer
            Get
                Return LineAddressCaps.dwRedirectingIDFlags
            End Get
        End Property

        ''' <summary>
        ''' Gets the formats available for reporting the redirectiing ID of outgoing calls.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-intege value.
        ''' One or more of the following LINECALLPARAMFLAGS values:
        ''' LINECALLPARAMFLAGS_BLOCKID,
        ''' LINECALLPARAMFLAGS_NOTPRESENT,
        ''' LINECALLPARAMFLAGS_PRESENTATIONALLOWED,
        ''' LINECALLPARAMFLAGS_RESTRICTED,
        ''' LINECALLPARAMFLAGS_UNAVAIL.</value>
        Public ReadOnly Property RedirectionIDFlags() As Integer
            Get
                Return LineAddressCaps.dwRedirectionIDFlags
            End Get
        End Property

        ''' <summary>
        ''' Gets the remove-from-conference modes that the address supports in the lineRemoveFromConference function.
        ''' </summary>
        ''' <value>Zero or more of the following LINEREMOVEFROMCONF values:
        ''' LINEREMOVEFROMCONF_NONE,
        ''' LINEREMOVEFROMCONF_LAST,
        ''' LINEREMOVEFROMCONF_ANY.</value>
        Public ReadOnly Property RemoveFromConfCaps() As Public_Enums.LINEREMOVEFROMCONF
            Get
                Return LineAddressCaps.dwRemoveFromConfCaps
            End Get
        End Property

        ''' <summary>
        ''' Gets the current state of the conference call when a participant can be removed from the conference call.
        ''' </summary>
        ''' <value>One of the following LINECALLSTATE values:
        ''' LINECALLSTATE_CONFERENCED,
        ''' LINECALLSTATE_CONNECTED,
        ''' LINECALLSTATE_DIALING,
        ''' LINECALLSTATE_PROCEEDING,
        ''' LINECALLSTATE_RINGBACK,
        ''' LINECALLSTATE_RINGING.</value>
        Public ReadOnly Property RemoveFromConfState() As Integer
            Get
                Return LineAddressCaps.dwRemoveFromConfState
            End Get
        End Property

        ''' <summary>
        ''' Gets the special information value.
        ''' </summary>
        ''' <value>The 32-bit, unsigned-integer value.</value>
        Public ReadOnly Property SpecialInfo() As Integer
            Get
                Return LineAddressCaps.dwSpecialInfo
            End Get
        End Property

        ''' <summary>
        ''' Gets the transfer modes supported for the address.
        ''' </summary>
        ''' <value>One or more of the following LINETRANSFERMODE values:
        ''' LINETRANSFERMODE_BLINDTRANSFER,
        ''' LINETRANSFERMODE_CONFERENCE,
        ''' LINETRANSFERMODE_TRANSFER.</value>
        Public ReadOnly Property TransferModes() As Public_Enums.LINETRANSFERMODE
            Get
                Return LineAddressCaps.dwTransferModes
            End Get
        End Property

#End Region

    End Class
    ''' <summary>
    ''' Status of one opened line as last read by Refresh. Unlike the capability classes, these
    ''' values change while the line is in use, so a caller has to refresh them to see current
    ''' counts and flags.
    ''' </summary>
    Public Class Line_DevStatus
        Friend LineDevStatus As New TAPI32.LINEDEVSTATUS
        Private _LineID As Integer

#Region "Methods"
        ''' <summary>
        ''' Unlike the other Refresh methods, no version is negotiated here. lineGetLineDevStatus
        ''' takes an opened line handle, which carries the version it was opened with. LineID must
        ''' therefore be such a handle, not a device ID.
        ''' </summary>
        Friend Function Refresh(ByVal LineID As Integer) As System.Exception

            Me._LineID = LineID
            ' 600 equals 88 + 512, the header length used by the string properties below plus 512.
            ' Change it together with those 88s and the TAPI32 declaration.
            Me.LineDevStatus.dwTotalSize = 600 '                      'Fester wert aus tapi32 entnommen
            Dim retVal As Integer = TAPI32.lineGetLineDevStatus(LineID, Me.LineDevStatus)
            ' TAPI error codes are negative. On a failing call, dwNeededSize is logged so that a
            ' dwTotalSize too small for the provider's data can be recognised.
            If retVal < 0 Then
                Logging.TraceInformation("Line_DevStatus- Needed Size: " & Me.LineDevStatus.dwNeededSize)
            End If
            ' CheckError is also called on success, so the method result always comes from it. The
            ' log line above only adds the needed size.
            Return HelpFunctions.CheckError(CType(retVal, TAPI32.LINEERR), "Line_DevStatus")
        End Function

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the device's battery status
        ''' </summary>
        ''' <value>The status of the handset's battery from zero the LINEBATTERYLEVEL_FULL; the value can be compared wirh values.</value>
        Public ReadOnly Property BatteryLevel() As Integer
            Get
                ' Like every property here, this returns the value from the most recent Refresh.
                ' Nothing is re-read from TAPI on access.
                Return Me.LineDevStatus.dwBatteryLevel
            End Get
        End Property

        ''' <summary>
        ''' Gets the device specific vraibel
        ''' </summary>
        ''' <value>Device specific information.</value>
        Public ReadOnly Property DevSpecific() As String
            Get
                With Me.LineDevStatus

                    ' 88 is the header length for LINEDEVSTATUS. It is written out in each string
                    ' property of this class rather than kept in a field, so all of them must
                    ' change together with dwTotalSize.
                    Return HelpFunctions.ExractString(.dwDevSpecificOffset, .dwDevSpecificSize, .Buffer, 88)

                End With
            End Get
        End Property

        ''' <summary>
        ''' Gets the various status of the device
        ''' </summary>
        ''' <value>One or more of the following LINEDEVSTATUSFLAGS values:
        ''' LINEDEVSTATUSFLAGS_CONNECTED,
        ''' LINEDEVSTATUSFLAGS_INSERVICE,
        ''' LINEDEVSTATUSFLAGS_LOCK,
        ''' LINEDEVSTATUSFLAGS_MSGWAIT.</value>
        Public ReadOnly Property DevStatusFlags() As Public_Enums.LINEDEVSTATUSFLAGS
            Get
                Return LineDevStatus.dwDevStatusFlags
            End Get
        End Property

        ''' <summary>
        ''' Gets a bit-array indicating the groupd of supplementary services and capabilities available
        ''' </summary>
        ''' <value>One or more of the following LINEFEATURE-values:
        ''' LINEFEATURE_ADDADDRESS,
        ''' LINEFEATURE_FORWARD,
        ''' LINEFEATURE_GENERATEDIGITS,
        ''' LINEFEATURE_GENERATETONE,
        ''' LINEFEATURE_MONITORDIGITS,
        ''' LINEFEATURE_MONITORTONES,
        ''' LINEFEATURE_SETLINEDEVSTATUS.	</value>
        Public ReadOnly Property LineFeatures() As Public_Enums.LINEFEATURE
            Get
                Return LineDevStatus.dwLineFeatures
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of currently active call-appearances on the available call-appearances on the line.
        ''' </summary>
        ''' <value>The numer of active call-appearances.</value>
        Public ReadOnly Property NumActiveCalls() As Integer
            Get
                Return Me.LineDevStatus.dwNumActiveCalls
            End Get
        End Property

        ''' <summary>
        ''' Gets the current number of outstanding call completions.
        ''' </summary>
        ''' <value>The current number of outstanding call completions.</value>
        Public ReadOnly Property NumCallCompletions() As Integer
            Get
                Return Me.LineDevStatus.dwNumCallCompletions
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of on-hold call-appearances
        ''' </summary>
        ''' <value>The number of on-hold call-appearances.</value>
        Public ReadOnly Property NumOnHoldCalls() As Integer
            Get
                Return Me.LineDevStatus.dwNumOnHoldCalls
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of on-hold-pending call-appearances
        ''' </summary>
        ''' <value>Returns The number of on-hold-pending call-appearances.</value>
        Public ReadOnly Property NumOnHoldPendCalls() As Integer
            Get
                Return Me.LineDevStatus.dwNumOnHoldPendCalls
            End Get
        End Property

        ''' <summary>
        ''' Gets a number of times the line has been opened for service.
        ''' </summary>
        ''' <value>Number of times that the line has been opened for service.</value>
        Public ReadOnly Property NumOpens() As Integer
            Get
                Return LineDevStatus.dwNumOpens
            End Get
        End Property

        ''' <summary>
        ''' Gets the various API available media modes
        ''' </summary>
        ''' <value>One of more avaibles OC LINEMEDIAMODE values.</value>
        Public ReadOnly Property OpenMediaModes() As Integer
            Get
                Return Me.LineDevStatus.dwOpenMediaModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the which ringing pattern is being generated.
        ''' </summary>
        ''' <value>Number of the different ringing pattern if more than one type are supported.</value>
        Public ReadOnly Property RingMode() As Integer
            Get
                Return Me.LineDevStatus.dwRingMode
            End Get
        End Property

        ''' <summary>
        ''' Gets a valye in whichh Volume or gain control for the microphone.
        ''' </summary>
        ''' <value>Volume or gain control setting for the microphone.</value>
        Public ReadOnly Property SignalLevel() As Integer
            Get
                Return Me.LineDevStatus.dwSignalLevel
            End Get
        End Property


        ''' <summary>
        ''' Gets the various terminal modes supported
        ''' </summary>
        ''' <value>One or more of the following LINETERMMODE values:		
        ''' LINETERMMODE_BUTTONS,
        ''' LINETERMMODE_DISPLAY,
        ''' LINETERMMODE_HOOKSWITCH,
        ''' LINETERMMODE_LAMPS,
        ''' LINETERMMODE_MEDIABIDIRECT,
        ''' LINETERMMODE_MEDIATOLINE,
        ''' LINETERMMODE_MEDIAFROMLINE,
        ''' LINETERMMODE_RINGER.	</value>
        Public ReadOnly Property TerminalModes() As String
            Get
                With Me.LineDevStatus

                    ' TerminalModes is read from the variable part of LINEDEVSTATUS through its
                    ' offset and size, using the 88-byte header.
                    Return HelpFunctions.ExractString(.dwTerminalModesOffset, .dwTerminalModesSize, .Buffer, 88)
                End With
            End Get
        End Property

        ''' <summary>
        ''' Gets the various avaibles line media modes supported
        ''' </summary>
        ''' <value>One or more of the following LINEMEDIAMODE values:		
        ''' LINEMEDIAMODE_AUTOMATEDVOICE,
        ''' LINEMEDIAMODE_DATAMODEM,
        ''' LINEMEDIAMODE_G3FAX,
        ''' LINEMEDIAMODE_G4FAX,
        ''' LINEMEDIAMODE_INTERACTIVEVOICE,
        ''' LINEMEDIAMODE_TDD,
        ''' LINEMEDIAMODE_TELETEX,
        ''' LINEMEDIAMODE_UNKNOWN,
        ''' LINEMEDIAMODE_VIDEOTEX.	</value>
        Public ReadOnly Property AvailableMediaModes() As Integer
            Get
                Return Me.LineDevStatus.dwAvailableMediaModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the device-specific information that is of interest to specific applications
        ''' </summary>
        ''' <value>A null-terminated string containing the information.</value>
        Public ReadOnly Property AppInfo() As String
            Get
                With Me.LineDevStatus

                    ' App info uses the same 88-byte header as DevSpecific and TerminalModes in
                    ' this class.
                    Return HelpFunctions.ExractString(.dwAppInfoOffset, .dwAppInfoSize, .Buffer, 88)
                End With
            End Get
        End Property

#End Region

    End Class


#End Region

    ''' <summary>
    ''' Capabilities of one line device. Refresh fills LineDevCaps, and AddressCaps builds one
    ''' Line_AddressCaps per address from the same LineApp and DeviceID.
    ''' </summary>
    Public Class Line_DevCaps

#Region "Initialize"
        ''' <summary>
        ''' Nothing is read from TAPI here. Properties return the structure's initial contents until
        ''' Refresh has succeeded.
        ''' </summary>
        Sub New()

        End Sub
#End Region

#Region "Fields"
        Private _LineApp As Integer
        Friend LineDevCaps As New TAPI32.LINEDEVCAPS
        ''' <summary>
        ''' Header length handed to ExractString by every string property of this class. It must
        ''' match the fixed part of LINEDEVCAPS in TAPI32, because TAPI offsets count from the start
        ''' of the structure.
        ''' </summary>
        Private _HEADERLENGTH As Integer = 240
        Private _DeviceID As Integer

#End Region

#Region "Methods"
        ''' <summary>
        ''' Returns the failure as an Exception value instead of throwing it, so callers must
        ''' inspect the result. Only the assembly can call it, while Line_AddressCaps.Refresh is
        ''' public.
        ''' </summary>
        Friend Function Refresh(ByVal LineApp As Integer, ByVal DeviceID As Integer) As Exception
            Me._LineApp = LineApp
            Me._DeviceID = DeviceID
            ' Clearing the cache makes the next AddressCaps read rebuild the list with the new
            ' LineApp and DeviceID. Without this, a refreshed object would keep the address list
            ' of the previous device.
            Me._AddressCaps = Nothing

            Dim extensionID As New TAPI32.LINEEXTENSIONID
            Dim ApiVersion As Integer = 0
            Dim r As Integer
            Dim ExtVerion As Integer = 0
            ' Me.DeviceID is the field set just above, so the assignments have to come before this
            ' call. Both bounds are 131072 (version 2.0), as in Line_AddressCaps.Refresh, so a
            ' device without 2.0 support makes Refresh return an exception.
            Dim err As TAPI32.LINEERR = TAPI32.lineNegotiateAPIVersion(LineApp, Me.DeviceID, T_Line.TAPI_VERSION_LOW, T_Line.TAPI_VERSION_HIGH, ApiVersion, extensionID)

            If err = TAPI32.LINEERR.OK Then

                ' 1264 equals 240 + 1024, the header length plus 1024. Keep it, _HEADERLENGTH and
                ' the size of TAPI32.LINEDEVCAPS in step. It is set before every call because
                ' LineDevCaps is reused.
                Me.LineDevCaps.dwTotalSize = 1264 '          'Fester wert aus tapi32 entnommen

                r = TAPI32.lineGetDevCaps(LineApp, Me.DeviceID, ApiVersion, ExtVerion, Me.LineDevCaps)
                ' lineGetDevCaps gets the version negotiated above. Its result code goes through
                ' CheckError, the same as in Line_AddressCaps.
                Return HelpFunctions.CheckError(CType(r, TAPI32.LINEERR), "lineGetDevCaps")

            Else
                Return New Exception("lineNegotiateAPIVersion: " & err.ToString)
            End If

        End Function

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the device ID.
        ''' </summary>
        ''' <value>The device ID.</value>
        Public ReadOnly Property DeviceID As Integer
            Get
                Return Me._DeviceID
            End Get
        End Property
        ''' <summary>
        ''' Gets the line App.
        ''' </summary>
        ''' <value>The line app.</value>
        Public ReadOnly Property LineApp As Integer
            Get
                Return Me._LineApp
            End Get
        End Property

        ''' <summary>
        ''' Gets the various means DevSpecific or defined address modes that can be used on this lien
        ''' </summary>
        ''' <value>One or more the following LINEADDRESSMODE-Values:
        ''' LINEADDRESSMODE_ADDRESSID,
        ''' LINEADDRESSMODE_PHONENUMBER.</value>
        Public ReadOnly Property AddressModes() As Integer
            Get

                Return Me.LineDevCaps.dwAddressModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the Usebilities of line devices relative to monitoring, owner, and monitor and owner privileges during a call
        ''' </summary>
        ''' <value>One or more of the following LINEANSWERMODE-values:
        ''' LINEANSWERMODE_DROP,
        ''' LINEANSWERMODE_NONE,
        ''' LINEANSWERMODE_HOLD.	</value>
        Public ReadOnly Property AddressMode() As Integer
            Get
                ' Reads dwAnswerMode. AddressCaps compares NumAddresses, not this value, with
                ' zero before it enumerates addresses.
                Return Me.LineDevCaps.dwAnswerMode

            End Get
        End Property

        ''' <summary>
        '''  Gets the various bearer modes that can be used on this line. At a minimum, if a switch provider, it must provide VOICE; others must provide DATA.
        ''' </summary>
        ''' <value>One or more the following LINEAADDRESSMODE-Values.</value>
        Public ReadOnly Property BearerModes() As Public_Enums.LINEBEARERMODE
            Get
                Return Me.LineDevCaps.dwBearerModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the various device capability flags
        ''' </summary>
        ''' <value>1P4-bit, unsinged-integer value.
        ''' One or more of the following LINEDEVCAPFLAGS constants:
        ''' LINEDEVCAPFLAGS_CROSSADDRCONF,
        ''' LINEDEVCAPFLAGS_HIGHLEVCOMP,
        ''' LINEDEVCAPFLAGS_LOWLEVCOMP,
        ''' LINEDEVCAPFLAGS_MEDIACONTROL,
        ''' LINEDEVCAPFLAGS_MULTIPLEADDR.</value>
        Public ReadOnly Property DevCapFlags() As Public_Enums.LINEDEVCAPFLAGS
            Get
                Return Me.LineDevCaps.dwDevCapFlags
            End Get
        End Property

        ''' <summary>
        ''' Gets the device public specific information that is of interest to specific, unmodified apps. The device specific information is of interest only to a vendor application.
        ''' </summary>
        ''' <value>Returns the device public specific information.</value>
        Public ReadOnly Property DevSpecific() As String
            Get
                With Me.LineDevCaps
                    ' All string properties of this class go through ExractString with the same
                    ' 240-byte header, so a wrong header length corrupts every one of them at
                    ' once.
                    Return HelpFunctions.ExractString(.dwDevSpecificOffset, .dwDevSpecificSize, .Buffer, Me._HEADERLENGTH)
                End With
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of milliseconds between digits being gathered.
        ''' </summary>
        ''' <value>The maximum number of milliseconds between digits to be gather.</value>
        Public ReadOnly Property GatherDigitsMaxTimeout() As Integer
            Get
                Return Me.LineDevCaps.dwGatherDigitsMaxTimeout
            End Get
        End Property

        ''' <summary>
        ''' Gets the minimum allowable millisecond timeout to the end of digit gathering
        ''' </summary>
        ''' <value>The minimum timeout between digits to be gather.</value>
        Public ReadOnly Property GatherDigitsMinTimeout() As Integer
            Get
                Return Me.LineDevCaps.dwGatherDigitsMinTimeout
            End Get
        End Property

        ''' <summary>
        ''' Gets thE maximum number of frequenciies that this device can generate by line at any one time
        ''' </summary>
        ''' <value>The number of simultaneous frequencies that can be generated.</value>
        Public ReadOnly Property GenerateToneMaxNumFreq() As Integer
            Get
                Return Me.LineDevCaps.dwGenerateToneMaxNumFreq
            End Get
        End Property

        ''' <summary>
        ''' Gets a bit provides a type of tone which can be generated
        ''' </summary>
        ''' <value>One or more of the following LINETONEMODE values:
        ''' LINETONEMODE_BILLING,
        ''' LINETONEMODE_BUSY,
        ''' LINETONEMODE_RINGBACK.	</value>
        Public ReadOnly Property GenerateToneModes() As Integer
            Get
                Return Me.LineDevCaps.dwGenerateToneModes
            End Get
        End Property

        ''' <summary>
        ''' Gets a bitwise set of services that this line device supports
        ''' </summary>
        ''' <value>One or more of the following LINEFEATURE values:
        ''' LINEFEATURE_ADDADDRESS,
        ''' LINEFEATURE_FORWARD,
        ''' LINEFEATURE_GENERATEDIGITS,
        ''' LINEFEATURE_GENERATETONE,
        ''' LINEFEATURE_MONITORDIGITS,
        ''' LINEFEATURE_MONITORTONES,
        ''' LINEFEATURE_SETLINEDEVSTATUS.	</value>
        Public ReadOnly Property LineFeatures() As Public_Enums.LINEFEATURE
            Get
                Return Me.LineDevCaps.dwLineFeatures
            End Get
        End Property

        ''' <summary>
        ''' Gets the line name
        ''' </summary>
        ''' <value>A null-terminated ASCII string containing the name.</value>
        Public ReadOnly Property LineName() As String
            Get
                With Me.LineDevCaps
                    Return HelpFunctions.ExractString(.dwLineNameOffset, .dwLineNameSize, .Buffer, Me._HEADERLENGTH)
                End With
            End Get
        End Property

        ''' <summary>
        ''' Gets a bit is nonzero indicating the line state
        ''' </summary>
        ''' <value>The line device state bits.</value>
        Public ReadOnly Property LineStates() As Integer
            Get
                Return Me.LineDevCaps.dwLineStates
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of calls that can simultaneously exist on the specified line
        ''' </summary>
        ''' <value>The maximum number of calls that can exist on the line.</value>
        Public ReadOnly Property MaxNumActiveCalls() As Integer
            Get
                Return Me.LineDevCaps.dwMaxNumActiveCalls
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum connection data rate in bits per second that the line device supports.
        ''' </summary>
        ''' <value>The maximum connection rate.</value>
        Public ReadOnly Property MaxRate() As Integer
            Get
                Return Me.LineDevCaps.dwMaxRate
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum size of the call state list for any media control events that enable the call state for monitoring.
        ''' </summary>
        ''' <value>The maximum size of the call state list.</value>
        Public ReadOnly Property MedCtlCallStateMaxListSize() As Integer
            Get
                Return Me.LineDevCaps.dwMedCtlCallStateMaxListSize
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum size of the digit list for any media control events that enable the digit or signal detection for monitoring.
        ''' </summary>
        ''' <value>Returns the maximum size of the digit list.</value>
        Public ReadOnly Property MedCtlDigitMaxListSize() As Integer
            Get
                Return Me.LineDevCaps.dwMedCtlDigitMaxListSize
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum size of the media control tone list for any media control.
        ''' </summary>
        ''' <value>Returns the size of media control tone list.</value>
        Public ReadOnly Property MedCtlToneMaxListSize() As Integer
            Get
                Return LineDevCaps.dwMedCtlToneMaxListSize
            End Get
        End Property

        ''' <summary>
        ''' Gets the various media modes that the service provider can support
        ''' </summary>
        ''' <value>One or more of the following LINEMEDIAMODE values:
        ''' LINEMEDIAMODE_AUTOMATEDVOICE,
        ''' LINEMEDIAMODE_DATAMODEM,
        ''' LINEMEDIAMODE_G3FAX,
        ''' LINEMEDIAMODE_G4FAX,
        ''' LINEMEDIAMODE_INTERACTIVEVOICE,
        ''' LINEMEDIAMODE_TDD,
        '''  LINEMEDIAMODE_TELETEX,
        ''' LINEMEDIAMODE_UNKNOWN, or
        ''' LINEMEDIAMODE_VIDEOTEX.	</value>
        Public ReadOnly Property MediaModes() As Public_Enums.LINEMEDIAMODE
            Get
                Return Me.LineDevCaps.dwMediaModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the various digit modes that can be detected on this line.
        ''' </summary>
        ''' <value>Zero or more of the following Values:
        ''' LINEDIGITMODE_DTMF,
        ''' LINEDIGITMODE_DTMFEND,
        ''' LINEDIGITMODE_PULSE.	</value>
        Public ReadOnly Property MonitorDigitModes() As Public_Enums.LINEDIGITMODE
            Get
                Return Me.LineDevCaps.dwMonitorDigitModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of tone entries with application-specified tone lists that can be detected simultaneously
        ''' </summary>
        ''' <value>The maximum number of tone entries.</value>
        Public ReadOnly Property MonitorToneMaxNumEntries() As Integer
            Get
                Return Me.LineDevCaps.dwMonitorToneMaxNumEntries
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of frequenciies that this device can cope with when you are searching for a tone
        ''' </summary>
        ''' <value>The number of simultaneous frequencies.</value>
        Public ReadOnly Property MonitorToneMaxNumFreq() As Integer
            Get
                Return Me.LineDevCaps.dwMonitorToneMaxNumFreq
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of addresses available in this line device
        ''' </summary>
        ''' <value>The number of addresses.</value>
        Public ReadOnly Property NumAddresses() As Integer
            Get
                ' NumAddresses also sets how many Line_AddressCaps entries AddressCaps creates,
                ' unless the value tested in AddressCaps is zero.
                Return Me.LineDevCaps.dwNumAddresses
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of terminals that can be associated with this line device
        ''' </summary>
        ''' <value>The number of terminals.</value>
        Public ReadOnly Property NumTerminals() As Integer
            Get
                Return Me.LineDevCaps.dwNumTerminals
            End Get
        End Property

        ''' <summary>
        ''' Gets the permanent ID for the line device
        ''' </summary>
        ''' <value>The permanent device identifier.</value>
        Public ReadOnly Property PermanentLineID() As Integer
            Get
                Return Me.LineDevCaps.dwPermanentLineID
            End Get
        End Property

        ''' <summary>
        ''' Gets the line provider information
        ''' </summary>
        ''' <value>A null-terminated string.</value>
        Public ReadOnly Property ProviderInfo() As String
            Get
                With Me.LineDevCaps

                    Return HelpFunctions.ExractString(.dwProviderInfoOffset, .dwProviderInfoSize, .Buffer, Me._HEADERLENGTH)
                End With
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum number of distinctive ringing patterns that can be identified for this line
        ''' </summary>
        ''' <value>The maximum number of distrinctive ringing pattern.</value>
        Public ReadOnly Property [RingModes]() As Integer
            Get
                Return LineDevCaps.dwRingModes
            End Get
        End Property

        ''' <summary>
        ''' Gets the format of the -- string.
        ''' </summary>
        ''' <value>The string format.</value>
        Public ReadOnly Property StringFormat() As Integer
            Get
                Return Me.LineDevCaps.dwStringFormat
            End Get
        End Property

        ''' <summary>
        ''' Gets the switch provider information for the line
        ''' </summary>
        ''' <value>A null-terminated ANSI string.</value>
        Public ReadOnly Property SwitchInfo() As String
            Get
                With Me.LineDevCaps

                    Return HelpFunctions.ExractString(.dwSwitchInfoOffset, .dwSwitchInfoSize, .Buffer, Me._HEADERLENGTH)

                End With
            End Get
        End Property

        ''' <summary>
        ''' Gets an array of DWORD_PTR-sized bit arrays that describes the possible terminal states of a terminal to be a microphone, speaker, display and so on for each terminal
        ''' </summary>
        ''' <value>An array of terminal capabilities.</value>
        Public ReadOnly Property TerminalCaps() As String
            Get
                With Me.LineDevCaps

                    ' The terminal caps area is read through the same string extraction as the
                    ' text fields. Its length comes from dwTerminalCapsSize as reported by the
                    ' provider.
                    Return HelpFunctions.ExractString(.dwTerminalCapsOffset, .dwTerminalCapsSize, .Buffer, Me._HEADERLENGTH)
                End With

            End Get
        End Property

        ''' <summary>
        ''' Gets the size of a single terminal text entry
        ''' </summary>
        ''' <value>The size, in bytes, of a single terminal text entry.</value>
        Public ReadOnly Property TerminalTextEntrySize() As Integer
            Get
                Return Me.LineDevCaps.dwTerminalTextEntrySize
            End Get
        End Property

        ''' <summary>
        ''' Gets A friendly naming communication method for the sequence that identifies the line to the user, for each terminal
        ''' </summary>
        ''' <value>One or more null-terminated ANSI strings.</value>
        Public ReadOnly Property TerminalText() As String
            Get
                With Me.LineDevCaps

                    ' Terminal text holds one entry per terminal, each TerminalTextEntrySize bytes
                    ' long. For example, with 2 terminals and an entry size of 8, the area is 16
                    ' bytes, and the whole area comes back as one string.
                    Return HelpFunctions.ExractString(.dwTerminalTextOffset, .dwTerminalTextSize, .Buffer, Me._HEADERLENGTH)
                End With
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum length of the user-user information element that can be transmitted with or accepted during the acceptance of an incoming call
        ''' </summary>
        ''' <value>The maximum length of user-user information .</value>
        Public ReadOnly Property UUIAcceptSize() As Integer
            Get
                Return Me.LineDevCaps.dwUUIAcceptSize
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum length of the user-user information element that can be transmitted with the answer or completion of an incoming call
        ''' </summary>
        ''' <value>The maximum length of user-user information for the answer or complete an incoming call.</value>
        Public ReadOnly Property UUIAnswerSize() As Integer
            Get
                Return Me.LineDevCaps.dwUUIAnswerSize
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum length of the user-user information element that can be transmitted during a lineGetCallInfo request	
        ''' </summary>
        ''' <value>Returns The maximum length of the user-user information element.</value>
        Public ReadOnly Property UUICallInfoSize() As Integer
            Get
                Return Me.LineDevCaps.dwUUICallInfoSize
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum length of the user-user information element that can be transmitted with lineDrop on a call
        ''' </summary>
        ''' <value>The maximum length of user-user information element.</value>
        Public ReadOnly Property UUIDropSize() As Integer
            Get
                Return Me.LineDevCaps.dwUUIDropSize
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum length of the user-user information element that can be transmitted with lineMakeCall.
        ''' </summary>
        ''' <value>The maximum length of the user-user information element for lineMakeCall.</value>
        Public ReadOnly Property UUIMakeCallSize() As Integer
            Get
                Return Me.LineDevCaps.dwUUIMakeCallSize
            End Get
        End Property

        ''' <summary>
        '''  Gets the maximum length of the user-user information element that can be transmitted with lineSendUserUserInfo
        ''' </summary>
        ''' <value>The maximum length of the user-user information for lineSEndUserUserInfo.</value>
        Public ReadOnly Property UUISendUserUserInfoSize() As Integer
            Get
                Return Me.LineDevCaps.dwUUISendUserUserInfoSize
            End Get
        End Property
        ''' <summary>
        ''' Set to Nothing by Refresh and by the setter. The getter treats Nothing as the signal to
        ''' rebuild.
        ''' </summary>
        Private _AddressCaps As List(Of Line_AddressCaps)
        Public Property AddressCaps() As List(Of Line_AddressCaps)
            Get
                ' The list is built lazily on first read and cached until Refresh or the setter
                ' clears it. It uses LineApp and DeviceID from the last Refresh, so Refresh must
                ' have run first.
                If Me._AddressCaps Is Nothing Then
                    Me._AddressCaps = New List(Of Line_AddressCaps)
                    ' This branch tests NumAddresses. When that value is zero the list stays
                    ' empty.
                    If Me.NumAddresses = 0 Then

                    Else
                        ' Address IDs run from 0 to NumAddresses - 1. For example, NumAddresses 3
                        ' queries addresses 0, 1 and 2. With NumAddresses 0 the loop does not run
                        ' and the list is empty.
                        For i As Integer = 0 To Me.NumAddresses - 1
                            Dim LineAddr As Line_AddressCaps = New Line_AddressCaps
                            ' Each entry negotiates the API version for itself with the same
                            ' LineApp and DeviceID, then reads address i. This means one TAPI
                            ' negotiation and one caps call per address on the first read.
                            If LineAddr.Refresh(Me.LineApp, Me.DeviceID, i) Is Nothing Then
                                Me._AddressCaps.Add(LineAddr)
                            End If
                        Next
                    End If
                End If
                Return Me._AddressCaps
            End Get
            Set(value As List(Of Line_AddressCaps))
                ' Any assignment discards the cached list and does not use the assigned value. The
                ' next read rebuilds the list from TAPI.
                Me._AddressCaps = Nothing
            End Set
        End Property


#End Region

    End Class
End Namespace
