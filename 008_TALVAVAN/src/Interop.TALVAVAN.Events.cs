// The event side of the TALVAVAN interop: the event interfaces (*_Event) that the event providers implement,
// the providers' event accessors and Dispose cleanup, and the events of the coclasses that raise them.

namespace TALVAVAN
{
    using System.Runtime.InteropServices;

    // Dispose's cleanup, the same for every provider below: unadvises every sink still connected and
    // lets go of the connection point. Each provider's Finalize hands in its fields under its own lock.
    internal static class EventProviderCleanup
    {
        /// <summary>
        /// All eight providers below share this method. The caller passes its connection point, its
        /// list of sink helpers and a delegate that reads one sink's cookie. The list is an untyped
        /// ArrayList and each provider has its own sink helper type, so the delegate does the cast
        /// and one method serves them all. The method takes no lock of its own: each Finalize calls
        /// it inside lock (this), and that lock is what keeps the list from being walked while
        /// other code holding the same provider lock changes it.
        /// </summary>
        internal static void Release(System.Runtime.InteropServices.ComTypes.IConnectionPoint connectionPoint, System.Collections.ArrayList sinks, System.Func<object, int> cookie)
        {
            // A null connection point ends the call before the try, with nothing to unadvise or
            // release. The sink list is not read in that case, so even a null list does no harm
            // here.
            if (connectionPoint == null)
                return;
            // Any exception inside the try is caught and dropped. A failure partway leaves the
            // remaining sinks advised and the connection point unreleased, and the caller never
            // learns of it.
            try
            {
                // For each sink, the delegate yields the cookie and Unadvise receives it. With an
                // empty list the loop does nothing and the release follows at once. An entry of
                // the wrong sink helper type makes the cast inside the delegate throw, and a null
                // list makes foreach throw. Either ends the try just as a failing Unadvise does.
                foreach (object sink in sinks)
                    connectionPoint.Unadvise(cookie(sink));
                // This is reached only when every Unadvise succeeded. It lowers the wrapper's
                // reference count on the connection point, while the provider's field still points
                // at it.
                Marshal.ReleaseComObject(connectionPoint);
            }
            catch (System.Exception)
            {
            }
        }
    }

