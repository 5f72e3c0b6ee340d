/*
 * Passes parameterless phone-call and agent-state notifications from an IAgentPhoneEvents caller
 * on to delegates held in public fields. Each interface method reads its matching delegate field
 * and calls it only when it is not null, so an event with no handler assigned is dropped without
 * error. The internal constructor starts every delegate at null and the cookie at zero; whoever
 * holds the helper then assigns the handlers it wants. No method takes arguments or returns a
 * value, so a handler learns only that its event happened.
 */
namespace TALVAVAN {
	/// <summary>
	/// FHidden hides the type from type-library browsers, and ClassInterfaceType.None stops a class
	/// interface from being generated, so COM sees only the IAgentPhoneEvents methods.
	/// </summary>
	[System.Runtime.InteropServices.TypeLibTypeAttribute(
		(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden))]
	[System.Runtime.InteropServices.ClassInterfaceAttribute(
		(System.Runtime.InteropServices.ClassInterfaceType.None))]
	public sealed class IAgentPhoneEvents_SinkHelper : IAgentPhoneEvents {
		/// <summary>
		/// There is one delegate per interface method. The fields are public so the owning code can
		/// set or clear a handler directly, and a null field turns that event into a no-op.
		/// </summary>
		public IAgentPhoneEvents_OnConferencedEventHandler m_OnConferencedDelegate; 
		public IAgentPhoneEvents_OnConnectionClearedEventHandler m_OnConnectionClearedDelegate; 
		public IAgentPhoneEvents_OnDeliveredOutEventHandler m_OnDeliveredOutDelegate; 
		public IAgentPhoneEvents_OnDeliveredInEventHandler m_OnDeliveredInDelegate; 
		public IAgentPhoneEvents_OnDivertedEventHandler m_OnDivertedDelegate; 
		public IAgentPhoneEvents_OnEstablishedEventHandler m_OnEstablishedDelegate; 
		public IAgentPhoneEvents_OnFailedEventHandler m_OnFailedDelegate; 
		public IAgentPhoneEvents_OnHeldEventHandler m_OnHeldDelegate; 
		public IAgentPhoneEvents_OnNetworkReachedEventHandler m_OnNetworkReachedDelegate; 
		public IAgentPhoneEvents_OnOriginatedEventHandler m_OnOriginatedDelegate; 
		public IAgentPhoneEvents_OnQueuedEventHandler m_OnQueuedDelegate; 
		public IAgentPhoneEvents_OnRetrievedEventHandler m_OnRetrievedDelegate; 
		public IAgentPhoneEvents_OnServiceInitiatedEventHandler m_OnServiceInitiatedDelegate; 
		public IAgentPhoneEvents_OnTransferredEventHandler m_OnTransferredDelegate; 
		public IAgentPhoneEvents_OnLogonEventHandler m_OnLogonDelegate; 
		public IAgentPhoneEvents_OnLogoffEventHandler m_OnLogoffDelegate; 
		public IAgentPhoneEvents_OnNotReadyEventHandler m_OnNotReadyDelegate; 
		public IAgentPhoneEvents_OnReadyEventHandler m_OnReadyDelegate; 
		public IAgentPhoneEvents_OnWorkNotReadyEventHandler m_OnWorkNotReadyDelegate; 
		public IAgentPhoneEvents_OnWorkReadyEventHandler m_OnWorkReadyDelegate; 
		public IAgentPhoneEvents_OnBackInServiceEventHandler m_OnBackInServiceDelegate; 
		public IAgentPhoneEvents_OnOutOfServiceEventHandler m_OnOutOfServiceDelegate; 
		public IAgentPhoneEvents_OnMonitorStartAgentEventHandler m_OnMonitorStartAgentDelegate; 
		public IAgentPhoneEvents_OnMonitorStopAgentEventHandler m_OnMonitorStopAgentDelegate; 
		public IAgentPhoneEvents_OnMonitorEndedAgentEventHandler m_OnMonitorEndedAgentDelegate; 
		/// <summary>
		/// The constructor zeroes this value and no method here reads or changes it, so its meaning
		/// and later value rest entirely with the code that holds the helper.
		/// </summary>
		public int m_dwCookie;
		/// <summary>
		/// The handler runs synchronously on the calling thread. An exception it throws goes back
		/// to whoever called OnConferenced.
		/// </summary>
		public void OnConferenced() {
			if (m_OnConferencedDelegate != null) {
				m_OnConferencedDelegate();
			}
		}
		/// <summary>
		/// The call-event methods from here on follow the same pattern: a null check, then a direct
		/// call with no arguments.
		/// </summary>
		public void OnConnectionCleared() {
			if (m_OnConnectionClearedDelegate != null) {
				m_OnConnectionClearedDelegate();
			}
		}
		public void OnDeliveredOut() {
			if (m_OnDeliveredOutDelegate != null) {
				m_OnDeliveredOutDelegate();
			}
		}
		public void OnDeliveredIn() {
			if (m_OnDeliveredInDelegate != null) {
				m_OnDeliveredInDelegate();
			}
		}
		public void OnDiverted() {
			if (m_OnDivertedDelegate != null) {
				m_OnDivertedDelegate();
			}
		}
		public void OnEstablished() {
			if (m_OnEstablishedDelegate != null) {
				m_OnEstablishedDelegate();
			}
		}
		public void OnFailed() {
			if (m_OnFailedDelegate != null) {
				m_OnFailedDelegate();
			}
		}
		public void OnHeld() {
			if (m_OnHeldDelegate != null) {
				m_OnHeldDelegate();
			}
		}
		public void OnNetworkReached() {
			if (m_OnNetworkReachedDelegate != null) {
				m_OnNetworkReachedDelegate();
			}
		}
		public void OnOriginated() {
			if (m_OnOriginatedDelegate != null) {
				m_OnOriginatedDelegate();
			}
		}
		public void OnQueued() {
			if (m_OnQueuedDelegate != null) {
				m_OnQueuedDelegate();
			}
		}
		public void OnRetrieved() {
			if (m_OnRetrievedDelegate != null) {
				m_OnRetrievedDelegate();
			}
		}
		public void OnServiceInitiated() {
			if (m_OnServiceInitiatedDelegate != null) {
				m_OnServiceInitiatedDelegate();
			}
		}
		public void OnTransferred() {
			if (m_OnTransferredDelegate != null) {
				m_OnTransferredDelegate();
			}
		}
		/// <summary>
		/// The agent-state events start here and dispatch the same way. Logon and logoff have no
		/// link to the ready or not-ready handlers, so each fires only its own delegate.
		/// </summary>
		public void OnLogon() {
			if (m_OnLogonDelegate != null) {
				m_OnLogonDelegate();
			}
		}
		public void OnLogoff() {
			if (m_OnLogoffDelegate != null) {
				m_OnLogoffDelegate();
			}
		}
		public void OnNotReady() {
			if (m_OnNotReadyDelegate != null) {
				m_OnNotReadyDelegate();
			}
		}
		public void OnReady() {
			if (m_OnReadyDelegate != null) {
				m_OnReadyDelegate();
			}
		}
		public void OnWorkNotReady() {
			if (m_OnWorkNotReadyDelegate != null) {
				m_OnWorkNotReadyDelegate();
			}
		}
		public void OnWorkReady() {
			if (m_OnWorkReadyDelegate != null) {
				m_OnWorkReadyDelegate();
			}
		}
		public void OnBackInService() {
			if (m_OnBackInServiceDelegate != null) {
				m_OnBackInServiceDelegate();
			}
		}
		public void OnOutOfService() {
			if (m_OnOutOfServiceDelegate != null) {
				m_OnOutOfServiceDelegate();
			}
		}
		/// <summary>
		/// The three monitor events each have a separate delegate. Assigning a start handler does
		/// not set up stop or ended handling.
		/// </summary>
		public void OnMonitorStartAgent() {
			if (m_OnMonitorStartAgentDelegate != null) {
				m_OnMonitorStartAgentDelegate();
			}
		}
		public void OnMonitorStopAgent() {
			if (m_OnMonitorStopAgentDelegate != null) {
				m_OnMonitorStopAgentDelegate();
			}
		}
		/// <summary>
		/// This is the last dispatch method, and it uses the same null-guarded call as all the
		/// others.
		/// </summary>
		public void OnMonitorEndedAgent() {
			if (m_OnMonitorEndedAgentDelegate != null) {
				m_OnMonitorEndedAgentDelegate();
			}
		}

