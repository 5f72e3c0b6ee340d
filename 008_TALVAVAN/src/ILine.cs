/*
 * Declares a late-bound COM automation interface for a server object that exposes call,
 * agent-session, record and contact operations. The runtime never implements ILine. It only wraps
 * a COM object obtained elsewhere, and every member call becomes an IDispatch::Invoke keyed by the
 * member's DispId. Strings cross the boundary as BSTRs, loosely typed arguments and results as
 * VARIANTs, and calls as interface pointers typed as TALVAVAN.Call. Every member carries
 * PreserveSig, so the declared int or bool is the result the caller receives and must check
 * itself.
 */
namespace TALVAVAN {
    using System;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The GUID names the interface to COM. Because the interface is InterfaceIsIDispatch, the
    /// order and number of the declarations below do not matter, but each DispId must equal the
    /// server's. Changing one silently sends that call to a different server member or to none.
    /// FDispatchable records the same dispatch capability in the type-library flags.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("FD074671-9DCB-11D3-9313-0008C799EBB1")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface ILine {
        
        /// <summary>
        /// The returned pointer is marshalled as an interface and wrapped as TALVAVAN.Call. The
        /// index here is a 16-bit short (range -32768 to 32767), while GetCallById takes a 32-bit
        /// int, so the two lookups do not accept interchangeable values.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(23)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        TALVAVAN.Call GetCallByIndex(short callIndex);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(24)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        TALVAVAN.Call GetCallById(int callId);
        
