#pragma warning disable 1591

namespace SelneNo {
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Top-level interface of the server. It is ComImport with no InterfaceType attribute, so the
    /// runtime treats it as dual and early-bound calls go through the vtable. Member declaration
    /// order must therefore match the server's slot layout: adding, removing or reordering a member
    /// shifts every later slot. Late-bound callers use the DispIds instead.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.GuidAttribute("8DC1A9DA-C5F2-4ECB-8F74-54B3D22B810D")]
    public interface IApplication {
        
        /// <summary>
        /// Takes no arguments and returns nothing. A failing HRESULT from the server surfaces as an
        /// exception, usually COMException, and its HResult property holds the code, which can be
        /// compared with the Failures members.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        void Connect();
        
        /// <summary>
        /// This is a dispatched server method that happens to be called Dispose. Calling it does
        /// not release the runtime callable wrapper; that needs Marshal.ReleaseComObject or
        /// finalization.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        void Dispose();
        
        /// <summary>
        /// ServerAddress is marshaled as a BSTR and ServerPort as a plain 32-bit value. Nothing on
        /// the managed side checks the port range, and a null address goes across as a null BSTR.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        void SetServer([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string ServerAddress, [System.Runtime.InteropServices.InAttribute()] int ServerPort);
        
        /// <summary>
        /// Both strings are In-only BSTRs, so the server receives copies and nothing is written
        /// back into the managed strings.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        void SetLogin([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string UserName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string UserPasswd);
        
        /// <summary>
        /// The marshaler converts the returned BSTR into a managed string and frees the native
        /// copy; a null BSTR comes back as null. OnNewUserMessage has no parameter, so this is the
        /// shown member that yields message text.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetNextUserMessage();
    }

    /// <summary>
    /// Call collection exposed only through the standard COM new-enum member. foreach walks
    /// whatever the server's enumerator yields; there is no count or index member here.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.GuidAttribute("205A7F37-4BE5-4F86-82C7-0D5421C64A2F")]
    public interface ICalls : System.Collections.IEnumerable {
        
