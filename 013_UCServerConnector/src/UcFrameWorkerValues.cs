/*
 * Gives the connector's shared numeric codes names as enums: error codes, client kinds, rights
 * masks, and phone, journal, task, CTI, contact, conversation, AV and TLS values. The types add no
 * behaviour beyond naming numbers. Enums marked [Flags] can be combined with | and tested with &,
 * while the others hold one choice each. Many use a long base, which keeps values such as
 * 0x80000000 positive. A member without an initializer takes the previous value plus one, so
 * inserting or reordering such members renumbers every later one.
 */
using System;
using UCServerConnector.Model;

namespace UCServerConnector
{
	/// <summary>
	/// All codes are negative, with gaps at -4, -5, -7 and -12; casting one of those gives an
	/// unnamed value whose ToString is just the number.
	/// </summary>
	public enum E_UCFRAMEWORKERRORCODE : long
	{
		GENERAL_ERROR = -1,
		UCSERVER_CONNECT_FAILED = -2,
		UCSERVER_IS_BUSY = -3,
		PARAMETER_ERROR = -6,
		CLIENT_IS_DISCONNECTED = -8,
		CLIENT_IS_ONLINE = -9,
		UCSERVER_CONNECTION_LOST = -10,
		FAVORITES_ERROR = -11,
		LOGON_ERROR = -13,
		UCSERVER_SSL_CONNECT_ERROR = -14
	};

	/// <summary>
	/// Implicit numbering runs from UNKNOWN = 0 to PROCALL_WEB = 15, and default(E_CLIENTAPPID) is
	/// UNKNOWN.
	/// </summary>
	public enum E_CLIENTAPPID
	{
		UNKNOWN,
		PROCALL,
		CLNINST,
		ENETSN,
		GARNOREX,
		IVRDLL,
		ECTISRVCMD,
		MOBILE_PHONE,
		MOBILE_PAD,
		MOBILE_SDK,
		MAC,
		CLNINST_OEMCTI,
		OEMCTICLIENT,
		CLNINST_GO,
		PROCALLGOCLIENT,
		PROCALL_WEB
	}

	/// <summary>
	/// A plain enum, not [Flags], of fixed decimal numbers; NONE = 0 is the default.
	/// </summary>
	public enum E_GLOBAL_USERRIGHT_MASKS : long
	{
		ALL_KNOWN_NORMAL = 116913967,
		ALL_KNOWN_INVERTED = 117966912,
		DEFAULT = 526669,
		GROUP_DEFAULT = 269,
		NONE = 0
	}

	/// <summary>
	/// One bit per right, so rights can be OR-ed: SENDUSERUSER | WEB gives 0x5, and (rights &amp;
	/// WEB) != 0 tests a single right. ALL is 0xffffffff, all low 32 bits, so it includes UNUSED_10
	/// and every bit that has no name. NONE is 0 and matches no bit test.
	/// </summary>
	[Flags]
	public enum E_GLOBAL_USERRIGHTS : long
	{
		SENDUSERUSER = 0x1,
		SENDSMS = 0x2,
		WEB = 0x4,
		USEPROCALL = 0x8,
		UNUSED_10 = 0x10,
		SELFADMIN = 0x20,
		USER_CTI = 0x40,
		OFFLINE_JOURNAL = 0x80,
		/// <summary>
		/// Written in decimal; 256 is 0x100, the bit between OFFLINE_JOURNAL 0x80 and CALLRECORDING
		/// 0x200.
		/// </summary>
		OFFLINE_MAIL = 256,
		CALLRECORDING = 0x200,
		USEPHONEBOOK = 0x400,
		USER_PRESENCE = 0x800,
		GROUP_ALLINMONITOR = 0x1000,
		GROUP_NOCHANGEMONITOR = 0x2000,
		GROUP_VIEWJOURNAL = 0x4000,
		GROUP_VIEWJOURNALLEADER = 0x8000,
		GROUP_EDITJOURNAL = 0x10000,
		GROUP_ENABLEMEMBERS = 0x20000,
		USER_CLICKTOCALL = 0x40000,
		USER_VIEWJOURNAL = 0x80000,
		GLOBAL_DELETEJOURNAL = 0x100000,
		OFFLINE_SMS = 0x200000,
		DESKSHARE_ACCEPT = 0x400000,
		DESKSHARE_FULL = 0x800000,
		EXTERNAL_DATASOURCE = 0x1000000,
		AV_AUDIO = 0x2000000,
		AV_VIDEO = 0x4000000,
		ALL = 0xffffffff,
		NONE = 0
	}