        /// <summary>
        /// Both strings are passed as BSTRs, and a null .NET string marshals as a null BSTR. The
        /// int result is returned as is.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(25)]
        int MakeCall([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string destNumber, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string correlator);
        
        /// <summary>
        /// TakeCall, ReleaseCall, TransferCall and Conference all take a single int call id, the
        /// same type GetCallById accepts. HoldCall and the later no-argument members take nothing,
        /// so they act on whatever the server treats as the current state.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(26)]
        int TakeCall(int callId);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(27)]
        int ReleaseCall(int callId);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(28)]
        int TransferCall(int heldCallId);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(29)]
        int Conference(int heldCallId);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(30)]
        int HoldCall();
        
        /// <summary>
        /// The first three arguments are BSTRs, the same three that Logoff takes. The last two are
        /// VARIANT-typed objects marked Optional, so the server must cope with them being absent or
        /// of any automation type.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(31)]
        int Logon([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Agent, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Team, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Password, [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object outbound, [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object internetTools);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(32)]
        int Logoff([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Agent, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Team, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Password);
        
        /// <summary>
        /// WrapUp, Withdraw, Pause and their End counterparts form begin/end pairs at consecutive
        /// DispIds (33–38). Only Withdraw takes an argument, a short cause, and get_WithdrawCause
        /// accepts that same short type.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(33)]
        int WrapUp();
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(34)]
        int WrapUpEnd();
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(35)]
        int Withdraw(short Cause);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(36)]
        int WithdrawEnd();
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(37)]
        int Pause();
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(38)]
        int PauseEnd();
        
        /// <summary>
        /// The date is passed as a plain BSTR with no DateTime conversion on this side, so its
        /// format is whatever the server parses.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(39)]
        int SetDateAndTime([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string szDate);
        
        /// <summary>
        /// The get_ prefix here is part of an ordinary method name and has no effect on dispatch,
        /// which uses DispId 41 alone. The short argument matches the type Withdraw takes.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(41)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_WithdrawCause(short nCause);
        
        /// <summary>
        /// Takes the same int call id as TakeCall, and get_IsReleaseCallPossible likewise mirrors
        /// ReleaseCall. The answers come back as bool instead of the int the action members return.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(42)]
        bool get_IsTakeCallPossible(int callId);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(43)]
        bool get_IsReleaseCallPossible(int callId);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(46)]
        int PreviewRecord();
        
        /// <summary>
        /// The record actions at DispIds 47–53 each take one int handle. The get_Is…Possible
        /// members at 54–60 mirror them one-for-one, seven DispIds apart: RecordCancel 47 pairs
        /// with get_IsRecordCancelPossible 54, and ChainedRecord 53 pairs with
        /// get_IsChainedRecordPossible 60.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(47)]
        int RecordCancel(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(48)]
        int RecordReject(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(49)]
        int DoNotCall(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(50)]
        int RecordProcessed(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(51)]
        int UpdateCallCompletionStats(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(52)]
        int RecordReschedule(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(53)]
        int ChainedRecord(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(54)]
        bool get_IsRecordCancelPossible(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(55)]
        bool get_IsRecordRejectPossible(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(56)]
        bool get_IsDoNotCallPossible(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(57)]
        bool get_IsRecordProcessedPossible(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(58)]
        bool get_IsUpdateCallCompStatsPossible(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(59)]
        bool get_IsRecordReschedulePossible(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(60)]
        bool get_IsChainedRecordPossible(int handle);
        
        /// <summary>
        /// The getter and the setter below share DispId 61, so they address one server member and
        /// must be renumbered together. The getter yields bool, but the setter's p1 is an int.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(61)]
        bool get_ContactDataVisible(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(61)]
        void set_ContactDataVisible(int handle, int p1);
        
        /// <summary>
        /// The count is a short, matching the short field argument of get_ContactDataKey. A key
        /// obtained by index can then be passed as the BSTR key to get_ContactDataValue.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(62)]
        short get_NumberOfRecordFields(int handle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(63)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_ContactDataKey(int handle, short field);
        
        /// <summary>
        /// The value comes back as a VARIANT, so its runtime .NET type depends on what the server
        /// stored under the key. The setter below shares DispId 64 and takes the value as a VARIANT
        /// too.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(64)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_ContactDataValue(int handle, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string key);
        
        /// <summary>
        /// Writes a VARIANT under a string key for the given handle. DelContactDataKey removes a
        /// key and reports the outcome as bool, not int.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(64)]
        void set_ContactDataValue(int handle, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string key, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object p2);
        
        /// <summary>
        /// HandleOrCallingList is a VARIANT, so the caller picks its type and the server must
        /// interpret it. The optional sCampaign VARIANT may be left absent.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(66)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_OutboundScriptingURL([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object HandleOrCallingList, [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object sCampaign);
        
        /// <summary>
        /// Returns an int count for a campaign named by BSTR. get_CallingListName then takes the
        /// same campaign name plus an int Index to fetch one entry.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(67)]
        int get_NbCallingLists([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string CampaignName);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(68)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_CallingListName([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string CampaignName, int Index);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(69)]
        int ConferenceEnd();
        
        /// <summary>
        /// AlternateCall and ConferenceEnd take no arguments and return int like the other call
        /// actions.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(73)]
        int AlternateCall();
        
        /// <summary>
        /// Unlike DoNotCall, which takes an int handle, this variant identifies its target by a
        /// phone-number BSTR.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(74)]
        int DoNotCallByPhoneNumber([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string sPhoneNumber);
        
        /// <summary>
        /// Takes a 16-bit short index and yields an int. The int type matches the handle parameter
        /// of the record members above.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(78)]
        int get_AvailablePreviewRecordHandle(short Index);
        
        /// <summary>
        /// ContactAdd takes a BSTR and returns an int, and ContactSave and ContactCancel each take
        /// an int nhandle. All three report through their int results.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(80)]
        int ContactAdd([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string pContactNumber);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(81)]
        int ContactSave(int nhandle);
        
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(82)]
        int ContactCancel(int nhandle);
        
        /// <summary>
        /// ConfigAgent passes a single BSTR and returns an int.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(84)]
        int ConfigAgent([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string pNumber);
        
        /// <summary>
        /// This member returns bool, unlike the int returned by most action members, so callers
        /// test it as a truth value, not a status code.
        /// </summary>
        [System.Runtime.InteropServices.PreserveSigAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(88)]
        bool DelContactDataKey(int handle, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string key);
    }
}