    /// <summary>
    /// This binds IAgentPhoneEvents_Event to the source interface IAgentPhoneEvents and to
    /// IAgentPhoneEvents_EventProvider, the class that implements it. The hidden and
    /// not-COM-visible flags keep this .NET-only interface out of browsers and out of COM's view.
    /// The same three attributes head each event interface below that names a provider.
    /// </summary>
    [ComEventInterface(typeof(IAgentPhoneEvents), typeof(IAgentPhoneEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface IAgentPhoneEvents_Event
    {
        /// <summary>
        /// There are twenty-five events. The provider's explicit accessors and the events of
        /// AgentPhoneClass list the same names with the same delegate types in the same order, so a
        /// change here has to be made in all three places. The AgentPhone coclass interface extends
        /// this interface, which is how callers of AgentPhone see these events.
        /// </summary>
        event IAgentPhoneEvents_OnConferencedEventHandler OnConferenced;
        event IAgentPhoneEvents_OnConnectionClearedEventHandler OnConnectionCleared;
        event IAgentPhoneEvents_OnDeliveredOutEventHandler OnDeliveredOut;
        event IAgentPhoneEvents_OnDeliveredInEventHandler OnDeliveredIn;
        event IAgentPhoneEvents_OnDivertedEventHandler OnDiverted;
        event IAgentPhoneEvents_OnEstablishedEventHandler OnEstablished;
        event IAgentPhoneEvents_OnFailedEventHandler OnFailed;
        event IAgentPhoneEvents_OnHeldEventHandler OnHeld;
        event IAgentPhoneEvents_OnNetworkReachedEventHandler OnNetworkReached;
        event IAgentPhoneEvents_OnOriginatedEventHandler OnOriginated;
        event IAgentPhoneEvents_OnQueuedEventHandler OnQueued;
        event IAgentPhoneEvents_OnRetrievedEventHandler OnRetrieved;
        event IAgentPhoneEvents_OnServiceInitiatedEventHandler OnServiceInitiated;
        event IAgentPhoneEvents_OnTransferredEventHandler OnTransferred;
        event IAgentPhoneEvents_OnLogonEventHandler OnLogon;
        event IAgentPhoneEvents_OnLogoffEventHandler OnLogoff;
        event IAgentPhoneEvents_OnNotReadyEventHandler OnNotReady;
        event IAgentPhoneEvents_OnReadyEventHandler OnReady;
        event IAgentPhoneEvents_OnWorkNotReadyEventHandler OnWorkNotReady;
        event IAgentPhoneEvents_OnWorkReadyEventHandler OnWorkReady;
        event IAgentPhoneEvents_OnBackInServiceEventHandler OnBackInService;
        event IAgentPhoneEvents_OnOutOfServiceEventHandler OnOutOfService;
        event IAgentPhoneEvents_OnMonitorStartAgentEventHandler OnMonitorStartAgent;
        event IAgentPhoneEvents_OnMonitorStopAgentEventHandler OnMonitorStopAgent;
        event IAgentPhoneEvents_OnMonitorEndedAgentEventHandler OnMonitorEndedAgent;
    }

    internal sealed partial class IAgentPhoneEvents_EventProvider
    {
        /// <summary>
        /// These explicit implementations forward to the provider's add_ and remove_ methods of the
        /// same name: OnHeld += h through the interface becomes add_OnHeld(h), and OnHeld -= h
        /// becomes remove_OnHeld(h). Because they are explicit, callers reach them only through
        /// IAgentPhoneEvents_Event and not as public members of the provider.
        /// </summary>
        event IAgentPhoneEvents_OnConferencedEventHandler IAgentPhoneEvents_Event.OnConferenced { add { add_OnConferenced(value); } remove { remove_OnConferenced(value); } }
        event IAgentPhoneEvents_OnConnectionClearedEventHandler IAgentPhoneEvents_Event.OnConnectionCleared { add { add_OnConnectionCleared(value); } remove { remove_OnConnectionCleared(value); } }
        event IAgentPhoneEvents_OnDeliveredOutEventHandler IAgentPhoneEvents_Event.OnDeliveredOut { add { add_OnDeliveredOut(value); } remove { remove_OnDeliveredOut(value); } }
        event IAgentPhoneEvents_OnDeliveredInEventHandler IAgentPhoneEvents_Event.OnDeliveredIn { add { add_OnDeliveredIn(value); } remove { remove_OnDeliveredIn(value); } }
        event IAgentPhoneEvents_OnDivertedEventHandler IAgentPhoneEvents_Event.OnDiverted { add { add_OnDiverted(value); } remove { remove_OnDiverted(value); } }
        event IAgentPhoneEvents_OnEstablishedEventHandler IAgentPhoneEvents_Event.OnEstablished { add { add_OnEstablished(value); } remove { remove_OnEstablished(value); } }
        event IAgentPhoneEvents_OnFailedEventHandler IAgentPhoneEvents_Event.OnFailed { add { add_OnFailed(value); } remove { remove_OnFailed(value); } }
        event IAgentPhoneEvents_OnHeldEventHandler IAgentPhoneEvents_Event.OnHeld { add { add_OnHeld(value); } remove { remove_OnHeld(value); } }
        event IAgentPhoneEvents_OnNetworkReachedEventHandler IAgentPhoneEvents_Event.OnNetworkReached { add { add_OnNetworkReached(value); } remove { remove_OnNetworkReached(value); } }
        event IAgentPhoneEvents_OnOriginatedEventHandler IAgentPhoneEvents_Event.OnOriginated { add { add_OnOriginated(value); } remove { remove_OnOriginated(value); } }
        event IAgentPhoneEvents_OnQueuedEventHandler IAgentPhoneEvents_Event.OnQueued { add { add_OnQueued(value); } remove { remove_OnQueued(value); } }
        event IAgentPhoneEvents_OnRetrievedEventHandler IAgentPhoneEvents_Event.OnRetrieved { add { add_OnRetrieved(value); } remove { remove_OnRetrieved(value); } }
        event IAgentPhoneEvents_OnServiceInitiatedEventHandler IAgentPhoneEvents_Event.OnServiceInitiated { add { add_OnServiceInitiated(value); } remove { remove_OnServiceInitiated(value); } }
        event IAgentPhoneEvents_OnTransferredEventHandler IAgentPhoneEvents_Event.OnTransferred { add { add_OnTransferred(value); } remove { remove_OnTransferred(value); } }
        event IAgentPhoneEvents_OnLogonEventHandler IAgentPhoneEvents_Event.OnLogon { add { add_OnLogon(value); } remove { remove_OnLogon(value); } }
        event IAgentPhoneEvents_OnLogoffEventHandler IAgentPhoneEvents_Event.OnLogoff { add { add_OnLogoff(value); } remove { remove_OnLogoff(value); } }
        event IAgentPhoneEvents_OnNotReadyEventHandler IAgentPhoneEvents_Event.OnNotReady { add { add_OnNotReady(value); } remove { remove_OnNotReady(value); } }
        event IAgentPhoneEvents_OnReadyEventHandler IAgentPhoneEvents_Event.OnReady { add { add_OnReady(value); } remove { remove_OnReady(value); } }
        event IAgentPhoneEvents_OnWorkNotReadyEventHandler IAgentPhoneEvents_Event.OnWorkNotReady { add { add_OnWorkNotReady(value); } remove { remove_OnWorkNotReady(value); } }
        event IAgentPhoneEvents_OnWorkReadyEventHandler IAgentPhoneEvents_Event.OnWorkReady { add { add_OnWorkReady(value); } remove { remove_OnWorkReady(value); } }
        event IAgentPhoneEvents_OnBackInServiceEventHandler IAgentPhoneEvents_Event.OnBackInService { add { add_OnBackInService(value); } remove { remove_OnBackInService(value); } }
        event IAgentPhoneEvents_OnOutOfServiceEventHandler IAgentPhoneEvents_Event.OnOutOfService { add { add_OnOutOfService(value); } remove { remove_OnOutOfService(value); } }
        event IAgentPhoneEvents_OnMonitorStartAgentEventHandler IAgentPhoneEvents_Event.OnMonitorStartAgent { add { add_OnMonitorStartAgent(value); } remove { remove_OnMonitorStartAgent(value); } }
        event IAgentPhoneEvents_OnMonitorStopAgentEventHandler IAgentPhoneEvents_Event.OnMonitorStopAgent { add { add_OnMonitorStopAgent(value); } remove { remove_OnMonitorStopAgent(value); } }
        event IAgentPhoneEvents_OnMonitorEndedAgentEventHandler IAgentPhoneEvents_Event.OnMonitorEndedAgent { add { add_OnMonitorEndedAgent(value); } remove { remove_OnMonitorEndedAgent(value); } }

        // Dispose's cleanup (see EventProviderCleanup).
        private void Finalize()
        {
            // lock (this) expands to Monitor.Enter and a try/finally with Monitor.Exit, so the
            // lock is released however Release ends. The lambda casts each list entry to
            // IAgentPhoneEvents_SinkHelper to read its m_dwCookie, which is what Unadvise needs.
            lock (this)
                EventProviderCleanup.Release(m_ConnectionPoint, m_aEventSinkHelpers, sink => ((IAgentPhoneEvents_SinkHelper)sink).m_dwCookie);
        }
    }

    /// <summary>
    /// There are four events for the IApplicationEvents source. OnQuit and OnVisible share their
    /// names with ICCAOleServEvents_Event but use different delegate types, so a delegate instance
    /// made for one cannot be added to the other.
    /// </summary>
    [ComEventInterface(typeof(IApplicationEvents), typeof(IApplicationEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface IApplicationEvents_Event
    {
        event IApplicationEvents_OnQuitEventHandler OnQuit;
        event IApplicationEvents_OnServerStatusEventHandler OnServerStatus;
        event IApplicationEvents_OnVisibleEventHandler OnVisible;
        event IApplicationEvents_OnNewLanguageSetEventHandler OnNewLanguageSet;
    }

    internal sealed partial class IApplicationEvents_EventProvider
    {
        /// <summary>
        /// These are forwarders as above: each event goes to the add_ or remove_ method of the same
        /// name, so OnServerStatus += h calls add_OnServerStatus(h).
        /// </summary>
        event IApplicationEvents_OnQuitEventHandler IApplicationEvents_Event.OnQuit { add { add_OnQuit(value); } remove { remove_OnQuit(value); } }
        event IApplicationEvents_OnServerStatusEventHandler IApplicationEvents_Event.OnServerStatus { add { add_OnServerStatus(value); } remove { remove_OnServerStatus(value); } }
        event IApplicationEvents_OnVisibleEventHandler IApplicationEvents_Event.OnVisible { add { add_OnVisible(value); } remove { remove_OnVisible(value); } }
        event IApplicationEvents_OnNewLanguageSetEventHandler IApplicationEvents_Event.OnNewLanguageSet { add { add_OnNewLanguageSet(value); } remove { remove_OnNewLanguageSet(value); } }

        // Dispose's cleanup (see EventProviderCleanup).
        private void Finalize()
        {
            // This is the same cleanup under this provider's own lock. Only the sink helper type
            // in the cast differs from the other providers.
            lock (this)
                EventProviderCleanup.Release(m_ConnectionPoint, m_aEventSinkHelpers, sink => ((IApplicationEvents_SinkHelper)sink).m_dwCookie);
        }
    }

    /// <summary>
    /// This is the source of the events of TALVAVANOleServClass. The TALVAVANOleServ coclass
    /// interface extends this interface, so these four events and their delegate types must stay in
    /// step with that class's list.
    /// </summary>
    [ComEventInterface(typeof(ICCAOleServEvents), typeof(ICCAOleServEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface ICCAOleServEvents_Event
    {
        event ICCAOleServEvents_OnQuitEventHandler OnQuit;
        event ICCAOleServEvents_OnVisibleEventHandler OnVisible;
        event ICCAOleServEvents_OnServersStatusEventHandler OnServersStatus;
        event ICCAOleServEvents_OnXDelayEventHandler OnXDelay;
    }

    internal sealed partial class ICCAOleServEvents_EventProvider
    {
        /// <summary>
        /// Each accessor forwards to the provider's add_ or remove_ method of the same name;
        /// OnXDelay += h, for instance, calls add_OnXDelay(h).
        /// </summary>
        event ICCAOleServEvents_OnQuitEventHandler ICCAOleServEvents_Event.OnQuit { add { add_OnQuit(value); } remove { remove_OnQuit(value); } }
        event ICCAOleServEvents_OnVisibleEventHandler ICCAOleServEvents_Event.OnVisible { add { add_OnVisible(value); } remove { remove_OnVisible(value); } }
        event ICCAOleServEvents_OnServersStatusEventHandler ICCAOleServEvents_Event.OnServersStatus { add { add_OnServersStatus(value); } remove { remove_OnServersStatus(value); } }
        event ICCAOleServEvents_OnXDelayEventHandler ICCAOleServEvents_Event.OnXDelay { add { add_OnXDelay(value); } remove { remove_OnXDelay(value); } }

        // Dispose's cleanup (see EventProviderCleanup).
        private void Finalize()
        {
            // Cookies are read through ICCAOleServEvents_SinkHelper. A list entry of another type
            // would make the cast throw inside Release, where it is caught and ends the cleanup
            // early.
            lock (this)
                EventProviderCleanup.Release(m_ConnectionPoint, m_aEventSinkHelpers, sink => ((ICCAOleServEvents_SinkHelper)sink).m_dwCookie);
        }
    }

    /// <summary>
    /// These are the events of the Historic coclass interface, which extends this one.
    /// HistoricClass declares the same four events in the same order.
    /// </summary>
    [ComEventInterface(typeof(IHistoricEvents), typeof(IHistoricEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface IHistoricEvents_Event
    {
        event IHistoricEvents_OnHistoNewItemEventHandler OnHistoNewItem;
        event IHistoricEvents_OnHistoChangeItemEventHandler OnHistoChangeItem;
        event IHistoricEvents_OnHistoDeleteItemEventHandler OnHistoDeleteItem;
        event IHistoricEvents_OnRequestStatusEventHandler OnRequestStatus;
    }

    internal sealed partial class IHistoricEvents_EventProvider
    {
        /// <summary>
        /// These forward to add_ and remove_ by name. OnRequestStatus here uses
        /// IHistoricEvents_OnRequestStatusEventHandler, which is distinct from the ILineEvents
        /// delegate behind the event of the same name on ILineEvents_Event.
        /// </summary>
        event IHistoricEvents_OnHistoNewItemEventHandler IHistoricEvents_Event.OnHistoNewItem { add { add_OnHistoNewItem(value); } remove { remove_OnHistoNewItem(value); } }
        event IHistoricEvents_OnHistoChangeItemEventHandler IHistoricEvents_Event.OnHistoChangeItem { add { add_OnHistoChangeItem(value); } remove { remove_OnHistoChangeItem(value); } }
        event IHistoricEvents_OnHistoDeleteItemEventHandler IHistoricEvents_Event.OnHistoDeleteItem { add { add_OnHistoDeleteItem(value); } remove { remove_OnHistoDeleteItem(value); } }
        event IHistoricEvents_OnRequestStatusEventHandler IHistoricEvents_Event.OnRequestStatus { add { add_OnRequestStatus(value); } remove { remove_OnRequestStatus(value); } }

        // Dispose's cleanup (see EventProviderCleanup).
        private void Finalize()
        {
            // The cleanup runs under this provider's own lock. Each provider locks its own
            // instance, so two providers never wait on each other here.
            lock (this)
                EventProviderCleanup.Release(m_ConnectionPoint, m_aEventSinkHelpers, sink => ((IHistoricEvents_SinkHelper)sink).m_dwCookie);
        }
    }

    /// <summary>
    /// There are two events. The NiceRecorder coclass interface extends this interface, and
    /// NiceRecorderClass declares both.
    /// </summary>
    [ComEventInterface(typeof(INiceRecorderEvents), typeof(INiceRecorderEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface INiceRecorderEvents_Event
    {
        event INiceRecorderEvents_OnNiceStartRecordPossibleEventHandler OnNiceStartRecordPossible;
        event INiceRecorderEvents_OnNiceStopRecordPossibleEventHandler OnNiceStopRecordPossible;
    }

    internal sealed partial class INiceRecorderEvents_EventProvider
    {
        /// <summary>
        /// OnNiceStartRecordPossible += h calls add_OnNiceStartRecordPossible(h), and each remove
        /// accessor calls the matching remove_ method.
        /// </summary>
        event INiceRecorderEvents_OnNiceStartRecordPossibleEventHandler INiceRecorderEvents_Event.OnNiceStartRecordPossible { add { add_OnNiceStartRecordPossible(value); } remove { remove_OnNiceStartRecordPossible(value); } }
        event INiceRecorderEvents_OnNiceStopRecordPossibleEventHandler INiceRecorderEvents_Event.OnNiceStopRecordPossible { add { add_OnNiceStopRecordPossible(value); } remove { remove_OnNiceStopRecordPossible(value); } }

        // Dispose's cleanup (see EventProviderCleanup).
        private void Finalize()
        {
            // This is the same cleanup, with the cast to INiceRecorderEvents_SinkHelper.
            lock (this)
                EventProviderCleanup.Release(m_ConnectionPoint, m_aEventSinkHelpers, sink => ((INiceRecorderEvents_SinkHelper)sink).m_dwCookie);
        }
    }

    /// <summary>
    /// There is one event. OnPropertyChanges also appears in ITeamStatisticsEvents_Event with a
    /// different delegate type, so a class implementing both would have to implement at least one
    /// explicitly, as the providers already do.
    /// </summary>
    [ComEventInterface(typeof(IStatisticsEvents), typeof(IStatisticsEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface IStatisticsEvents_Event
    {
        event IStatisticsEvents_OnPropertyChangesEventHandler OnPropertyChanges;
    }

    internal sealed partial class IStatisticsEvents_EventProvider
    {
        /// <summary>
        /// This forwards to add_OnPropertyChanges and remove_OnPropertyChanges on this provider.
        /// </summary>
        event IStatisticsEvents_OnPropertyChangesEventHandler IStatisticsEvents_Event.OnPropertyChanges { add { add_OnPropertyChanges(value); } remove { remove_OnPropertyChanges(value); } }

        // Dispose's cleanup (see EventProviderCleanup).
        private void Finalize()
        {
            // This is the same cleanup, with the cast to IStatisticsEvents_SinkHelper.
            lock (this)
                EventProviderCleanup.Release(m_ConnectionPoint, m_aEventSinkHelpers, sink => ((IStatisticsEvents_SinkHelper)sink).m_dwCookie);
        }
    }

    /// <summary>
    /// The event name matches IStatisticsEvents_Event, but the delegate type and the provider are
    /// its own, so handlers hooked here go to ITeamStatisticsEvents_EventProvider rather than the
    /// statistics provider.
    /// </summary>
    [ComEventInterface(typeof(ITeamStatisticsEvents), typeof(ITeamStatisticsEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface ITeamStatisticsEvents_Event
    {
        event ITeamStatisticsEvents_OnPropertyChangesEventHandler OnPropertyChanges;
    }

    internal sealed partial class ITeamStatisticsEvents_EventProvider
    {
        /// <summary>
        /// This forwards to this provider's add_OnPropertyChanges and remove_OnPropertyChanges, not
        /// to the ones on IStatisticsEvents_EventProvider.
        /// </summary>
        event ITeamStatisticsEvents_OnPropertyChangesEventHandler ITeamStatisticsEvents_Event.OnPropertyChanges { add { add_OnPropertyChanges(value); } remove { remove_OnPropertyChanges(value); } }

        // Dispose's cleanup (see EventProviderCleanup).
        private void Finalize()
        {
            // This is the same cleanup, with the cast to ITeamStatisticsEvents_SinkHelper.
            lock (this)
                EventProviderCleanup.Release(m_ConnectionPoint, m_aEventSinkHelpers, sink => ((ITeamStatisticsEvents_SinkHelper)sink).m_dwCookie);
        }
    }

    /// <summary>
    /// There is one event, OnStatistics, and IAgentStatisticsEvents_EventProvider implements it.
    /// </summary>
    [ComEventInterface(typeof(IAgentStatisticsEvents), typeof(IAgentStatisticsEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface IAgentStatisticsEvents_Event
    {
        event IAgentStatisticsEvents_OnStatisticsEventHandler OnStatistics;
    }

    internal sealed partial class IAgentStatisticsEvents_EventProvider
    {
        /// <summary>
        /// This forwards to add_OnStatistics and remove_OnStatistics on this provider.
        /// </summary>
        event IAgentStatisticsEvents_OnStatisticsEventHandler IAgentStatisticsEvents_Event.OnStatistics { add { add_OnStatistics(value); } remove { remove_OnStatistics(value); } }

        // Dispose's cleanup (see EventProviderCleanup).
        private void Finalize()
        {
            // This is the same cleanup, with the cast to IAgentStatisticsEvents_SinkHelper.
            lock (this)
                EventProviderCleanup.Release(m_ConnectionPoint, m_aEventSinkHelpers, sink => ((IAgentStatisticsEvents_SinkHelper)sink).m_dwCookie);
        }
    }

    /// <summary>
    /// These are the events of the Line coclass interface, which extends this interface. LineClass
    /// declares the same forty-four names with the same delegate types in the same order, so the
    /// two lists change together.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface ILineEvents_Event
    {
        event ILineEvents_OnLineNewCallEventHandler OnLineNewCall;
        event ILineEvents_OnLineChangeCallEventHandler OnLineChangeCall;
        event ILineEvents_OnLineDeleteCallEventHandler OnLineDeleteCall;
        event ILineEvents_OnMakeCallPossibleEventHandler OnMakeCallPossible;
        event ILineEvents_OnTakeCallPossibleEventHandler OnTakeCallPossible;
        event ILineEvents_OnReleaseCallPossibleEventHandler OnReleaseCallPossible;
        event ILineEvents_OnTransferCallPossibleEventHandler OnTransferCallPossible;
        event ILineEvents_OnConferenceCallPossibleEventHandler OnConferenceCallPossible;
        event ILineEvents_OnHoldCallPossibleEventHandler OnHoldCallPossible;
        event ILineEvents_OnRequestStatusEventHandler OnRequestStatus;
        event ILineEvents_OnLineStateChangeEventHandler OnLineStateChange;
        event ILineEvents_OnLogonPossibleEventHandler OnLogonPossible;
        event ILineEvents_OnLogoffPossibleEventHandler OnLogoffPossible;
        event ILineEvents_OnWrapUpPossibleEventHandler OnWrapUpPossible;
        event ILineEvents_OnWrapUpEndPossibleEventHandler OnWrapUpEndPossible;
        event ILineEvents_OnPausePossibleEventHandler OnPausePossible;
        event ILineEvents_OnPauseEndPossibleEventHandler OnPauseEndPossible;
        event ILineEvents_OnWithdrawPossibleEventHandler OnWithdrawPossible;
        event ILineEvents_OnWithdrawEndPossibleEventHandler OnWithdrawEndPossible;
        event ILineEvents_OnCampaignModeChangeEventHandler OnCampaignModeChange;
        event ILineEvents_OnPreviewRecordPossibleEventHandler OnPreviewRecordPossible;
        event ILineEvents_OnRecordCancelPossibleEventHandler OnRecordCancelPossible;
        event ILineEvents_OnRecordRejectPossibleEventHandler OnRecordRejectPossible;
        event ILineEvents_OnDoNotCallPossibleEventHandler OnDoNotCallPossible;
        event ILineEvents_OnRecordProcessedPossibleEventHandler OnRecordProcessedPossible;
        event ILineEvents_OnUpdateCallCompStatsPossibleEventHandler OnUpdateCallCompStatsPossible;
        event ILineEvents_OnRecordReschedulePossibleEventHandler OnRecordReschedulePossible;
        event ILineEvents_OnChainedRecordPossibleEventHandler OnChainedRecordPossible;
        event ILineEvents_OnNewRecordEventHandler OnNewRecord;
        event ILineEvents_OnDeleteRecordEventHandler OnDeleteRecord;
        event ILineEvents_OnACRDataAvailableEventHandler OnACRDataAvailable;
        event ILineEvents_OnAvailableURLsEventHandler OnAvailableURLs;
        event ILineEvents_OnLineNewCallExEventHandler OnLineNewCallEx;
        event ILineEvents_OnEndConferenceCallPossibleEventHandler OnEndConferenceCallPossible;
        event ILineEvents_OnAlternateCallPossibleEventHandler OnAlternateCallPossible;
        event ILineEvents_OnDoNotCallByPhoneNumberPossibleEventHandler OnDoNotCallByPhoneNumberPossible;
        event ILineEvents_OnMultiPreviewRecordsSelectionEventHandler OnMultiPreviewRecordsSelection;
        event ILineEvents_OnAddContactPossibleEventHandler OnAddContactPossible;
        event ILineEvents_OnNewAddContactEventHandler OnNewAddContact;
        event ILineEvents_OnRecordChangedEventHandler OnRecordChanged;
        event ILineEvents_OnRecordScheduleEventHandler OnRecordSchedule;
        event ILineEvents_OnNewContactAddPossibleEventHandler OnNewContactAddPossible;
        event ILineEvents_OnNewContactCancelPossibleEventHandler OnNewContactCancelPossible;
        event ILineEvents_OnConfigAgentReadEventHandler OnConfigAgentRead;
    }

    public partial class AgentPhoneClass
    {
        /// <summary>
        /// These extern events have no bodies because the runtime supplies the accessors. They are
        /// the twenty-five events of IAgentPhoneEvents_Event with the same names, delegate types
        /// and order.
        /// </summary>
        public virtual extern event IAgentPhoneEvents_OnConferencedEventHandler OnConferenced;
        public virtual extern event IAgentPhoneEvents_OnConnectionClearedEventHandler OnConnectionCleared;
        public virtual extern event IAgentPhoneEvents_OnDeliveredOutEventHandler OnDeliveredOut;
        public virtual extern event IAgentPhoneEvents_OnDeliveredInEventHandler OnDeliveredIn;
        public virtual extern event IAgentPhoneEvents_OnDivertedEventHandler OnDiverted;
        public virtual extern event IAgentPhoneEvents_OnEstablishedEventHandler OnEstablished;
        public virtual extern event IAgentPhoneEvents_OnFailedEventHandler OnFailed;
        public virtual extern event IAgentPhoneEvents_OnHeldEventHandler OnHeld;
        public virtual extern event IAgentPhoneEvents_OnNetworkReachedEventHandler OnNetworkReached;
        public virtual extern event IAgentPhoneEvents_OnOriginatedEventHandler OnOriginated;
        public virtual extern event IAgentPhoneEvents_OnQueuedEventHandler OnQueued;
        public virtual extern event IAgentPhoneEvents_OnRetrievedEventHandler OnRetrieved;
        public virtual extern event IAgentPhoneEvents_OnServiceInitiatedEventHandler OnServiceInitiated;
        public virtual extern event IAgentPhoneEvents_OnTransferredEventHandler OnTransferred;
        public virtual extern event IAgentPhoneEvents_OnLogonEventHandler OnLogon;
        public virtual extern event IAgentPhoneEvents_OnLogoffEventHandler OnLogoff;
        public virtual extern event IAgentPhoneEvents_OnNotReadyEventHandler OnNotReady;
        public virtual extern event IAgentPhoneEvents_OnReadyEventHandler OnReady;
        public virtual extern event IAgentPhoneEvents_OnWorkNotReadyEventHandler OnWorkNotReady;
        public virtual extern event IAgentPhoneEvents_OnWorkReadyEventHandler OnWorkReady;
        public virtual extern event IAgentPhoneEvents_OnBackInServiceEventHandler OnBackInService;
        public virtual extern event IAgentPhoneEvents_OnOutOfServiceEventHandler OnOutOfService;
        public virtual extern event IAgentPhoneEvents_OnMonitorStartAgentEventHandler OnMonitorStartAgent;
        public virtual extern event IAgentPhoneEvents_OnMonitorStopAgentEventHandler OnMonitorStopAgent;
        public virtual extern event IAgentPhoneEvents_OnMonitorEndedAgentEventHandler OnMonitorEndedAgent;
    }

    public partial class TALVAVANOleServClass
    {
        /// <summary>
        /// These are the four ICCAOleServEvents events. They use that interface's delegates, not
        /// the IApplicationEvents ones behind the OnQuit and OnVisible events of the same names.
        /// </summary>
        public virtual extern event ICCAOleServEvents_OnQuitEventHandler OnQuit;
        public virtual extern event ICCAOleServEvents_OnVisibleEventHandler OnVisible;
        public virtual extern event ICCAOleServEvents_OnServersStatusEventHandler OnServersStatus;
        public virtual extern event ICCAOleServEvents_OnXDelayEventHandler OnXDelay;
    }

    public partial class HistoricClass
    {
        /// <summary>
        /// These are the four IHistoricEvents events, in the interface's order and with its
        /// delegate types.
        /// </summary>
        public virtual extern event IHistoricEvents_OnHistoNewItemEventHandler OnHistoNewItem;
        public virtual extern event IHistoricEvents_OnHistoChangeItemEventHandler OnHistoChangeItem;
        public virtual extern event IHistoricEvents_OnHistoDeleteItemEventHandler OnHistoDeleteItem;
        public virtual extern event IHistoricEvents_OnRequestStatusEventHandler OnRequestStatus;
    }

    public partial class LineClass
    {
        /// <summary>
        /// There are forty-four extern events, one for each member of ILineEvents_Event in the same
        /// order. OnRequestStatus here takes the ILineEvents delegate, not the IHistoricEvents one
        /// that HistoricClass uses.
        /// </summary>
        public virtual extern event ILineEvents_OnLineNewCallEventHandler OnLineNewCall;
        public virtual extern event ILineEvents_OnLineChangeCallEventHandler OnLineChangeCall;
        public virtual extern event ILineEvents_OnLineDeleteCallEventHandler OnLineDeleteCall;
        public virtual extern event ILineEvents_OnMakeCallPossibleEventHandler OnMakeCallPossible;
        public virtual extern event ILineEvents_OnTakeCallPossibleEventHandler OnTakeCallPossible;
        public virtual extern event ILineEvents_OnReleaseCallPossibleEventHandler OnReleaseCallPossible;
        public virtual extern event ILineEvents_OnTransferCallPossibleEventHandler OnTransferCallPossible;
        public virtual extern event ILineEvents_OnConferenceCallPossibleEventHandler OnConferenceCallPossible;
        public virtual extern event ILineEvents_OnHoldCallPossibleEventHandler OnHoldCallPossible;
        public virtual extern event ILineEvents_OnRequestStatusEventHandler OnRequestStatus;
        public virtual extern event ILineEvents_OnLineStateChangeEventHandler OnLineStateChange;
        public virtual extern event ILineEvents_OnLogonPossibleEventHandler OnLogonPossible;
        public virtual extern event ILineEvents_OnLogoffPossibleEventHandler OnLogoffPossible;
        public virtual extern event ILineEvents_OnWrapUpPossibleEventHandler OnWrapUpPossible;
        public virtual extern event ILineEvents_OnWrapUpEndPossibleEventHandler OnWrapUpEndPossible;
        public virtual extern event ILineEvents_OnPausePossibleEventHandler OnPausePossible;
        public virtual extern event ILineEvents_OnPauseEndPossibleEventHandler OnPauseEndPossible;
        public virtual extern event ILineEvents_OnWithdrawPossibleEventHandler OnWithdrawPossible;
        public virtual extern event ILineEvents_OnWithdrawEndPossibleEventHandler OnWithdrawEndPossible;
        public virtual extern event ILineEvents_OnCampaignModeChangeEventHandler OnCampaignModeChange;
        public virtual extern event ILineEvents_OnPreviewRecordPossibleEventHandler OnPreviewRecordPossible;
        public virtual extern event ILineEvents_OnRecordCancelPossibleEventHandler OnRecordCancelPossible;
        public virtual extern event ILineEvents_OnRecordRejectPossibleEventHandler OnRecordRejectPossible;
        public virtual extern event ILineEvents_OnDoNotCallPossibleEventHandler OnDoNotCallPossible;
        public virtual extern event ILineEvents_OnRecordProcessedPossibleEventHandler OnRecordProcessedPossible;
        public virtual extern event ILineEvents_OnUpdateCallCompStatsPossibleEventHandler OnUpdateCallCompStatsPossible;
        public virtual extern event ILineEvents_OnRecordReschedulePossibleEventHandler OnRecordReschedulePossible;
        public virtual extern event ILineEvents_OnChainedRecordPossibleEventHandler OnChainedRecordPossible;
        public virtual extern event ILineEvents_OnNewRecordEventHandler OnNewRecord;
        public virtual extern event ILineEvents_OnDeleteRecordEventHandler OnDeleteRecord;
        public virtual extern event ILineEvents_OnACRDataAvailableEventHandler OnACRDataAvailable;
        public virtual extern event ILineEvents_OnAvailableURLsEventHandler OnAvailableURLs;
        public virtual extern event ILineEvents_OnLineNewCallExEventHandler OnLineNewCallEx;
        public virtual extern event ILineEvents_OnEndConferenceCallPossibleEventHandler OnEndConferenceCallPossible;
        public virtual extern event ILineEvents_OnAlternateCallPossibleEventHandler OnAlternateCallPossible;
        public virtual extern event ILineEvents_OnDoNotCallByPhoneNumberPossibleEventHandler OnDoNotCallByPhoneNumberPossible;
        public virtual extern event ILineEvents_OnMultiPreviewRecordsSelectionEventHandler OnMultiPreviewRecordsSelection;
        public virtual extern event ILineEvents_OnAddContactPossibleEventHandler OnAddContactPossible;
        public virtual extern event ILineEvents_OnNewAddContactEventHandler OnNewAddContact;
        public virtual extern event ILineEvents_OnRecordChangedEventHandler OnRecordChanged;
        public virtual extern event ILineEvents_OnRecordScheduleEventHandler OnRecordSchedule;
        public virtual extern event ILineEvents_OnNewContactAddPossibleEventHandler OnNewContactAddPossible;
        public virtual extern event ILineEvents_OnNewContactCancelPossibleEventHandler OnNewContactCancelPossible;
        public virtual extern event ILineEvents_OnConfigAgentReadEventHandler OnConfigAgentRead;
    }

    public partial class NiceRecorderClass
    {
        /// <summary>
        /// These are the two INiceRecorderEvents events, matching the interface that the
        /// NiceRecorder coclass interface extends.
        /// </summary>
        public virtual extern event INiceRecorderEvents_OnNiceStartRecordPossibleEventHandler OnNiceStartRecordPossible;
        public virtual extern event INiceRecorderEvents_OnNiceStopRecordPossibleEventHandler OnNiceStopRecordPossible;
    }
}