	/// <summary>
	/// Same bits as E_PHONE_USER_RIGHTS plus an explicit zero member; bits 0x8 to 0x80 are unnamed,
	/// so the next members sit at 0x100 and 0x200.
	/// </summary>
	[Flags]
	public enum PHONE_USER_RIGHTS : long
	{
		UR_PHONE_NUMBERS_NONE = 0,
		UR_PHONE_NUMBERS_OUTBOUND = 0x1,
		UR_PHONE_NUMBERS_INBOUND = 0x2,
		UR_PHONE_NUMBERS_REDIRECTED = 0x4,
		UR_PHONE_SET_FORWARDS = 0x100,
		UR_PHONE_PICKUP_CALLS = 0x200
	}

	/// <summary>
	/// The numbers match PHONE_USER_RIGHTS, but this is a separate type, so moving a value between
	/// the two needs a cast. With no zero member, a value of 0 prints as "0".
	/// </summary>
	[Flags]
	public enum E_PHONE_USER_RIGHTS : long
	{
		UR_PHONE_NUMBERS_OUTBOUND = 0x1,
		UR_PHONE_NUMBERS_INBOUND = 0x2,
		UR_PHONE_NUMBERS_REDIRECTED = 0x4,
		UR_PHONE_SET_FORWARDS = 0x100,
		UR_PHONE_PICKUP_CALLS = 0x200
	}

	/// <summary>
	/// An int-based twin of E_PRESENCE_USER_RIGHTS with the same values.
	/// </summary>
	[Flags]
	public enum PRESENCE_USER_RIGHTS
	{
		UR_PRESENCE_VISIBLE = 0x1,
		UR_PRESENCE_CHANGEABLE = 0x2,
		UR_PRESENCE_APPOINTMENT_PRIVATE = 0x10,
		UR_PRESENCE_APPOINTMENT_PUBLIC = 0x20,
		/// <summary>
		/// UR_PRESENCE_PATTERN_USED and UR_PRESENCE_CUSTOM share 0x8000, so they compare equal, a
		/// value cannot show which name was set, and ToString may print either.
		/// </summary>
		UR_PRESENCE_PATTERN_USED = 0x8000,
		UR_PRESENCE_CUSTOM = 0x8000,
		/// <summary>
		/// Because it is 0, (x &amp; UR_PRESENCE_BLOCKED) is always 0 and
		/// HasFlag(UR_PRESENCE_BLOCKED) is always true; only comparing x == 0 detects it.
		/// </summary>
		UR_PRESENCE_BLOCKED = 0,
		UR_PRESENCE_PUBLIC = 0x10000,
		UR_PRESENCE_COMPANY = 0x20000,
		UR_PRESENCE_TEAM = 0x40000,
		UR_PRESENCE_PERSONAL = 0x80000
	}

	/// <summary>
	/// A long-based copy of PRESENCE_USER_RIGHTS, with the same shared 0x8000 and the same
	/// zero-valued UR_PRESENCE_BLOCKED.
	/// </summary>
	[Flags]
	public enum E_PRESENCE_USER_RIGHTS : long
	{
		UR_PRESENCE_VISIBLE = 0x1,
		UR_PRESENCE_CHANGEABLE = 0x2,
		UR_PRESENCE_APPOINTMENT_PRIVATE = 0x10,
		UR_PRESENCE_APPOINTMENT_PUBLIC = 0x20,
		UR_PRESENCE_PATTERN_USED = 0x8000,
		UR_PRESENCE_CUSTOM = 0x8000,
		UR_PRESENCE_BLOCKED = 0,
		UR_PRESENCE_PUBLIC = 0x10000,
		UR_PRESENCE_COMPANY = 0x20000,
		UR_PRESENCE_TEAM = 0x40000,
		UR_PRESENCE_PERSONAL = 0x80000
	}

	/// <summary>
	/// One level per value, from LOCKED 0 to NOT_SET 5; default(E_DYNAMIC_RIGHT_LEVEL) is LOCKED,
	/// not NOT_SET.
	/// </summary>
	public enum E_DYNAMIC_RIGHT_LEVEL
	{
		LOCKED,
		PUBLIC,
		COMPANY,
		TEAM_MEMBER,
		PERSONAL,
		NOT_SET
	}

	/// <summary>
	/// No non-zero member is a power of two, so each is a multi-bit number rather than a single
	/// flag; [Flags] only changes how ToString splits values.
	/// </summary>
	[Flags]
	public enum E_DYNAMIC_PRESENCE_USERRIGHTS_LEVEL_MASKS : long
	{
		NONE = 0,
		PUBLIC = 98305,
		COMPANY = 163873,
		TEAM_MEMBER = 294947,
		PERSONAL = 557107
	}

