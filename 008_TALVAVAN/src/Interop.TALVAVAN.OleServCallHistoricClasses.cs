/*
 * Declares COM interop wrappers for three server classes and three enums. Each class is marked
 * ComImport, so constructing one asks COM to create the object registered under its Guid. Each
 * extern method has no managed body; the runtime supplies it and forwards the call to that COM
 * object. Two of the classes also name an event source interface, so clients can subscribe to
 * events the server raises. The enums give fixed integer values shared with the server.
 */
namespace TALVAVAN
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("B99E63F2-8F09-11D1-9072-006008719609"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("TALVAVAN.ICCAOleServEvents\0\0")]
    public partial class TALVAVANOleServClass : ICCAOleServ, TALVAVANOleServ, ICCAOleServEvents_Event
    {
        // Methods
        [DispId(100), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void Quit();
        /// <summary>
        /// DispIds in this class run from 0x67 to 0x6f, that is 103 to 111, with 110 written in
        /// decimal. They must keep matching the server's numbering, or dispatch calls reach the
        /// wrong member. Every string parameter is marshaled as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x67)]
        public virtual extern bool XShell([MarshalAs(UnmanagedType.BStr)] string AppName, [MarshalAs(UnmanagedType.BStr)] string CmdLine);
        /// <summary>
        /// Returns an int. The other XDDE methods each take an int HConv, which is the same type.
        /// </summary>
        [DispId(0x68), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int XDDEInitiate([MarshalAs(UnmanagedType.BStr)] string AppName, [MarshalAs(UnmanagedType.BStr)] string Topic);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x69)]
        public virtual extern bool XDDETerminate(int HConv);
        [DispId(0x6a), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool XDDEExecute(int HConv, [MarshalAs(UnmanagedType.BStr)] string ExecCmd);
        [DispId(0x6b), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool XDDEPoke(int HConv, [MarshalAs(UnmanagedType.BStr)] string Item, [MarshalAs(UnmanagedType.BStr)] string Data);
        /// <summary>
        /// The returned BSTR comes back to the caller as a managed string.
        /// </summary>
        [DispId(0x6c), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string XDDERequest(int HConv, [MarshalAs(UnmanagedType.BStr)] string Item);
        /// <summary>
        /// Both parameters are 16-bit shorts, so Seconds only accepts values from -32768 to 32767.
        /// </summary>
        [DispId(0x6d), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool XDelay(short Seconds, short DelayID);
        /// <summary>
        /// Data is marshaled as a VARIANT, so it can carry any value that a VARIANT can hold.
        /// </summary>
        [DispId(110), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool Trace([MarshalAs(UnmanagedType.BStr)] string Text, [MarshalAs(UnmanagedType.Struct)] object Data);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x6f)]
        public virtual extern bool SetDateAndTime([MarshalAs(UnmanagedType.BStr)] string DateAndTime);
    }

    /// <summary>
    /// Unlike the other two classes, this one declares no event source interface.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("9C75F62B-A17D-11D3-9318-0008C799EBB1")]
    public class CallClass : ICall, Call
    {
        // Methods
        [DispId(0x13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int AssociateData([MarshalAs(UnmanagedType.BStr)] string pszData);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(20)]
        public virtual extern bool UpdateCorrelatorData([MarshalAs(UnmanagedType.BStr)] string pszData);
    }

    [ComImport, Guid("34457141-B842-11D3-923D-0008C799EBB1"), ComSourceInterfaces("TALVAVAN.IHistoricEvents\0\0"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public partial class HistoricClass : IHistoric, Historic, IHistoricEvents_Event
    {
        // Methods
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern HistoricItem GetItemByIndex(int nIndex);
        /// <summary>
        /// An item is identified by a pair of ints, IdHigh then IdLow. RemoveItem takes the same
        /// pair in the same order.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern HistoricItem GetItemById(int IdHigh, int IdLow);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        public virtual extern int RemoveItem(int IdHigh, int IdLow);
    }

    // Enums
    public enum AgentServiceStates
    {
        /// <summary>
        /// The values are explicit because they are exchanged with the server as integers.
        /// Renumbering them would change their meaning on the other side.
        /// </summary>
        RALLAREX_SERVICE_STATE_UNKNOWN = 0,
        RALLAREX_SERVICE_STATE_LOGGED_OUT = 1,
        RALLAREX_SERVICE_STATE_LOGGED_IN = 2,
        RALLAREX_SERVICE_STATE_AFFECTED = 3,
        RALLAREX_SERVICE_STATE_WITHDRAWED = 4
    }

    public enum CallType
    {
        CCE_TREATMENT = 0,
        CCO_TREATMENT = 1,
        CCW_TREATMENT = 2,
        CCBK_TREATMENT = 3,
        /// <summary>
        /// 0xff is 255, which stands apart from the consecutive values 0 to 3 above it.
        /// </summary>
        AUDIO_TREATMENT = 0xff
    }

    public enum CampaignStatus
    {
        /// <summary>
        /// Zero means no campaign. The values run in order up to 5, and each one must keep its
        /// number to stay in step with the server.
        /// </summary>
        RALLAREX_NO_CAMPAIGN = 0,
        RALLAREX_CAMPAIGN_PREDICTIVE = 1,
        RALLAREX_CAMPAIGN_PROGRESSIVE = 2,
        RALLAREX_CAMPAIGN_PREVIEW = 3,
        RALLAREX_CAMPAIGN_ENGAGED_PREDICTIVE = 4,
        RALLAREX_CAMPAIGN_ENGAGED_PROGRESSIVE = 5
    }
}
