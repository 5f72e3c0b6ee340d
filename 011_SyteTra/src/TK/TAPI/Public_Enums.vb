' Mirrors TAPI line constants as .NET enums, so calls and callbacks can use names instead of raw
' hex. Most enums give each member its own bit, so a value read from a capability or status field
' can hold several members at once and is tested with And. The ones marked Flags also print a
' combined value as a list of names. The values are matched against numbers from the native
' telephony layer, so they must stay as written.
Namespace TK.TAPI
    Public Module Public_Enums

        ''' <summary>
        ''' Members are listed out of numeric order, for example PICKUPHELD &amp;H100 comes after
        ''' PICKUPDIRECT &amp;H400. This is harmless, because each member has its own bit: MAKECALL
        ''' Or PICKUP gives &amp;H6, and ToString returns "MAKECALL, PICKUP".
        ''' </summary>
        <Flags()> Public Enum LINEADDRFEATURE
            FORWARD = &H1
            MAKECALL = &H2
            PICKUP = &H4
            SETMEDIACONTROL = &H8
            PICKUPDIRECT = &H400
            PICKUPGROUP = &H200
            PICKUPHELD = &H100
            PICKUPWAITING = &H800
            SETTERMINAL = &H10
            SETUPCONF = &H20
            UNCOMPLETECALL = &H40
            UNPARK = &H80
            FORWARDDND = &H1000
            FORWARDFWD = &H2000
        End Enum

        ''' <summary>
        ''' There is no Flags attribute, so a combined value such as DROP Or HOLD = &amp;H6 prints
        ''' as the number 6 and not as names.
        ''' </summary>
        Public Enum LINEANSWERMODE
            NONE = &H1
            DROP = &H2
            HOLD = &H4
        End Enum

        Public Enum LINEBEARERMODE
            VOICE = &H1
            SPEECH = &H2
            MULTIUSE = &H4
            DATA = &H8
            ALTSPEECHDATA = &H10
            NONCALLSIGNALING = &H20
            PASSTHROUGH = &H40
        End Enum

        Public Enum LINEBUSYMODE
            STATION = &H1
            TRUNK = &H2
            UNKNOWN = &H4
            UNAVAIL = &H8
        End Enum

        Public Enum LINECALLCOMPLCOND
            BUSY = &H1
            NOANSWER = &H2
        End Enum

        Public Enum LINECALLCOMPLMODE
            CAMPON = 1
            CALLBACK = 2
            INTRUDE = 4
            MESSAGE = 8
        End Enum

        ''' <summary>
        ''' NN = &amp;H80000000 takes the top bit, and as a hex literal it is a negative Integer.
        ''' Any value that includes NN is therefore below zero, while (x And NN) &lt;&gt; 0 still
        ''' detects it correctly.
        ''' </summary>
        <Flags()> Public Enum LINECALLFEATURE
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
            NN = &H80000000
        End Enum

        ''' <summary>
        ''' Not marked Flags even though every member is a separate bit. A combined value such as
        ''' CALLERID Or CALLEDID = &amp;H18000 is valid for And tests, but ToString returns the
        ''' number.
        ''' </summary>
        Public Enum LINECALLINFOSTATE
            OTHER = &H1
            DEVSPECIFIC = &H2
            BEARERMODE = &H4
            RATE = &H8
            MEDIAMODE = &H10
            APPSPECIFIC = &H20
            CALLID = &H40
            RELATEDCALLID = &H80
            ORIGIN = &H100
            REASON = &H200
            COMPLETIONID = &H400
            NUMOWNERINCR = &H800
            NUMOWNERDECR = &H1000
            NUMMONITORS = &H2000
            TRUNK = &H4000
            CALLERID = &H8000
            CALLEDID = &H10000
            CONNECTEDID = &H20000
            REDIRECTIONID = &H40000
            REDIRECTINGID = &H80000
            DISPLAY = &H100000
            USERUSERINFO = &H200000
            HIGHLEVELCOMP = &H400000
            LOWLEVELCOMP = &H800000
            CHARGINGINFO = &H1000000
            TERMINAL = &H2000000
            DIALPARAMS = &H4000000
            MONITORMODES = &H8000000
        End Enum

        Public Enum LINECALLORIGIN
            OUTBOUND = &H1
            INTERNAL = &H2
            EXTERNAL = &H4
            UNKNOWN = &H10
            UNAVAIL = &H20
            CONFERENCE = &H40
            INBOUND = &H80
        End Enum

        <Flags()> Public Enum LINECALLPARAMFLAGS
            SECURE = &H1
            IDLE = &H2
            BLOCKID = &H4
            ORIGOFFHOOK = &H8
            DESTOFFHOOK = &H10
        End Enum

        ''' <summary>
        ''' [PARTIAL] is bracketed because Partial is a VB keyword; the brackets are not part of the
        ''' member name.
        ''' </summary>
        <Flags()> Public Enum LINECALLPARTYID
            BLOCKED = &H1
            OUTOFAREA = &H2
            NAME = &H4
            ADDRESS = &H8
            [PARTIAL] = &H10
            UNKNOWN = &H20
            UNAVAIL = &H40
        End Enum

        Public Enum LINECALLPRIVILEGE
            NONE = &H1
            MONITOR = &H2
            OWNER = &H4
        End Enum

        Public Enum LINECALLREASON
            DIRECT = &H1
            FWDBUSY = &H2
            FWDNOANSWER = &H4
            FWDUNCOND = &H8
            PICKUP = &H10
            UNPARK = &H20
            REDIRECT = &H40
            CALLCOMPLETION = &H80
            TRANSFER = &H100
            REMINDER = &H200
            UNKNOWN = &H400
            UNAVAIL = &H800
            INTRUDE = &H1000
            PARKED = &H2000
        End Enum

        Public Enum LINECALLSELECT
            LINE = &H1
            ADDRESS = &H2
            ''' <summary>
            ''' [CALL] is bracketed because Call is a VB keyword; code refers to it as
            ''' LINECALLSELECT.CALL.
            ''' </summary>
            [CALL] = &H4
        End Enum

        ''' <summary>
        ''' Each state is a single bit, from IDLE &amp;H1 up to UNKNOWN &amp;H8000. A set of states
        ''' to watch can be OR-ed into one mask, and a reported state is checked against it with
        ''' And.
        ''' </summary>
        Public Enum LINECALLSTATE
            IDLE = &H1
            OFFERING = &H2
            ACCEPTED = &H4
            DIALTONE = &H8
            DIALING = &H10
            RINGBACK = &H20
            BUSY = &H40
            SPECIALINFO = &H80
            CONNECTED = &H100
            PROCEEDING = &H200
            ONHOLD = &H400
            CONFERENCED = &H800
            ONHOLDPENDCONF = &H1000
            ONHOLDPENDTRANSFER = &H2000
            DISCONNECTED = &H4000
            UNKNOWN = &H8000
        End Enum

        ''' <summary>
        ''' Declared out of order, with CALLHUB &amp;H400 ahead of CROSSADDRCONF &amp;H1. Every bit
        ''' is still distinct, so a Flags combination prints its names in ascending value order.
        ''' </summary>
        <Flags()> Public Enum LINEDEVCAPFLAGS
            CALLHUB = &H400
            CALLHUBTRACKING = &H800
            CROSSADDRCONF = &H1
            HIGHLEVCOMP = &H2
            LOWLEVCOMP = &H4
            MEDIACONTROL = &H8
            MULTIPLEADDR = &H10
            LINEDEVCAPFLAGS_MSP = &H200
            PRIVATEOBJECTS = &H1000
            CLOSEDROP = &H20
            DIALBILLING = &H40
            DIALQUIET = &H80
            DIALDIALTONE = &H100
        End Enum

        <Flags()> Public Enum LINEDEVSTATUSFLAGS
            CONNECTED = &H1
            MSGWAIT = &H2
            INSERVICE = &H4
            LOCKED = &H8
        End Enum

        Public Enum LINEDIALTONEMODE
            NORMAL = &H1
            SPECIAL = &H2
            INTERNAL = &H4
            EXTERNAL = &H8
            UNKNOWN = &H10
            UNAVAIL = &H20
        End Enum

        Public Enum LINEDIGITMODE
            PULSE = &H1
            DTMF = &H2
            DTMFEND = &H4
        End Enum

        ''' <summary>
        ''' NO_INFO is 0, so (x And NO_INFO) is always 0 and can never detect it; compare for
        ''' equality instead. The other members are single bits, and UNKNOWN is &amp;H2 rather than
        ''' the highest value.
        ''' </summary>
        Public Enum LINEDISCONNECTMODE
            NO_INFO = &H0
            BUSY = &H20
            CANCELLED = &H80000
            CONGESTION = &H200
            DESTINATIONBARRED = &H100000
            DONOTDISTURB = &H40000
            FDNRESTRICT = &H200000
            FORWARDED = &H10
            INCOMPATIBLE = &H400
            NOANSWER = &H40
            NODIALTONE = &H1000
            NORMAL = &H1
            NUMBERCHANGED = &H2000
            OUTOFORDER = &H4000
            PICKUP = &H8
            QOSUNAVAIL = &H10000
            REJECT = &H4
            SIMCALLBLOCKED = &H400000
            SIMCALLMODIFIED = &H800000
            TEMPFAILURE = &H8000
            UNAVAIL = &H800
            UNKNOWN = &H2
            UNREACHABLE = &H100
        End Enum

        ''' <summary>
        ''' FORWARDFWD &amp;H80 and FORWARDDND &amp;H100 do not match LINEADDRFEATURE, where
        ''' FORWARDDND is &amp;H1000 and FORWARDFWD is &amp;H2000. The same name stands for
        ''' different bits in the two enums, so values must not be cast between them.
        ''' </summary>
        <Flags()> Public Enum LINEFEATURE
            DEVSPECIFIC = &H1
            DEVSPECIFICFEAT = &H2
            FORWARD = &H4
            FORWARDDND = &H100
            FORWARDFWD = &H80
            MAKECALL = &H8
            SETMEDIACONTROL = &H10
            SETTERMINAL = &H20
        End Enum

        ''' <summary>
        ''' Members come in groups of four: a general mode bit, then its INTERNAL, EXTERNAL and
        ''' SPECIFIC variants on the next three bits. For example, BUSY &amp;H10 is followed by
        ''' &amp;H20, &amp;H40 and &amp;H80, so a mask covering the whole BUSY group is &amp;HF0.
        ''' </summary>
        Public Enum LINEFORWARDMODE
            UNCOND = &H1

            UNCONDINTERNAL = &H2
            UNCONDEXTERNAL = &H4
            UNCONDSPECIFIC = &H8

            BUSY = &H10

            BUSYINTERNAL = &H20
            BUSYEXTERNAL = &H40
            BUSYSPECIFIC = &H80

            NOANSW = &H100

            NOANSWINTERNAL = &H200
            NOANSWEXTERNAL = &H400
            NOANSWSPECIFIC = &H800
            BUSYNA = &H1000

            BUSYNAINTERNAL = &H2000
            BUSYNAEXTERNAL = &H4000
            BUSYNASPECIFIC = &H8000
            UNKNOWN = &H10000
            UNAVAIL = &H20000
        End Enum

        ''' <summary>
        ''' Each member carries an L prefix, and the values are single bits from &amp;H1 to
        ''' &amp;H400.
        ''' </summary>
        Public Enum LINEMEDIACONTROL
            LNONE = &H1
            LSTART = &H2
            LRESET = &H4
            LPAUSE = &H8
            LRESUME = &H10
            LRATEUP = &H20
            LRATEDOWN = &H40
            LRATENORMAL = &H80
            LVOLUMEUP = &H100
            LVOLUMEDOWN = &H200
            LVOLUMENORMAL = &H400
        End Enum

        ''' <summary>
        ''' Starts at &amp;H2, and no member uses &amp;H1, so a value of 1 has no name and prints as
        ''' the number.
        ''' </summary>
        Public Enum LINEMEDIAMODE
            UNKNOWN = &H2
            INTERACTIVEVOICE = &H4
            AUTOMATEDVOICE = &H8
            DATAMODEM = &H10
            G3FAX = &H20
            TDD = &H40
            G4FAX = &H80
            DIGITALDATA = &H100
            TELETEX = &H200
            VIDEOTEX = &H400
            TELEX = &H800
            MIXED = &H1000
            ADSI = &H2000
            VOICEVIEW = &H4000
        End Enum

        Public Enum LINEPARKMODE
            DIRECTED = &H1
            NONDIRECTED = &H2
        End Enum

        ''' <summary>
        ''' ANY is 3, which equals NONE Or LAST. This means (x And LAST) &lt;&gt; 0 is true for both
        ''' LAST and ANY, so compare for equality to tell them apart.
        ''' </summary>
        Public Enum LINEREMOVEFROMCONF
            NONE = &H1
            LAST = &H2
            ANY = &H3
        End Enum

        Public Enum LINESPECIALINFO
            NOCIRCUIT = &H1
            CUSTIRREG = &H2
            REORDER = &H4
            UNKNOWN = &H8
            UNAVAIL = &H10
        End Enum

        Public Enum LINETRANSFERMODE
            TRANSFER = &H1
            CONFERENCE = &H2
        End Enum
    End Module
End Namespace