	/// <summary>
	/// NONE and PUBLIC are both 0, so they are one value and equality cannot tell them apart;
	/// PERSONAL is 775, as in the secondary masks.
	/// </summary>
	[Flags]
	public enum E_DYNAMIC_PHONE_PRIMARY_USERRIGHTS_LEVEL_MASKS : long
	{
		NONE = 0,
		PUBLIC = 0,
		COMPANY = 7,
		TEAM_MEMBER = 519,
		PERSONAL = 775
	}

	/// <summary>
	/// NONE, PUBLIC and COMPANY all equal 0 and name one value; only TEAM_MEMBER (7) and PERSONAL
	/// (775) set bits.
	/// </summary>
	[Flags]
	public enum E_DYNAMIC_PHONE_SECONDARY_USERRIGHTS_LEVEL_MASKS : long
	{
		NONE = 0,
		PUBLIC = 0,
		COMPANY = 0,
		TEAM_MEMBER = 7,
		PERSONAL = 775
	}

	/// <summary>
	/// Explicit values 0 to 9 with no gaps; PLAIN is the default.
	/// </summary>
	public enum E_PHONENUMBERFORMATS : long
	{
		PLAIN = 0,
		PLAIN_INTERNAL = 1,
		READABLE = 2,
		READABLE_INTERNAL = 3,
		DIALABLE = 4,
		DIN = 5,
		DIN_INTERNAL = 6,
		PLAIN_WEXT = 7,
		PLAIN_WEXT_INTERNAL = 8,
		UNFORMATTED = 9
	}

	public enum E_TAPI_DIALNUMBER_FORMAT
	{
		NORMAL,
		SUPERCANONIC,
		PLAIN,
		DIALABLEPLAIN
	}

	/// <summary>
	/// ENCRYPT is 0, so an unassigned field of this type reads as ENCRYPT, not PLAIN.
	/// </summary>
	public enum E_META_DIRECTORY_PASSWORD_ENCRYPTION : long
	{
		ENCRYPT,
		PLAIN
	}

	/// <summary>
	/// Bits 0x1 and 0x4000 have no name, and ENDBF_NOTSET = 0 matches no bit test, so an empty
	/// option set is found only by comparing with 0.
	/// </summary>
	[Flags]
	public enum E_NETDATABASE_FIND_OPTIONS : long
	{
		ENDBF_PHONEBOOKS = 0x2,
		ENDBF_OTHERDBS = 0x4,
		ENDBF_RIGHTSCHECKED = 0x8,
		ENDBF_PHONETICAL = 0x10,
		ENDBF_METADIRECTORY = 0x20,
		ENDBF_SINGLENUMBER = 0x40,
		ENDBF_FORCEMOBILE = 0x80,
		ENDBF_MULTIFIELDNAME = 0x100,
		ENDBF_ONLYCTISERVERUSERS = 0x200,
		ENDBF_MANUALSEARCH = 0x400,
		ENDBF_SORTBYDISPLAYNAME = 0x800,
		ENDBF_USENOCACHE = 0x1000,
		ENDBF_COMPANYSEARCH = 0x2000,
		ENDBF_MANDANTSEARCH = 0x8000,
		ENDBF_ONLYMETADIRECTORY = 0x10000,
		ENDBF_JPEGPHOTOHASH = 0x20000,
		ENDBF_NOTSET = 0
	}

	/// <summary>
	/// NOTSET is 4, the last value; the default 0 is NOTABSENT.
	/// </summary>
	public enum E_ABSENTSTATE
	{
		NOTABSENT,
		OUTOFOFFICE,
		BUSY,
		DONOTDISTURB,
		NOTSET
	}

	public enum E_ACTIVITY_FOLDER
	{
		Inbox,
		Outbox
	}

	/// <summary>
	/// LESS, NORMAL and URGENT take 0, 1 and 2, while UNKNOWN is -1, so
	/// default(E_APPOINTMENT_IMPORTANCE) is LESS rather than UNKNOWN. The next two enums follow the
	/// same pattern.
	/// </summary>
	public enum E_APPOINTMENT_IMPORTANCE
	{
		LESS,
		NORMAL,
		URGENT,
		UNKNOWN = -1
	}

	public enum E_APPOINTMENT_SENSITIVITY
	{
		PUBLIC,
		PERSONAL,
		PRIVATE,
		CONFIDENTIAL,
		UNKNOWN = -1
	}

	public enum E_APPOINTMENTSTATE
	{
		FREE,
		TENTATIVE,
		BUSY,
		OUTOFOFFICE,
		WORKINGELSEWHERE,
		UNKNOWN = -1
	}

