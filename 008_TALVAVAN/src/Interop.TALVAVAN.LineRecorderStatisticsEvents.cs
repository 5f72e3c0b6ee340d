/*
 * Declares managed views of several COM dispatch interfaces, plus delegate types and one enum.
 * ILineEvents, INiceRecorderEvents, IStatisticsEvents and ITeamStatisticsEvents are event
 * interfaces, and INiceRecorder is a command interface that managed code calls into. Calls in both
 * directions go through IDispatch: the caller picks a method by its DispId, and the runtime
 * marshals the arguments to match the signatures declared here. Each event method has a
 * ComVisible(false) delegate with the same parameter list, so handlers can be typed against it.
 * There are no method bodies and no shared state; the only contract is the set of Guids, DispIds
 * and parameter types.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TALVAVAN
{
    /// <summary>
    /// The Guid must equal the interface id the COM object advertises for its line events, or no
    /// sink can be connected. InterfaceIsIDispatch means every callback arrives through
    /// IDispatch::Invoke, so a method is matched by its DispId, not by its position or name in this
    /// declaration.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, Guid("FD074673-9DCB-11D3-9313-0008C799EBB1"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ILineEvents
    {
        /// <summary>
        /// None of these methods has a managed body. InternalCall leaves the call to the runtime's
        /// COM layer, and MarshalAs(Interface) hands the Call argument over as a COM interface
        /// reference.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnLineNewCall([MarshalAs(UnmanagedType.Interface)] Call newCall);
        [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnLineChangeCall([MarshalAs(UnmanagedType.Interface)] Call changedCall);
        /// <summary>
        /// Unlike the new-call and change-call events, a deleted call arrives only as its integer
        /// id and carries no Call reference.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnLineDeleteCall(int callId);
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnMakeCallPossible(int Status);
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnTakeCallPossible(int callId, int Status);
        [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnReleaseCallPossible(int callId, int Status);
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnTransferCallPossible(int Status);
        [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnConferenceCallPossible(int Status);
        [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnHoldCallPossible(int Status);
        /// <summary>
        /// The status here is typed as TServerErrorTypes rather than a raw int, so the dispatched
        /// integer is cast to that enum as it comes in.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnRequestStatus(int requestId, TServerErrorTypes Status);
        [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnLineStateChange(LineStates State);
        [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnLogonPossible(int Status);
        [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnLogoffPossible(int Status);
        [DispId(14), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnWrapUpPossible(int Status);
        [DispId(15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnWrapUpEndPossible(int Status);
        /// <summary>
        /// The DispIds switch to hex here but stay contiguous. 0x10 is 16, which follows DispId 15
        /// on the line above, and 0x11 through 0x13 give 17 to 19.
        /// </summary>
        [DispId(0x10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnPausePossible(int Status);
        [DispId(0x11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnPauseEndPossible(int Status);
        [DispId(0x12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnWithdrawPossible(int Status);
        [DispId(0x13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnWithdrawEndPossible(int Status);
        /// <summary>
        /// The decimal 20 is 0x14, so it follows 0x13 (19) directly. Mixing bases does not leave a
        /// gap in the sequence.
        /// </summary>
        [DispId(20), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnCampaignModeChange(CampaignStatus Status);
        [DispId(0x15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnPreviewRecordPossible(int Status);
        [DispId(0x16), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnRecordCancelPossible(int Status);
        [DispId(0x17), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnRecordRejectPossible(int Status);
        [DispId(0x18), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnDoNotCallPossible(int Status);
        [DispId(0x19), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnRecordProcessedPossible(int Status);
        [DispId(0x1a), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnUpdateCallCompStatsPossible(int Status);
        [DispId(0x1b), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnRecordReschedulePossible(int Status);
        [DispId(0x1c), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnChainedRecordPossible(int Status);
        [DispId(0x1d), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnNewRecord(int handle);
        [DispId(30), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnDeleteRecord(int handle);
        [DispId(0x1f), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnACRDataAvailable(int callId, int Status);
        /// <summary>
        /// The BStr argument is converted to a managed string before the sink method sees it.
        /// </summary>
        [DispId(0x20), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnAvailableURLs([MarshalAs(UnmanagedType.BStr)] string CampaignName);
        /// <summary>
        /// This event repeats the Call reference of OnLineNewCall and adds a CallType value. Its
        /// DispId is 0x21, which is 33, so a sink keyed by DispId treats it as a separate event
        /// from DispId 1.
        /// </summary>
        [DispId(0x21), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnLineNewCallEx([MarshalAs(UnmanagedType.Interface)] Call newCall, CallType CallType);
        [DispId(0x22), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnEndConferenceCallPossible(int Status);
        [DispId(0x23), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnAlternateCallPossible(int Status);
        [DispId(0x24), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnDoNotCallByPhoneNumberPossible(int Status);
        [DispId(0x25), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnMultiPreviewRecordsSelection(int nbRecords);
        [DispId(0x26), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnAddContactPossible(int Status);
        [DispId(0x27), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnNewAddContact(int nhandle);
        /// <summary>
        /// The decimal 40 equals 0x28 and follows 0x27 (39), keeping the run unbroken.
        /// </summary>
        [DispId(40), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnRecordChanged(int handle);
        [DispId(0x29), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnRecordSchedule(int nb);
        [DispId(0x2a), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnNewContactAddPossible(int Status);
        [DispId(0x2b), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnNewContactCancelPossible(int Status);
        /// <summary>
        /// 0x2c is 44, so DispIds 1 to 44 are all taken, one for each of the 44 methods. Any new
        /// event needs a fresh id, and renumbering an existing one breaks dispatch to every sink.
        /// </summary>
        [DispId(0x2c), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnConfigAgentRead(int Status);
    }

    /// <summary>
    /// Each ILineEvents method has one delegate here, listed alphabetically rather than in DispId
    /// order. ComVisible(false) keeps these delegate types hidden from COM. A delegate's parameters
    /// must match its event method exactly, so a signature change on one side needs the same change
    /// on the other.
    /// </summary>
    [ComVisible(false)]
    public delegate void ILineEvents_OnACRDataAvailableEventHandler(int callId, int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnAddContactPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnAlternateCallPossibleEventHandler(int Status);
    /// <summary>
    /// The delegate keeps the BStr marshaling attribute from OnAvailableURLs, so its string
    /// parameter lines up with the event.
    /// </summary>
    [ComVisible(false)]
    public delegate void ILineEvents_OnAvailableURLsEventHandler([MarshalAs(UnmanagedType.BStr)] string CampaignName);
    [ComVisible(false)]
    public delegate void ILineEvents_OnCampaignModeChangeEventHandler(CampaignStatus Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnChainedRecordPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnConferenceCallPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnConfigAgentReadEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnDeleteRecordEventHandler(int handle);
    [ComVisible(false)]
    public delegate void ILineEvents_OnDoNotCallByPhoneNumberPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnDoNotCallPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnEndConferenceCallPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnHoldCallPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnLineChangeCallEventHandler([MarshalAs(UnmanagedType.Interface)] Call changedCall);
    [ComVisible(false)]
    public delegate void ILineEvents_OnLineDeleteCallEventHandler(int callId);
    [ComVisible(false)]
    public delegate void ILineEvents_OnLineNewCallEventHandler([MarshalAs(UnmanagedType.Interface)] Call newCall);
    /// <summary>
    /// Mirrors OnLineNewCallEx and takes two parameters, a Call reference and a CallType. It is a
    /// distinct type from the one-parameter OnLineNewCall delegate above.
    /// </summary>
    [ComVisible(false)]
    public delegate void ILineEvents_OnLineNewCallExEventHandler([MarshalAs(UnmanagedType.Interface)] Call newCall, CallType CallType);
    [ComVisible(false)]
    public delegate void ILineEvents_OnLineStateChangeEventHandler(LineStates State);
    [ComVisible(false)]
    public delegate void ILineEvents_OnLogoffPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnLogonPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnMakeCallPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnMultiPreviewRecordsSelectionEventHandler(int nbRecords);
    [ComVisible(false)]
    public delegate void ILineEvents_OnNewAddContactEventHandler(int nhandle);
    [ComVisible(false)]
    public delegate void ILineEvents_OnNewContactAddPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnNewContactCancelPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnNewRecordEventHandler(int handle);
    [ComVisible(false)]
    public delegate void ILineEvents_OnPauseEndPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnPausePossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnPreviewRecordPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnRecordCancelPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnRecordChangedEventHandler(int handle);
    [ComVisible(false)]
    public delegate void ILineEvents_OnRecordProcessedPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnRecordRejectPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnRecordReschedulePossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnRecordScheduleEventHandler(int nb);
    [ComVisible(false)]
    public delegate void ILineEvents_OnReleaseCallPossibleEventHandler(int callId, int Status);
    /// <summary>
    /// This delegate carries both the request id and the enum-typed status, matching DispId 10.
    /// </summary>
    [ComVisible(false)]
    public delegate void ILineEvents_OnRequestStatusEventHandler(int requestId, TServerErrorTypes Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnTakeCallPossibleEventHandler(int callId, int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnTransferCallPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnUpdateCallCompStatsPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnWithdrawEndPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnWithdrawPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnWrapUpEndPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void ILineEvents_OnWrapUpPossibleEventHandler(int Status);

    /// <summary>
    /// Unlike the event interfaces, this one is called from managed code into the COM object. Each
    /// call goes through IDispatch using DispIds 4 to 8, so those ids must match what the object
    /// reports. Its results come back through INiceRecorderEvents.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, Guid("E720CDD1-BDC3-11D3-9250-0008C799EBB1"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface INiceRecorder
    {
        /// <summary>
        /// The bool return comes straight from the dispatch result.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool NiceStartRecord([MarshalAs(UnmanagedType.BStr)] string Comment);
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool NiceStopRecord([MarshalAs(UnmanagedType.BStr)] string Comment);
        /// <summary>
        /// MarshalAs(Struct) sends each object as a VARIANT. Comment1 is required, and Comment2 and
        /// Comment3 carry the Optional flag. C# callers may omit those two, and the compiler then
        /// passes Type.Missing, which the dispatcher sends as a missing-parameter VARIANT.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        short UpdateCall([MarshalAs(UnmanagedType.Struct)] object Comment1, [MarshalAs(UnmanagedType.Struct), Optional] object Comment2, [MarshalAs(UnmanagedType.Struct), Optional] object Comment3);
        /// <summary>
        /// All three comments are optional here, so NiceStartRecordEx() with no arguments is a
        /// valid call that sends three missing VARIANTs. Unlike NiceStartRecord, it returns a
        /// short.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        short NiceStartRecordEx([MarshalAs(UnmanagedType.Struct), Optional] object Comment1, [MarshalAs(UnmanagedType.Struct), Optional] object Comment2, [MarshalAs(UnmanagedType.Struct), Optional] object Comment3);
        [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        short NiceStopRecordEx([MarshalAs(UnmanagedType.Struct), Optional] object Comment1, [MarshalAs(UnmanagedType.Struct), Optional] object Comment2, [MarshalAs(UnmanagedType.Struct), Optional] object Comment3);
    }

    /// <summary>
    /// The recorder's callback interface has its own Guid, separate from INiceRecorder, so a sink
    /// has to be connected to this id specifically.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("E720CDD3-BDC3-11D3-9250-0008C799EBB1"), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface INiceRecorderEvents
    {
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnNiceStartRecordPossible(int Status);
        [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnNiceStopRecordPossible(int Status);
    }

    /// <summary>
    /// These delegates match the two recorder event methods, each taking a single int status.
    /// </summary>
    [ComVisible(false)]
    public delegate void INiceRecorderEvents_OnNiceStartRecordPossibleEventHandler(int Status);
    [ComVisible(false)]
    public delegate void INiceRecorderEvents_OnNiceStopRecordPossibleEventHandler(int Status);

    /// <summary>
    /// IStatisticsEvents and ITeamStatisticsEvents each have one method, both named
    /// OnPropertyChanges under DispId 1. Only the interface Guid tells them apart when a sink is
    /// connected.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("94498067-B77E-11D3-923A-0008C799EBB1"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport]
    public interface IStatisticsEvents
    {
        /// <summary>
        /// The second argument is AgentLineStateChanges here and ACDTeamStateChanges in the team
        /// interface, so the two events cannot share one handler signature.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnPropertyChanges(PCAgentErrorTypes Status, AgentLineStateChanges changes);
    }

    /// <summary>
    /// The interface-name prefix keeps this delegate from clashing with the team version, whose
    /// method name and DispId are the same.
    /// </summary>
    [ComVisible(false)]
    public delegate void IStatisticsEvents_OnPropertyChangesEventHandler(PCAgentErrorTypes Status, AgentLineStateChanges changes);

    [TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, Guid("3445710A-B842-11D3-923D-0008C799EBB1"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ITeamStatisticsEvents
    {
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnPropertyChanges(PCAgentErrorTypes Status, ACDTeamStateChanges changes);
    }

    /// <summary>
    /// Matches ITeamStatisticsEvents.OnPropertyChanges, with ACDTeamStateChanges as the second
    /// parameter.
    /// </summary>
    [ComVisible(false)]
    public delegate void ITeamStatisticsEvents_OnPropertyChangesEventHandler(PCAgentErrorTypes Status, ACDTeamStateChanges changes);

    /// <summary>
    /// No member has an explicit value, so they are numbered from 0 in declaration order. For
    /// example, GAE is 1 and CH0 is 12. Inserting or reordering members shifts every later number,
    /// which changes the meaning of any value stored or exchanged as an integer.
    /// </summary>
    public enum Language
    {
        /// <summary>
        /// This first member is 0, the default value of any uninitialised Language field.
        /// </summary>
        Default_Language,
        GAE,
        FR0,
        DE0,
        HU0,
        CS0,
        ES0,
        PL0,
        SK0,
        US0,
        PT0,
        PT1,
        CH0
    }
}