		/// <summary>
		/// These explicit null and zero assignments match the defaults the runtime already gives
		/// fields. A freshly built helper therefore dispatches nothing until its handlers are
		/// assigned.
		/// </summary>
		internal IAgentPhoneEvents_SinkHelper() {
			m_dwCookie = 0;
			m_OnConferencedDelegate = null;
			m_OnConnectionClearedDelegate = null;
			m_OnDeliveredOutDelegate = null;
			m_OnDeliveredInDelegate = null;
			m_OnDivertedDelegate = null;
			m_OnEstablishedDelegate = null;
			m_OnFailedDelegate = null;
			m_OnHeldDelegate = null;
			m_OnNetworkReachedDelegate = null;
			m_OnOriginatedDelegate = null;
			m_OnQueuedDelegate = null;
			m_OnRetrievedDelegate = null;
			m_OnServiceInitiatedDelegate = null;
			m_OnTransferredDelegate = null;
			m_OnLogonDelegate = null;
			m_OnLogoffDelegate = null;
			m_OnNotReadyDelegate = null;
			m_OnReadyDelegate = null;
			m_OnWorkNotReadyDelegate = null;
			m_OnWorkReadyDelegate = null;
			m_OnBackInServiceDelegate = null;
			m_OnOutOfServiceDelegate = null;
			m_OnMonitorStartAgentDelegate = null;
			m_OnMonitorStopAgentDelegate = null;
			m_OnMonitorEndedAgentDelegate = null;
		}
	}
}