	/// <summary>
	/// Bits are listed out of numeric order: CALLS 0x1, ACTIVE 0x4, OWNER 0x8, REDIRECT 0x10,
	/// NUMBERSOUT 0x20, NUMBERSIN 0x800.
	/// </summary>
	[Flags]
	public enum E_LINEACCESS_USER_RIGHTS : long
	{
		LINEACCESS_CALLS = 0x1,
		LINEACCESS_ACTIVE = 0x4,
		LINEACCESS_REDIRECT = 0x10,
		LINEACCESS_NUMBERSIN = 0x800,
		LINEACCESS_NUMBERSOUT = 0x20,
		LINEACCESS_OWNER = 0x8,
		LINEACCESS_NONE = 0
	}

	/// <summary>
	/// ALL is -1, outside the 0 to 3 run of the other members.
	/// </summary>
	public enum E_PHONELINE_TYPE : long
	{
		ALL = -1,
		UNKNOWN = 0,
		PRIMARY = 1,
		SECONDARY = 2,
		OTHER = 3
	}

	/// <summary>
	/// OFFLINE = 0 is the default value.
	/// </summary>
	public enum E_PHONELINE_STATE : long
	{
		ONLINE = 1,
		OFFLINE = 0
	}

	/// <summary>
	/// Listed in descending order; SUCCESS = 0 is the default and the errors are 1 to 3.
	/// </summary>
	public enum E_PHONELINEERROR
	{
		INVALIDLINE = 3,
		ACCESSDENIED = 2,
		GENERALERROR = 1,
		SUCCESS = 0
	}

	/// <summary>
	/// Bits run from 0x1 to 0x800; the ADDITIONAL_ members are named after their hex value, so
	/// ADDITIONAL_200 = 512 = 0x200.
	/// </summary>
	[Flags]
	public enum E_LINE_FEATURES : long
	{
		NONE = 0,
		MAKECALL = 0x1,
		DONOTDISTURB = 0x2,
		PICKUP = 0x4,
		BLOCKID = 0x8,
		NOIMMEDIATEINQUIRY = 16,
		REMOTEOFFICE = 32,
		INVALIDPASSWORD = 64,
		REMOTEOFFICEEMULATION = 128,
		ADDITIONAL_100 = 256,
		ADDITIONAL_200 = 512,
		ADDITIONAL_400 = 1024,
		ADDITIONAL_800 = 2048
	}

	[Flags]
	public enum E_LINE_FORWARD_MODE : long
	{
		UNKNOWN = 0,
		IMMEDIATE = 0x1,
		BUSY = 0x2,
		NOANSWER = 0x4,
		BUSY_INTERN = 0x8,
		BUSY_EXTERN = 0x10,
		NOANSWER_INTERN = 0x20,
		NOANSWERS_EXTERN = 0x40,
		IMMEDIATE_INTERN = 0x80,
		IMMEDIATE_EXTERN = 0x100,
		/// <summary>
		/// 0x80000000 is 2147483648, above int.MaxValue, and the long base keeps it a positive
		/// member.
		/// </summary>
		BACKENDSPECIFIC = 0x80000000
	}

	/// <summary>
	/// All = 0 adds no bit: OR-ing it changes nothing, HasFlag(All) is true for any value, and only
	/// equality with 0 detects it.
	/// </summary>
	[Flags]
	public enum E_JOURNAL_FILTER_FLAGS : long
	{
		All = 0,
		Intern = 0x1,
		Extern = 0x2,
		Inbound = 0x4,
		Outbound = 0x8,
		Connected = 0x10,
		NotConnected = 0x20,
		HasMemo = 0x40,
		HasNoMemo = 0x80,
		UnreadOnly = 0x100,
		IncludeAllPublic = 0x200
	}

	/// <summary>
	/// Implicit values: callTypePBX 0 up to callTypeSMS 8, then callType09, callType10 and
	/// callType11 take 9, 10 and 11, matching their names.
	/// </summary>
	public enum E_JOURNAL_CALLTYPE : long
	{
		callTypePBX,
		callTypeVideoChat,
		callTypeAudioChat,
		callTypeAudioVideoChat,
		callTypeIMChat,
		callTypeBluetoothMobile,
		callTypeBluetoothMobileUnknownDuration,
		callTypeSIPAvCall,
		callTypeSMS,
		callType09,
		callType10,
		callType11
	}

	/// <summary>
	/// PBXCalls = 0 sets no bit. OtherCalls is 0x63 = 99 = 0x40 | 0x20 | 0x02 | 0x01, so it
	/// contains the AVCalls and IMTextChats bits, and (OtherCalls &amp; AVCalls) != 0.
	/// </summary>
	[Flags]
	public enum E_JOURNAL_COUNTER_TYPES : long
	{
		PBXCalls = 0,
		AVCalls = 0x1,
		IMTextChats = 0x2,
		OtherCalls = 0x63
	}

