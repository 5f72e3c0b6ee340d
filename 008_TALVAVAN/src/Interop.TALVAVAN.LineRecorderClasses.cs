/*
 * Exposes a COM component to managed code through two creatable classes, LineClass and
 * NiceRecorderClass, and a set of enums that give names to the numbers the component uses. A C#
 * call on one of the classes goes through the runtime to the COM object made from that class's
 * Guid. String parameters travel as BSTRs, object parameters as VARIANTs, and results come back
 * the same way. Each class also names an event source interface, given as a list ended by two null
 * characters, so the component can raise events to managed handlers. Every Guid, DispId and enum
 * value must equal what the component defines, or calls and decoded numbers stop lining up.
 */
namespace TALVAVAN {

    /// <summary>
    /// The Guid must match the coclass registered by the COM component, because instances are
    /// created from it. With ComImport every member below has no managed body, and calls are
    /// forwarded to that COM object.
    /// </summary>
    [ System.Runtime.InteropServices.GuidAttribute("FD074672-9DCB-11D3-9313-0008C799EBB1")]
    [ System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [ System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [ System.Runtime.InteropServices.ComSourceInterfacesAttribute((string)"TALVAVAN.ILineEvents\0\0") ]
    [ System.Runtime.InteropServices.ComImportAttribute()]
    public partial class LineClass :
        ILine, Line, ILineEvents_Event {

        /// <summary>
        /// PreserveSig keeps the declared signature exactly as the component exposes it. Changing a
        /// return type, parameter type or parameter order breaks the call. The same holds for every
        /// member in both classes.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(23)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern Call GetCallByIndex(short callIndex) ;

        /// <summary>
        /// Looks a call up by an int id, where GetCallByIndex takes a short position, so positions
        /// above 32767 cannot be passed. Either result is marshaled back as a COM interface pointer
        /// and handed out as Call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(24)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern Call GetCallById(int callId) ;

        /// <summary>
        /// Both the destination and the correlator go to the component as BSTRs. A null C# string
        /// arrives as a null BSTR, not as an empty one.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(25)]
        public virtual extern int MakeCall([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string destNumber, [ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string correlator) ;

        /// <summary>
        /// Takes a call by its int id. get_IsTakeCallPossible takes the same id, so a caller can
        /// test an id before calling this. The query sits at DispId 42, against 26 here.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(26)]
        public virtual extern int TakeCall(int callId) ;

        /// <summary>
        /// Uses the same id scheme as TakeCall. Its query get_IsReleaseCallPossible is at DispId
        /// 43, one above the TakeCall query, just as 27 is one above 26.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(27)]
        public virtual extern int ReleaseCall(int callId) ;

        /// <summary>
        /// Takes the id of a held call. HoldCall takes no id at all, so the choice of which call
        /// gets held is made on the component side, not here.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(28)]
        public virtual extern int TransferCall(int heldCallId) ;

        /// <summary>
        /// Like TransferCall, names the held call by its int id. ConferenceEnd, at DispId 69, takes
        /// no argument.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(29)]
        public virtual extern int Conference(int heldCallId) ;

        /// <summary>
        /// No call id is passed, so the component decides which call it acts on. The int result is
        /// returned unchanged to the caller.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(30)]
        public virtual extern int HoldCall() ;

        /// <summary>
        /// Agent, team and password are sent as BSTRs. outbound and internetTools are VARIANTs
        /// marked optional, so a C# caller may leave them out and System.Type.Missing is passed in
        /// their place.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(31)]
        public virtual extern int Logon([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Agent, [ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Team, [ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Password, [ System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object outbound, [ System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object internetTools) ;

        /// <summary>
        /// Takes the same three strings as Logon but none of its optional VARIANTs. The password
        /// travels as a plain BSTR like the other two.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(32)]
        public virtual extern int Logoff([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Agent, [ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Team, [ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Password) ;

        /// <summary>
        /// WrapUp, Withdraw and Pause each have an End member at the next DispId (33/34, 35/36,
        /// 37/38). None of the End members takes an argument, so the component has to keep the open
        /// state between the two calls.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(33)]
        public virtual extern int WrapUp() ;

        /// <summary>
        /// Takes nothing, so it acts on whatever wrap-up state the component holds for this object.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(34)]
        public virtual extern int WrapUpEnd() ;

        /// <summary>
        /// Cause is a 16-bit short, so it ranges from -32768 to 32767. get_WithdrawCause takes the
        /// same short type and returns a BSTR for it.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(35)]
        public virtual extern int Withdraw(short Cause) ;

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(36)]
        public virtual extern int WithdrawEnd() ;

        /// <summary>
        /// Starts a state that PauseEnd, one DispId higher, closes without any argument.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(37)]
        public virtual extern int Pause() ;

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(38)]
        public virtual extern int PauseEnd() ;

        /// <summary>
        /// The date is passed as one BSTR. Nothing on the managed side parses or checks it, so the
        /// text must already be in the form the component reads.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(39)]
        public virtual extern int SetDateAndTime([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string szDate) ;

        /// <summary>
        /// SpecialName marks this as the getter of an indexed property. From C# it is called as a
        /// plain method with the short cause, and the returned BSTR becomes a managed string.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(41)]
        [System.Runtime.CompilerServices.SpecialName]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string get_WithdrawCause(short nCause) ;

        /// <summary>
        /// Returns only a bool for the given call id. It tells whether TakeCall is expected to work
        /// for that id, not why it would not.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(42)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_IsTakeCallPossible(int callId) ;

        /// <summary>
        /// Same shape as get_IsTakeCallPossible: one int call id in, one bool out, for ReleaseCall.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(43)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_IsReleaseCallPossible(int callId) ;

        /// <summary>
        /// Takes no handle. The record members that follow take int handles, and
        /// get_AvailablePreviewRecordHandle returns one such handle for a short index.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(46)]
        public virtual extern int PreviewRecord() ;

        /// <summary>
        /// RecordCancel through ChainedRecord use DispIds 47 to 53, and their get_Is...Possible
        /// queries use 54 to 60 in the same order. Each query is therefore its action plus 7; for
        /// example, RecordReject is 48 and get_IsRecordRejectPossible is 55.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(47)]
        public virtual extern int RecordCancel(int handle) ;

        /// <summary>
        /// Takes the same int record handle as RecordCancel. Its query is at 48 + 7 = 55.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(48)]
        public virtual extern int RecordReject(int handle) ;

        /// <summary>
        /// Acts on a record handle. DoNotCallByPhoneNumber, at DispId 74, takes a phone number
        /// string instead of an int handle.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(49)]
        public virtual extern int DoNotCall(int handle) ;

        /// <summary>
        /// Takes a record handle. The matching query is get_IsRecordProcessedPossible at 50 + 7 =
        /// 57.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(50)]
        public virtual extern int RecordProcessed(int handle) ;

        /// <summary>
        /// Its query is named get_IsUpdateCallCompStatsPossible, with the shorter spelling, at
        /// DispId 58.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(51)]
        public virtual extern int UpdateCallCompletionStats(int handle) ;

        /// <summary>
        /// Takes a record handle. The query is get_IsRecordReschedulePossible at 52 + 7 = 59.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(52)]
        public virtual extern int RecordReschedule(int handle) ;

        /// <summary>
        /// The last of the record actions, at 53. Its query get_IsChainedRecordPossible closes the
        /// run at 60.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(53)]
        public virtual extern int ChainedRecord(int handle) ;

        /// <summary>
        /// Each of these queries takes the same int handle as its action and returns only a bool.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(54)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_IsRecordCancelPossible(int handle) ;

        /// <summary>
        /// Query for RecordReject on the same handle, at 48 + 7 = 55.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(55)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_IsRecordRejectPossible(int handle) ;

        /// <summary>
        /// Query for DoNotCall on a record handle, at 56. DoNotCallByPhoneNumber has no query of
        /// its own here.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(56)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_IsDoNotCallPossible(int handle) ;

        /// <summary>
        /// Query for RecordProcessed, at 57.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(57)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_IsRecordProcessedPossible(int handle) ;

        /// <summary>
        /// Query for UpdateCallCompletionStats, at 58, though the names differ in spelling.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(58)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_IsUpdateCallCompStatsPossible(int handle) ;

        /// <summary>
        /// Query for RecordReschedule, at 59.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(59)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_IsRecordReschedulePossible(int handle) ;

        /// <summary>
        /// Query for ChainedRecord, at 60, the last of the seven queries.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(60)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_IsChainedRecordPossible(int handle) ;

        /// <summary>
        /// Getter and setter share DispId 61, as a COM property's get and put do. The getter
        /// returns bool for a handle.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(61)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern bool get_ContactDataVisible(int handle) ;
        /// <summary>
        /// In a COM put accessor the new value is the last parameter. So handle comes first and p1
        /// carries the new value as an int.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(61)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_ContactDataVisible(int handle, int p1) ;

        /// <summary>
        /// Returns the field count for a handle as a short, the same type get_ContactDataKey takes
        /// as its field position. A count above 32767 cannot be represented.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(62)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern short get_NumberOfRecordFields(int handle) ;

        /// <summary>
        /// The @ prefix makes field usable as a plain identifier. The key string returned here is
        /// the same kind of string key that get_ContactDataValue, set_ContactDataValue and
        /// DelContactDataKey take.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(63)]
        [System.Runtime.CompilerServices.SpecialName]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string get_ContactDataKey(int handle, short @field) ;

        /// <summary>
        /// The value comes back as a VARIANT turned into object, so its runtime type is whatever
        /// the component stored, for example an int or a string. The caller must check or convert
        /// it.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(64)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_ContactDataValue(int handle, [ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string key);
        /// <summary>
        /// Shares DispId 64 with the getter. The key comes before the new value p2, which is sent
        /// as a VARIANT, so any value the marshaler can turn into a VARIANT may be passed.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(64)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_ContactDataValue(int handle, [ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string key, [ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p2) ;

        /// <summary>
        /// HandleOrCallingList is a VARIANT, so the one parameter can carry an int or a string.
        /// sCampaign is optional and is sent as System.Type.Missing when it is left out.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(66)]
        [System.Runtime.CompilerServices.SpecialName]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string get_OutboundScriptingURL([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object HandleOrCallingList, [ System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object sCampaign) ;

        /// <summary>
        /// Returns an int count for one campaign name. get_CallingListName takes that same name
        /// again with an int index, so listing a campaign takes one count call plus one name call
        /// per index.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(67)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern int get_NbCallingLists([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string CampaignName) ;

        /// <summary>
        /// Index is an int here, unlike the short indexes of GetCallByIndex and
        /// get_AvailablePreviewRecordHandle.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(68)]
        [System.Runtime.CompilerServices.SpecialName]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string get_CallingListName([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string CampaignName, int Index) ;

        /// <summary>
        /// Takes no argument, unlike Conference, which names the held call by id.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(69)]
        public virtual extern int ConferenceEnd() ;

        /// <summary>
        /// No call id is passed, so the component chooses the calls involved.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(73)]
        public virtual extern int AlternateCall() ;

        /// <summary>
        /// Keyed by a BSTR phone number rather than an int record handle. The number is sent as
        /// text, so leading zeros or a plus sign reach the component unchanged.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(74)]
        public virtual extern int DoNotCallByPhoneNumber([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string sPhoneNumber) ;

        /// <summary>
        /// Turns a short index into an int record handle, the kind of handle the record members
        /// above take.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(78)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern int get_AvailablePreviewRecordHandle(short Index) ;

        /// <summary>
        /// Takes the contact number as a BSTR and returns an int. ContactSave and ContactCancel
        /// take an int nhandle.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(80)]
        public virtual extern int ContactAdd([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string pContactNumber) ;

        /// <summary>
        /// Takes an int nhandle. ContactCancel, the next member, takes the same kind of handle.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(81)]
        public virtual extern int ContactSave(int nhandle) ;

        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(82)]
        public virtual extern int ContactCancel(int nhandle) ;

        /// <summary>
        /// The number is a BSTR, so any digits, separators or prefix are passed exactly as typed,
        /// with no numeric conversion.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(84)]
        public virtual extern int ConfigAgent([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string pNumber) ;

        /// <summary>
        /// Returns bool, unlike most members here, which return int. It takes the same handle and
        /// key pair as get_ContactDataValue.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(88)]
        public virtual extern bool DelContactDataKey(int handle, [ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string key) ;
    }

    /// <summary>
    /// A separate coclass with its own Guid and event source. Recording is driven through this
    /// object, not through LineClass.
    /// </summary>
    [ System.Runtime.InteropServices.GuidAttribute("E720CDD2-BDC3-11D3-9250-0008C799EBB1")]
    [ System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [ System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [ System.Runtime.InteropServices.ComSourceInterfacesAttribute((string)"TALVAVAN.INiceRecorderEvents\0\0") ]
    [ System.Runtime.InteropServices.ComImportAttribute()]
    public partial class NiceRecorderClass :
        INiceRecorder, NiceRecorder, INiceRecorderEvents_Event {

        /// <summary>
        /// Takes one BSTR comment and returns bool. NiceStartRecordEx, at DispId 7, takes up to
        /// three VARIANT comments and returns a short, so the two forms report their results in
        /// different types.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern bool NiceStartRecord([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Comment) ;

        /// <summary>
        /// Mirrors NiceStartRecord: one BSTR comment in, a bool out.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        public virtual extern bool NiceStopRecord([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Comment) ;

        /// <summary>
        /// Comment1 is required and the other two are optional, so at least one comment is always
        /// sent. Each is a VARIANT, so a string or a number can be passed.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        public virtual extern short UpdateCall([ System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Comment1, [ System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Comment2, [ System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Comment3) ;

        /// <summary>
        /// All three comments are optional here, so it can be called with none. Omitted ones are
        /// passed as System.Type.Missing, not as null.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        public virtual extern short NiceStartRecordEx([ System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Comment1, [ System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Comment2, [ System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Comment3) ;

        /// <summary>
        /// Same optional VARIANT comments as NiceStartRecordEx, with a short result.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        public virtual extern short NiceStopRecordEx([ System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Comment1, [ System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Comment2, [ System.Runtime.InteropServices.OptionalAttribute(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Comment3) ;
    }
    /// <summary>
    /// Each value is the number the component reports, so the numbers must not change. Zero means
    /// the state is not known.
    /// </summary>
    public enum LineStates {
        /// <summary>
        /// An int from the component can be cast to LineStates directly. A number outside 0 to 8
        /// still casts, but matches no name, which Enum.IsDefined reports as false.
        /// </summary>
        RALLAREX_AGEMT_STATE_UNKNOWN = 0,
        RALLAREX_AGENT_STATE_LOGGED_OUT = 1,
        RALLAREX_AGENT_STATE_LOGGED_IN = 2,
        RALLAREX_AGENT_STATE_AFFECTED = 3,
        RALLAREX_AGENT_STATE_WITHDRAWED = 4,
        RALLAREX_AGENT_STATE_WRAPUP = 5,
        RALLAREX_AGENT_STATE_PAUSE = 6,
        RALLAREX_AGENT_STATE_TRANSACTION = 7,
        /// <summary>
        /// BUSY is 8, the top named state, so the named states are exactly 0 through 8 with no
        /// gaps.
        /// </summary>
        RALLAREX_AGENT_STATE_BUSY = 8,
    }

    /// <summary>
    /// These start at 1, so an enum field left at its default of 0 matches no named service.
    /// </summary>
    public enum OutboundServices {
        /// <summary>
        /// OutboundCampaign is 1 here, while ServiceOptions uses 2 for its campaign bit. So casting
        /// 1 to ServiceOptions lands on RALLAREX_SO_NICE_RECORDER instead.
        /// </summary>
        OutboundCampaign = 1,
        /// <summary>
        /// OutboundScripting is 2. Read as a ServiceOptions value, 2 would mean the outbound
        /// campaign bit instead.
        /// </summary>
        OutboundScripting = 2,
    }

    /// <summary>
    /// Zero is success and every error lies from 1000 to 1031. A status can therefore be tested
    /// against zero before it is matched to a named error.
    /// </summary>
    public enum PCAgentErrorTypes {
        /// <summary>
        /// Subtracting 1000 from an error gives its offset, from 0 to 31 across the 32 errors; for
        /// example, 1014 gives 14.
        /// </summary>
        RALLAREX_PCAGENT_SUCCESS = 0,
        /// <summary>
        /// 1000 is the lowest error code. A nonzero status below 1000 or above 1031 matches no name
        /// and prints as its bare number.
        /// </summary>
        RALLAREX_ERR_PCAGENT_OBJECT_UNKNOWN = 1000,
        RALLAREX_ERR_PCAGENT_CLIENT_CREATION = 1001,
        RALLAREX_ERR_PCAGENT_CONNECT_IN_PROGRESS = 1002,
        RALLAREX_ERR_PCAGENT_CLIENT_ALLREADY_CONNECTED = 1003,
        RALLAREX_ERR_PCAGENT_HOST_NAME_REQUIRED = 1004,
        RALLAREX_ERR_PCAGENT_INVALID_HOST_NAME = 1005,
        RALLAREX_ERR_PCAGENT_INVALID_PORT_NUMBER = 1006,
        RALLAREX_ERR_PCAGENT_TERMINAL_NAME_REQUIRED = 1007,
        RALLAREX_ERR_PCAGENT_INVALID_TERMINAL_NAME = 1008,
        RALLAREX_ERR_PCAGENT_TERMINAL_NAME_TWICE = 1009,
        RALLAREX_ERR_PCAGENT_INVALID_SITE_NAME = 1010,
        RALLAREX_ERR_PCAGENT_OPEN_SOCKET = 1011,
        RALLAREX_ERR_PCAGENT_CONNECT_TIMEOUT = 1012,
        RALLAREX_ERR_PCAGENT_SOCKET_WRITE = 1013,
        RALLAREX_ERR_PCAGENT_PING_PONG_TIMEOUT = 1014,
        RALLAREX_ERR_PCAGENT_DISCONNECTED_BY_SERVER = 1015,
        RALLAREX_ERR_PCAGENT_IP_ADDRESS_UNAVIALABLE = 1016,
        RALLAREX_ERR_PCAGENT_DIR_NUMBER_REQUIRED = 1017,
        RALLAREX_ERR_PCAGENT_CLIENT_ALLREADY_ATTACHED = 1018,
        RALLAREX_ERR_PCAGENT_CLIENT_NOT_FOUND = 1019,
        RALLAREX_ERR_PCAGENT_INVALID_DIR_NUMBER = 1020,
        RALLAREX_ERR_PCAGENT_SAME_OBJECT_ATTACHED = 1021,
        RALLAREX_ERR_PCAGENT_DETTACHED_FROM_CLIENT = 1022,
        RALLAREX_ERR_PCAGENT_CLIENT_DISCONNECTED = 1023,
        RALLAREX_ERR_PCAGENT_OBJECT_NOT_REGISTERED = 1024,
        RALLAREX_ERR_PCAGENT_OPERATION_UNKNOWN = 1025,
        RALLAREX_ERR_PCAGENT_SUBOPERATION_UNKNOWN = 1026,
        RALLAREX_ERR_PCAGENT_RESPONSE_TIMEOUT = 1027,
        RALLAREX_ERR_PCAGENT_RESPONSE_DIR_NUMBER = 1028,
        RALLAREX_ERR_PCAGENT_RESPONSE_NO_INFORMATION = 1029,
        RALLAREX_ERR_PCAGENT_FORBIDDEN_OPERATION = 1030,
        /// <summary>
        /// 1031 is the highest error code, so a cast of 1032 gives a value with no named member.
        /// </summary>
        RALLAREX_ERR_PCAGENT_NULL_OBJECT_KEY = 1031,
    }

    /// <summary>
    /// The values from 0 to 6 are distinct states. 255 stands for any status outside that set.
    /// </summary>
    public enum PilotStatus {
        /// <summary>
        /// Zero is OPENED, so a PilotStatus field left at its default reads as opened. This differs
        /// from OutboundServices, where 0 matches nothing.
        /// </summary>
        RALLAREX_PILOT_OPENED = 0,
        RALLAREX_PILOT_BLOCKED = 1,
        RALLAREX_PILOT_BLOCKEDONRULE = 2,
        RALLAREX_PILOT_BLOCKEDONBLOCKEDRULE = 3,
        RALLAREX_PILOT_FORWARDING = 4,
        RALLAREX_PILOT_FORWARDINGONRULE = 5,
        RALLAREX_PILOT_BLOCKEDONGENERALFORWARDINGRULE = 6,
        /// <summary>
        /// A number such as 7 casts to an unnamed value, not to OTHERSTATUS. The cast does not fold
        /// unknown numbers into 255.
        /// </summary>
        RALLAREX_PILOT_OTHERSTATUS = 255,
    }

    /// <summary>
    /// Each value is a separate bit, so several servers can be reported together. For example, 1 |
    /// 4 = 5 means the phone and OLE servers are OK. Test with a bitwise and, not equality.
    /// </summary>
    public enum ServerStatus {
        /// <summary>
        /// The enum has no Flags attribute, so ToString on a combined value such as 3 prints the
        /// number rather than the names.
        /// </summary>
        RALLAREX_PHONE_SERVER_OK = 1,
        RALLAREX_STATISTICS_SERVER_OK = 2,
        /// <summary>
        /// All three bits set gives 1 | 2 | 4 = 7. A value of 0 means no server is OK and has no
        /// name.
        /// </summary>
        RALLAREX_OLE_SERVER_OK = 4,
    }

    /// <summary>
    /// These are bit values like ServerStatus and can be combined. For example, 2 | 4 = 6 is
    /// outbound campaign plus CCI. They differ from the numbering of OutboundServices.
    /// </summary>
    public enum ServiceOptions {
        /// <summary>
        /// This enum also lacks the Flags attribute. (value &amp; RALLAREX_SO_CCI) != 0 tests one
        /// option within a combined value such as 5.
        /// </summary>
        RALLAREX_SO_NICE_RECORDER = 1,
        RALLAREX_SO_OUTBOUND_CAMPAIGN = 2,
        /// <summary>
        /// The highest bit is 4, so every combination of these options lies between 1 and 7.
        /// </summary>
        RALLAREX_SO_CCI = 4,
    }
}