        /// <summary>
        /// DispId -4 is the standard DISPID_NEWENUM, and the custom marshaler turns the returned
        /// IEnumVARIANT into an IEnumerator so foreach works. The assembly-qualified type name is
        /// split across concatenated literals and must stay exact, or marshaling fails at call
        /// time. The new modifier hides IEnumerable.GetEnumerator so that this marshaled version is
        /// the one bound.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, Cu" +
            "stomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a" +
            "3a")]
        new System.Collections.IEnumerator GetEnumerator();
    }

    /// <summary>
    /// Operations on a single call, declared as a dual interface. Vtable order follows declaration
    /// order, while late binding uses the DispIds, which are 1 to 5 and then 14.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.GuidAttribute("F7B01A06-A173-40B5-BC8C-B03B0797183A")]
    public interface ICall {
        
        /// <summary>
        /// Takes no arguments; any refusal from the server arrives as an exception rather than a
        /// return value.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        void Answer();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        void Hangup();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        void MergeCall();
        
        /// <summary>
        /// ToNumber goes across as a BSTR with no format or null check on the managed side.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        void RedirectTo([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string ToNumber);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        void Unhold();
        
        /// <summary>
        /// The DispId jumps from 5 to 14. Late-bound calls dispatch by this number, so it must stay
        /// 14, even though early-bound calls reach it through the slot after Unhold.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        void StartCallRecording();
    }
    
    /// <summary>
    /// Line collection, shaped exactly like ICalls: only the new-enum member, no count or indexer.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.GuidAttribute("5248862A-104F-466B-8326-F41BA8DE6C98")]
    public interface ILines : System.Collections.IEnumerable {
        
        /// <summary>
        /// Same DISPID_NEWENUM and custom-marshaler arrangement as ICalls.GetEnumerator; the split
        /// type-name literal must stay byte-for-byte intact.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, Cu" +
            "stomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a" +
            "3a")]
        new System.Collections.IEnumerator GetEnumerator();
    }

    /// <summary>
    /// Per-line operations, declared dual like the other interfaces, so the slot order of these six
    /// members is fixed by their declaration order.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.GuidAttribute("F2EA2047-5D4B-4393-A5A4-AFF5B973A134")]
    public interface ILine {
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        void Open();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        void Close();
        
        /// <summary>
        /// Returns the new call as an interface pointer, wrapped in a runtime callable wrapper
        /// typed as Call; a null pointer from the server yields null. The number is marshaled as a
        /// BSTR.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        SelneNo.Call MakeCall([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string ToNumber);
        
        /// <summary>
        /// Operates on the line as a whole rather than on one call, which is why it sits here and
        /// not on ICall.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        void SwapHold();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        void MergeCalls();
        
        /// <summary>
        /// The message text is marshaled In-only as a BSTR; any failure comes back as an exception.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        void SendMessage([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrMessage);
    }

    /// <summary>
    /// Ten codes running one apart, from -2147221504 up to -2147221495. Being negative, they have
    /// the HRESULT failure bit set, so a server method failing with one throws, and the value
    /// appears in the exception's HResult rather than as a return value.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("3EB5C81A-D2FD-4B92-9C55-F4A8DF074224")]
    public enum Failures {
        /// <summary>
        /// As an unsigned 32-bit value, -2147221504 is 0x80040000, the lowest of the run; each
        /// later member adds one, so E_OPERATIONNOTAVAILABLE is 0x80040009.
        /// </summary>
        E_CONNECTFAILED = -2147221504,
        E_LOGINFAILED = -2147221503,
        E_NOLINESAVAILABLE = -2147221502,
        E_NOTCONNECTED = -2147221501,
        E_ALREADYCONNECTED = -2147221500,
        E_CONNECTIONERROR = -2147221499,
        E_INVALIDLINE = -2147221498,
        E_LINENOTOPEN = -2147221497,
        E_INVALIDCALLSTATE = -2147221496,
        E_OPERATIONNOTAVAILABLE = -2147221495,
    }

    /// <summary>
    /// Zero is the only success value. Every failure is negative, and the failures are not
    /// contiguous: they sit between -20 and -48 with gaps. Test with equality against named members
    /// rather than ranges. An unknown code still casts to LoginResult without error and prints as
    /// its bare number.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("1CA40C61-FCF1-4441-9388-BB72020E4D1F")]
    public enum LoginResult {
        eNETLOGIN_OK = 0,
        /// <summary>
        /// The members are not in numeric order: -28 here comes before -20 and -26, so sorting by
        /// declaration differs from sorting by value.
        /// </summary>
        eNETLOGIN_INVALUSERNAME = -28,
        eNETLOGIN_INVALIDPASS = -20,
        eNETLOGIN_NOMOREUSERS = -26,
        eNETLOGIN_INVALIDVERSION = -33,
        eNETLOGIN_COMPUTERNOTENABLED = -42,
        eNETLOGIN_USERNOTENABLED = -43,
        eNETLOGIN_INVALIDCOMPUTERNAME = -44,
        eNETLOGIN_DOMAINAUTHFAILED = -45,
        eNETLOGIN_MISSINGRIGHTS = -48,
    }

    /// <summary>
    /// Eleven contiguous states, 0 to 10, with no Guid attribute. Because the enum is int-backed,
    /// any integer casts in without validation; Enum.IsDefined rejects values outside 0..10.
    /// </summary>
    public enum Callstate {
        /// <summary>
        /// The default value of a Callstate field, since it is zero.
        /// </summary>
        csNull = 0,
        csDialing = 1,
        csBusy = 2,
        csRingback = 3,
        csOffering = 4,
        csConnected = 5,
        csHold = 6,
        csDisconnected = 7,
        csDestroyed = 8,
        csConferenced = 9,
        csRemotePartyChanged = 10,
    }

    /// <summary>
    /// Source interface that the server fires into. Because it is declared InterfaceIsIDispatch,
    /// callbacks arrive through IDispatch::Invoke, and only the DispIds 1 to 13 route them, not
    /// member order. Ten events pass the affected call as an IDispatch object; OnNewUserMessage,
    /// OnReconnect and OnDisconnect carry nothing.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.GuidAttribute("145FDD35-4033-47F1-842C-326D598B697C")]
    public interface _IApplicationEvents {
        
        /// <summary>
        /// pCall arrives as a plain object wrapping the IDispatch pointer. Casting it to Call or
        /// ICall performs a QueryInterface, which throws InvalidCastException if the server object
        /// lacks that interface.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        void OnCallBusy([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
        
        /// <summary>
        /// Same pCall handling as OnCallBusy; only DispId 2 distinguishes this notification on the
        /// wire.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        void OnCallConnected([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
        
        /// <summary>
        /// DispId 3. The call object passed here may already be unusable for further operations, so
        /// a handler that keeps pCall should release its wrapper.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        void OnCallDestroyed([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        void OnCallDialing([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        void OnCallDisconnected([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        void OnCallHold([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
        
        /// <summary>
        /// DispId 7. Like every event with a parameter, the call arrives untyped and must be cast
        /// before ICall members can be used.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        void OnCallOffering([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        void OnCallRingback([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
        
        /// <summary>
        /// DispId 9 sits apart from the other per-call events, after OnCallRingback and before
        /// OnNewUserMessage; renumbering would misroute it.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        void OnRemotePartyChanged([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
        
        /// <summary>
        /// DispId 10 carries no arguments, so the notification by itself says nothing about the
        /// message content.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        void OnNewUserMessage();
        
        /// <summary>
        /// DispId 11 is declared after OnNewUserMessage. The dispatch number, not position, decides
        /// which handler runs.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        void OnCallConferenced([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
        
        /// <summary>
        /// DispIds 12 and 13 are the only connection-level events besides OnNewUserMessage; neither
        /// passes a call object.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        void OnReconnect();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        void OnDisconnect();
    }
    
    /// <summary>
    /// Handler signature for DispId 1. The delegate types mirror the event interface one for one,
    /// in the same order and with the same parameters. ComVisible(false) keeps them out of anything
    /// exported to COM.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnCallBusyEventHandler([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);

    /// <summary>
    /// Matches OnCallConnected; pCall keeps the IDispatch marshaling so the handler receives the
    /// same untyped object as the event method.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnCallConnectedEventHandler([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);

    /// <summary>
    /// Matches OnCallDestroyed, DispId 3.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnCallDestroyedEventHandler([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
    
    /// <summary>
    /// Matches OnCallDialing, DispId 4.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnCallDialingEventHandler([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
    
    /// <summary>
    /// Matches OnCallDisconnected, DispId 5.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnCallDisconnectedEventHandler([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);

    /// <summary>
    /// Matches OnCallHold, DispId 6.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnCallHoldEventHandler([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
    
    /// <summary>
    /// Matches OnCallOffering, DispId 7.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnCallOfferingEventHandler([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
    
    /// <summary>
    /// Matches OnCallRingback, DispId 8.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnCallRingbackEventHandler([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);

    /// <summary>
    /// Matches OnRemotePartyChanged, DispId 9.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnRemotePartyChangedEventHandler([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
    
    /// <summary>
    /// Parameterless, like the event it matches; a handler must pull data from the application
    /// object itself.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnNewUserMessageEventHandler();
    
    /// <summary>
    /// Matches OnCallConferenced, DispId 11.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnCallConferencedEventHandler([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object pCall);
    
    /// <summary>
    /// Parameterless handler for OnReconnect, DispId 12.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnReconnectEventHandler();
    
    /// <summary>
    /// Parameterless handler for OnDisconnect, DispId 13.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IApplicationEvents_OnDisconnectEventHandler();
    
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.GuidAttribute("65BB4B9C-272C-431C-9F7E-03F879496A5E")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComSourceInterfacesAttribute("SelneNo._IApplicationEvents\0\0")]
    public partial class ApplicationClass : IApplication, Application, _IApplicationEvents_Event {
        
        /// <summary>
        /// ApplicationClass is the coclass marked FCanCreate. Its ComSourceInterfaces string names
        /// _IApplicationEvents in a double-null-terminated list. new ApplicationClass() creates the
        /// server object through COM by the class GUID. Each extern member below uses the same
        /// DispId as its IApplication counterpart, so the two lists must stay in step.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        public virtual extern void Connect();
        
        /// <summary>
        /// Server-side Dispose with DispId 2, as on IApplication; the wrapper itself stays alive
        /// after this call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern void Dispose();
        
        /// <summary>
        /// The signature and marshaling must match IApplication.SetServer exactly, or the call
        /// through the interface and the call through the class would send different argument
        /// layouts.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        public virtual extern void SetServer([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string ServerAddress, [System.Runtime.InteropServices.InAttribute()] int ServerPort);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern void SetLogin([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string UserName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string UserPasswd);
        
        /// <summary>
        /// The native BSTR is freed by the marshaler after conversion; a null result becomes null.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        public virtual extern string GetNextUserMessage();
    }

    /// <summary>
    /// Coclass wrapper for the call collection. It lists IEnumerable as well, so foreach over a
    /// CallsClass variable binds to this public GetEnumerator and its custom marshaler.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("DF5AA221-54E4-4A1E-8ADA-9D5FCBB0EA77")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class CallsClass : ICalls, Calls, System.Collections.IEnumerable {
        
        /// <summary>
        /// Identical marshaling to ICalls.GetEnumerator. If the two drift, foreach behaves
        /// differently depending on the static type of the variable.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, Cu" +
            "stomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a" +
            "3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
    }

    /// <summary>
    /// Coclass wrapper for a single call; its members repeat ICall with the same DispIds.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("1ACAD21A-65D3-4AC9-8D3F-6AFD43A496DA")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class CallClass : ICall, Call {
        
        /// <summary>
        /// DispId 1, matching ICall.Answer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        public virtual extern void Answer();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern void Hangup();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        public virtual extern void MergeCall();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern void RedirectTo([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string ToNumber);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        public virtual extern void Unhold();
        
        /// <summary>
        /// Keeps DispId 14, matching ICall, so both paths dispatch to the same server member.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        public virtual extern void StartCallRecording();
    }

    /// <summary>
    /// Coclass wrapper for the line collection, arranged like CallsClass.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("A2436650-5C8D-41D8-8979-AF6D9A25E56C")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class LinesClass : ILines, Lines, System.Collections.IEnumerable {
        
        /// <summary>
        /// Same DISPID_NEWENUM and enumerator marshaler as ILines.GetEnumerator.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, Cu" +
            "stomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a" +
            "3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
    }
    
    /// <summary>
    /// Coclass wrapper for a single line; its members repeat ILine with the same DispIds and
    /// marshaling.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("D82EADF9-4FE5-4CC4-8FEF-66E0B5647468")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class LineClass : ILine, Line {
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        public virtual extern void Open();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern void Close();
        
        /// <summary>
        /// The result is marshaled as an interface pointer into a Call wrapper, matching
        /// ILine.MakeCall; null from the server stays null.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern SelneNo.Call MakeCall([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string ToNumber);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern void SwapHold();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        public virtual extern void MergeCalls();
        
        /// <summary>
        /// bstrMessage is an In-only BSTR, as on ILine.SendMessage.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        public virtual extern void SendMessage([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrMessage);
    }
}
#pragma warning restore 1591