	public enum E_TASK_STATE
	{
		NOT_STARTED,
		IN_PROGRESS,
		WAITING_FOR_OTHERS,
		DEFERRED,
		DONE
	}

	/// <summary>
	/// Listed out of order: Low = 0 is the default, Normal is 1 and High is 2.
	/// </summary>
	public enum E_TASK_PRIORITY
	{
		High = 2,
		Low = 0,
		Normal = 1
	}

	/// <summary>
	/// Normal = 0 is the default; Personal is 1, Private 2 and Confidential 3.
	/// </summary>
	public enum E_TASK_PRIVACY
	{
		Confidential = 3,
		Normal = 0,
		Personal = 1,
		Private = 2
	}

	/// <summary>
	/// Accepted is first and has no initializer, so it is 0; Waiting is 1 and Declined is 2.
	/// </summary>
	public enum E_TASK_DELEGATESTATE
	{
		Accepted,
		Declined = 2,
		Waiting = 1
	}

	/// <summary>
	/// All = 0 sets no bit; the other members are single bits from 0x1 to 0x40 that can be OR-ed.
	/// </summary>
	[Flags]
	public enum E_TASK_FILTER_FLAGS : long
	{
		All = 0,
		DelegateAccepted = 0x1,
		DelegateDeclined = 0x2,
		DelegateWaiting = 0x4,
		OnlyNotFinished = 0x8,
		OnlyNotStarted = 0x10,
		OnlyWithoutStartDate = 0x20,
		OnlyWithStartDate = 0x40
	}

	public enum E_PHONELINE_TYPES
	{
		userOwnLines,
		userMonitorLines,
		systemLocalLines,
		systemGlobalLines
	}

	/// <summary>
	/// One bit per feature, with the UNUSED_ members naming the free positions; from 0x8000 on the
	/// values are written in decimal, for example CONFERENCE_STARTEU 65536 = 0x10000, up to
	/// 0x8000000.
	/// </summary>
	[Flags]
	public enum E_CTI_CALLFEATURES : long
	{
		NONE = 0,
		ANSWER = 0x1,
		MAKECALL = 0x2,
		COMPLETECALL = 0x4,
		UNUSED_0x08 = 0x8,
		MERGECALLS = 0x10,
		HANGUP = 0x20,
		UNUSED_0x0040 = 0x40,
		UNUSED_0x0080 = 0x80,
		BLINDTRANSFER = 0x100,
		REDIRECT = 0x200,
		MAYBEPICKUPED = 0x400,
		UNUSED_0x0800 = 0x800,
		SWAPHOLD = 0x1000,
		HOLD = 0x2000,
		UNHOLD = 0x4000,
		UNUSED_0x008000 = 32768,
		CONFERENCE_STARTEU = 65536,
		CONFERENCE_ADDPARTY = 131072,
		CONFERENCE_STARTUSA = 262144,
		UNUSED_0x0080000 = 524288,
		GENERATETONE = 1048576,
		DIALDIGITS = 2097152,
		UNUSED_0x0400000 = 4194304,
		UNUSED_0x0800000 = 8388608,
		STARTCALLRECORD = 16777216,
		STOPCALLRECORD = 33554432,
		UNUSED_0x04000000 = 67108864,
		UNUSED_0x08000000 = 134217728
	}

	/// <summary>
	/// The values are distinct powers of two from 0x1 to 0x200, with callStateUnknown = 0, but
	/// there is no [Flags], so ToString of an OR-ed value prints the bare number.
	/// </summary>
	public enum E_CTI_CALLSTATE : long
	{
		callStateDestroyed = 0x1,
		callStateOffering = 0x2,
		callStateDialing = 0x4,
		callStateRingback = 0x8,
		callStateBusy = 0x10,
		callStateConnected = 0x20,
		callStateConferenced = 0x40,
		callStateHold = 0x80,
		callStateDisconnected = 0x100,
		callStatePreparecall = 0x200,
		callStateUnknown = 0
	}

	/// <summary>
	/// Implicit values: reasonCallOffering 0, reasonOther 14, reasonConnectionToPhoneDestroyed 16,
	/// then reasonOther17 to reasonOther19 take 17 to 19, as their names say.
	/// </summary>
	public enum E_CTI_CALLINFORMATION_REASON
	{
		reasonCallOffering,
		reasonCallDialing,
		reasonCallRingback,
		reasonCallConnected,
		reasonCallConferenced,
		reasonCallHold,
		reasonRemotePartyChanged,
		reasonRemoteContactChanged,
		reasonProjectOrPrivateChanged,
		reasonCallMemoChanged,
		reasonCallBusy,
		reasonCallDisconnect,
		reasonCallDestroyed,
		reasonHoldContactChanged,
		reasonOther,
		reasonCallDataChanged,
		reasonConnectionToPhoneDestroyed,
		reasonOther17,
		reasonOther18,
		reasonOther19
	}

	public enum E_CTI_CALLTYPE : long
	{
		callTypeNormal,
		callTypeConsult,
		callTypeConferenceController,
		callTypeCallback,
		callTypeConferenceMember,
		callTypeConferenceControllerPending,
		callTypeConferenceMemberPending
	}

	public enum E_CONTACT_STATE_PRIMARY : long
	{
		UNCONTROLLED,
		AVAILABLE,
		BUSY,
		ABSENT,
		DONOTDISTURB,
		REDIRECTED,
		SIGNEDOUT,
		/// <summary>
		/// SIGNEDOUT takes 6 by position and HIDE is set to 6, so both names share one value;
		/// OUTOFORDER follows HIDE and becomes 7.
		/// </summary>
		HIDE = 6,
		OUTOFORDER
	}

	/// <summary>
	/// Bits run from 1&lt;&lt;24 (16777216) to 1&lt;&lt;31 (EMPTY80 = 2147483648), above the values
	/// 0 to 7 of E_CONTACT_STATE_PRIMARY, so the two cannot overlap when OR-ed in one long.
	/// </summary>
	[Flags]
	public enum E_CONTACT_STATES_ADDITIONAL : long
	{
		UNSET = 0,
		RINGING = 16777216,
		APPOINTMENT = 33554432,
		IN_A_CALL = 67108864,
		OFFLINE = 134217728,
		NOTESET = 268435456,
		IDLE = 536870912,
		MOBILEAVAILABILITY = 1073741824,
		EMPTY80 = 2147483648
	}

	/// <summary>
	/// ALL is 4294967295 = 0xFFFFFFFF, every low 32 bit, including the unnamed bits above SETABSENT
	/// 0x800.
	/// </summary>
	[Flags]
	public enum E_CONTACT_FEATURES : long
	{
		NONE = 0,
		ALL = 4294967295,
		DIAL = 0x1,
		SETFORWARD_L1 = 0x2,
		SETFORWARD_L2 = 0x4,
		SWAP = 0x8,
		ANSWER = 0x10,
		HANGUP = 0x20,
		PICKUP_L1 = 0x40,
		PICKUP_L2 = 0x80,
		HOLD = 0x100,
		MESSAGE = 0x200,
		REDIRECT = 0x400,
		SETABSENT = 0x800
	}

	/// <summary>
	/// UNSET = 0, then one bit per kind from CALL 0x1 to MAIL 0x20; for example, CALL | SMS is
	/// 0x11.
	/// </summary>
	[Flags]
	public enum E_ACTIVITY_TYPE : long
	{
		UNSET = 0,
		CALL = 0x1,
		CONVERSATION = 0x2,
		FAX = 0x4,
		VOICE = 0x8,
		SMS = 0x10,
		MAIL = 0x20
	}

	public enum E_CONVERSATION_ADDRESSTYPE : long
	{
		UNKNOWN,
		USERUSER,
		SMS,
		EMAIL
	}

	/// <summary>
	/// Implicit values run from UNKNOWN 0 to LEAVE_CLOSED 21; inserting a member renumbers
	/// everything after it.
	/// </summary>
	public enum E_CONVERSATION_STATUS_EVENT : long
	{
		UNKNOWN,
		CONVERSATIONSUNREAD,
		CONVERSATIONSGET,
		CONVERSATIONSREAD,
		PING,
		CREATE,
		DESTROY,
		ENTER,
		LEAVE,
		TYPING,
		TYPINGSTOPPED,
		MAKELEADER,
		REMOVELEADER,
		MESSAGEREAD,
		MESSAGEFAILED,
		TAKENOVEROTHERCLIENT,
		CONVERSATIONUPDATED,
		PARTYADDRESSCHANGED,
		CONVERSATIONSDELETE,
		CREATE_FORCENEW,
		LEAVE_AUTOMATED,
		LEAVE_CLOSED
	}

	public enum E_CONVERSATION_MESSAGE_EVENT : long
	{
		UNKNOWN,
		USER,
		USERFROMDATABASE,
		BINARY
	}

	/// <summary>
	/// UNKNOWN is 0 and INACTIVE 1, then the values jump to 3, so 2 has no name.
	/// </summary>
	public enum E_CONVERSATION_CONTACTSTATE : long
	{
		UNKNOWN,
		INACTIVE = 0x1,
		PENDINGENTERING = 0x3,
		PENDINGENTERINGWITHNOTIFICATION = 0x4,
		ACTIVEWAITINGFORUSER = 0x5,
		ACTIVE = 0x6,
		WAITINGFORSMSMANAGER = 0x7,
		INACTIVEHIDDEN = 0x8
	}

	/// <summary>
	/// SUCCESS = 0 is the default; the three SMS delivery results take 4 to 6.
	/// </summary>
	public enum E_CONVERSATION_ERROR : long
	{
		SUCCESS,
		UNKNOWNED,
		USERSTATEMISMATCH,
		TIMEOUT,
		SMSDELIVERYFAILED,
		SMSDELIVERYSUCCESSED,
		SMSDELIVERYDELAYED
	}

	/// <summary>
	/// Plain values, from MyContactChangeEventArgs 0 to EventSummaryResult 13.
	/// </summary>
	public enum E_UCEVENTSTORE_ARG_TYPE
	{
		MyContactChangeEventArgs,
		MyContactRightChangeEventArgs,
		MyUpdateClientContentEventArgs,
		MyUpdateClientGroupChangeEventArgs,
		JournalChangeEventArgs,
		ConversationEventArgs,
		TaskChangeEventArgs,
		ContactChangeEventArgs,
		ContactStatusChangeEventArgs,
		MonitoredCtiLineChangeEventArgs,
		LocationChangeEventArgs,
		AVConversationEventArgs,
		AVStunAndTurnEventArgs,
		EventSummaryResult
	}

	/// <summary>
	/// Two bits; both members together give 0x3.
	/// </summary>
	[Flags]
	public enum E_USERMANAGER_AUTHENTICATION : long
	{
		UMSECURITY_AUTHCTIPASSWORD = 0x1,
		UMSECURITY_AUTHDOMAIN = 0x2
	}

	public enum E_USERMANAGER_INTERFACETYPE : long
	{
		UNKNOWN,
		BUILTIN,
		ACTIVEDIRECTORY,
		LDAP,
		BUILTIN_DB
	}

	public enum E_USERMANAGER_SELFINSTALL : long
	{
		FULL,
		SIMPLE,
		NONE
	}

	public enum E_USERPROFILE_FILTER : int
	{
		NOSTATEFILTER = 0,
		ISONLINEONLY = 1,
		ISOFFLINEONLY = 2
	}

	public enum E_CALL_DISCONNECTED_REASON : long
	{
		UNKNOWN = 0,
		UNCONNECTED = 1,
		BUSY = 2,
		REDIRECTEDUNKNOWN = 3,
		REDIRECTEDBYLINEOWNER = 4
	}

	/// <summary>
	/// SIMPLE to ENHANCED are 0 to 3 and ANONYMOUS is 42, so the values 4 to 41 have no name.
	/// </summary>
	public enum E_AUTHENTIFICATION_TYPE : int
	{
		SIMPLE = 0,
		SIMPLE_CRYPT = 1,
		WINUSER = 2,
		ENHANCED = 3,
		ANONYMOUS = 42
	}

	/// <summary>
	/// Values 1 to 5; 0, the default of any field of this type, has no name.
	/// </summary>
	public enum E_LICENSE_FEATURES : int
	{
		USER = 1,
		LINES = 2,
		CLIENTS = 3,
		REPLICATOR = 4,
		ANALYTICS = 5
	}

	/// <summary>
	/// Listed out of order as TASK_ADD 1, TASK_MODIFY 2, TASK_REMOVE 3, the same numbers as
	/// JournalEventReason NEW, MODIFY and DELETE; 0 has no name.
	/// </summary>
	public enum TaskEventType : int
	{
		TASK_MODIFY = 2,
		TASK_ADD = 1,
		TASK_REMOVE  = 3
	};

	/// <summary>
	/// U8SCALLID is 1, so CONNECTIONID is 2 and LOGCONNECTIONID is 3, and the default 0 has no
	/// name; the next two enums also start at 1.
	/// </summary>
	public enum E_AV_CALLORCONNECTIONVALUE_TYPE
	{
		U8SCALLID = 1,
		CONNECTIONID,
		LOGCONNECTIONID
	}

	public enum E_AV_ENDPOINTIDVALUE_TYPE
	{
		U8SENDPOINTID = 1,
		LOGENDPOINTID
	}

	public enum E_OPTIONALPARAMVALUE_TYPE
	{
		INTEGERDATA = 1,
		BINARYDATA,
		STRINGDATA
	}

	/// <summary>
	/// AV_UNKNOWN = 1, and the rest count on from there, ending at AV_DISC_NORMAL = 9.
	/// </summary>
	public enum E_AV_CALLPARTY_STATE : long
	{
		AV_UNKNOWN = 1,
		AV_INIT_DEVICE,
		AV_CONNECTING,
		AV_INC_CALL,
		AV_RINGING,
		AV_CONNECTED,
		AV_MEDIA_CONNECTED,
		AV_DISC_FAIL,
		AV_DISC_NORMAL
	}

	/// <summary>
	/// IDLE = 0 is the default; CONNECT jumps to 10, so 3 to 9 have no name.
	/// </summary>
	public enum E_AV_CALLSTATE : long
	{
		UNKNOWN = -1,
		IDLE = 0,
		CALL_PROC = 1,
		ALERT = 2,
		CONNECT = 10
	}

	/// <summary>
	/// UNKNOWN is -1, and JSEP_AV = 0 is the default value.
	/// </summary>
	public enum E_AV_CALLTYPE : long
	{
		UNKNOWN = -1,
		JSEP_AV = 0,
		JSEP_A = 1,
		JSEP_D = 2
	}

	/// <summary>
	/// Two explicit ranges, 0 to 21 and 1024 to 1037, plus NO_CAUSE = -1; the default 0 is
	/// NORMAL_CALL_CLEARING.
	/// </summary>
	public enum E_AV_DROPREASON : long
	{
		NORMAL_CALL_CLEARING = 0,
		BUSY = 1,
		CANCEL = 2,
		OTHER_PARTY_GOT_THE_CALL = 3,
		ENDPOINT_REMOVED = 4,
		UNKNOWN = 5,
		GENERAL_ERROR = 6,
		CLIENT_REMOVED_ALL_CALLS = 7,
		ONLY_ONE_CALL_ALLOWED = 8,
		CLIENT_CALL_NOT_POSSIBLE = 9,
		UNSUPPORTED_CALLTYPE = 10,
		INIT_FAILED = 11,
		INIT_DEV_FAILED = 12,
		INIT_MIC_FAILED = 13,
		INIT_SPEAK_FAILED = 14,
		INIT_CAM_FAILED = 15,
		REJECT = 16,
		WEBRTC_CALL_MESS_ERROR = 17,
		WEBRTC_ANSWER_ERROR = 18,
		CONNECT_TIMEOUT = 19,
		MEDIA_CONN_TIMEOUT = 20,
		AVSERVICE_DISABLED = 21,
		ALTERNATIVE_SESSION = 1024,
		CONNECTIVITY_ERROR = 1025,
		DECLINE = 1026,
		EXPIRED = 1027,
		FAILED_APPLICATION = 1028,
		FAILED_TRANSPORT = 1029,
		GONE = 1030,
		INCOMPATIBLE_PARAMETERS = 1031,
		MEDIA_ERROR = 1032,
		SECURITY_ERROR = 1033,
		SUCCESS = 1034,
		TIMEOUT = 1035,
		UNSUPPORTED_APPLICATIONS = 1036,
		UNSUPPORTED_TRANSPORTS = 1037,
		NO_CAUSE = -1
	}

	public enum E_AV_EVENTTYPE
	{
		AV_NEWCALL,
		AV_MAKECALL,
		AV_CALLSTATECHANGED,
		AV_CALLMESSAGE,
		AV_CONNECT,
		AV_ALERT,
		AV_DROPCALL
	}

	/// <summary>
	/// UNKNOWN is -1 and FRISS_UND_STIRB is 0, the default; the other members run from 1 to 5.
	/// </summary>
	public enum E_AV_MESSAGETYPE : long
	{
		UNKNOWN = -1,
		FRISS_UND_STIRB = 0,
		ICE_CANDIDATE = 1,
		ICE_CANDIDATE_SDP = 2,
		CAM_CONTROL = 3,
		MY_DEVICE_STATE = 4,
		ICE_CANDIDATE_END = 5
	}

	/// <summary>
	/// STUN = 1 and TURN = 2; the default 0 has no name.
	/// </summary>
	public enum E_STUNandTURN_TYPE
	{
		STUN = 1,
		TURN
	}

	public enum E_TLSSecurityOption : long
	{
		/// <summary>
		/// Marked obsolete with error set to true, so any reference to TLS_Unsecured in source
		/// fails to compile, yet 0 is still the default of the type and casting 0 still yields this
		/// member.
		/// </summary>
		[Obsolete("Please use TLS_Secured!!", true)]
		TLS_Unsecured = 0,
		TLS_Secured = 1,
		TLS_Trusted = 2
	}

}
