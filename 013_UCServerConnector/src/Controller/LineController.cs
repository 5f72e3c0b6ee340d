namespace UCServerConnector.Controller
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Linq;
	using System.Xml.Linq;
	using ENetASNLibV4;
	using ENetCLRLib;
	using Jallavik.Shared.Common;
	using NLog;
	using UCServerConnector.EventingArgs;
	using UCServerConnector.Model;
	using Com.Garlabex.Asn1.Runtime;
	#region Delegates

	/// <summary>
	/// Delegate for asn1 LineChangeEvent.
	/// </summary>
	internal delegate void CtiLineControllerEvent(LineController sender, LineChangeArgs e);

	/// <summary>
	/// Delegate for asn1 LocationChangedEvent.
	/// </summary>
	internal delegate void CtiLocationEvent(LineController sender, LocationChangeArgs e);

	#endregion

	internal class LineController : ControllerBase
	{
		#region LineController class

		#region Attributes

		private static Logger m_Log = LogManager.GetCurrentClassLogger();
		private readonly Dictionary<string, string> m_MonitoredCrossRefIDs = new Dictionary<string, string>();

		#endregion

		/// <summary>
		/// Ctor
		/// </summary>
		/// <param name="client"></param>
		internal LineController(Client client)
			: base(client)
		{
			// Subscribing in the constructor means protocol notifications can arrive as soon as
			// the object exists. CleanUp must remove every handler added here, or the protocol
			// object keeps this controller alive and keeps calling into it.
			GetEvents();
		}

		#region EventRegistration and EventHandler

		#region public void GetEvents()

		/// <summary>
		/// Calls the Events so that they are in the eventQueue.
		/// </summary>
		public void GetEvents()
		{
			m_Log.Trace("Subscribe to CtiLineEvents");
			m_Connection.protocol.CtiNotifyLineCallInformationChanged += protocol_CtiNotifyLineCallInformationChanged;
			m_Connection.protocol.CtiNotifyLineForwardingChanged += protocol_CtiNotifyLineForwardingChanged;
			m_Connection.protocol.CtiNotifyLineDoNotDisturbChanged += protocol_CtiNotifyLineDoNotDisturbChanged;
			m_Connection.protocol.CtiNotifyLineAddRemove += protocol_CtiNotifyLineAddRemove;
			m_Connection.protocol.CtiNotifyLineInfoChanged += protocol_CtiNotifyLineInfoChanged;
			m_Connection.protocol.CtiNotifyConferenceCreated += protocol_CtiNotifyConferenceCreated;
			m_Connection.protocol.CtiNotifyConferencePartyAdded += protocol_CtiNotifyConferencePartyAdded;
			m_Connection.protocol.CtiNotifyConferencePartyRemoved += protocol_CtiNotifyConferencePartyRemoved;
			m_Connection.protocol.CtiNotifyConferenceDestroyed += protocol_CtiNotifyConferenceDestroyed;
			m_Connection.protocol.CtiNotifyLineCallFeaturesChanged += protocol_CtiNotifyLineCallFeaturesChanged;
			m_Connection.protocol.CtiNotifyLineRemoteOfficeChanged += protocol_CtiNotifyLineRemoteOfficeChanged;
			m_Connection.protocol.LocationInformationChanged += protocol_LocationInformationChanged;
		}

		#endregion public void GetEvents()

		#region protected internal override void CleanUp()

		/// <summary>
		/// Is used to clean up all active prerequisites of LineController.
		/// Eg. unregister events..
		/// </summary>
		protected internal override void CleanUp()
		{
			m_Connection.protocol.CtiNotifyLineCallInformationChanged -= protocol_CtiNotifyLineCallInformationChanged;
			m_Connection.protocol.CtiNotifyLineForwardingChanged -= protocol_CtiNotifyLineForwardingChanged;
			m_Connection.protocol.CtiNotifyLineDoNotDisturbChanged -= protocol_CtiNotifyLineDoNotDisturbChanged;
			m_Connection.protocol.CtiNotifyLineAddRemove -= protocol_CtiNotifyLineAddRemove;
			m_Connection.protocol.CtiNotifyLineInfoChanged -= protocol_CtiNotifyLineInfoChanged;
			m_Connection.protocol.CtiNotifyConferenceCreated -= protocol_CtiNotifyConferenceCreated;
			m_Connection.protocol.CtiNotifyConferencePartyAdded -= protocol_CtiNotifyConferencePartyAdded;
			m_Connection.protocol.CtiNotifyConferencePartyRemoved -= protocol_CtiNotifyConferencePartyRemoved;
			m_Connection.protocol.CtiNotifyConferenceDestroyed -= protocol_CtiNotifyConferenceDestroyed;
			m_Connection.protocol.CtiNotifyLineCallFeaturesChanged -= protocol_CtiNotifyLineCallFeaturesChanged;

			m_Connection.protocol.CtiNotifyLineRemoteOfficeChanged -= protocol_CtiNotifyLineRemoteOfficeChanged;
			m_Connection.protocol.LocationInformationChanged -= protocol_LocationInformationChanged;
			base.CleanUp();
		}
		#endregion protected internal override void CleanUp()

		#region protocol_CtiNotifyLineAddRemove
		/// <summary>
		/// Is fired, if a line monitored by CtiLineMonitorStart is added or removed inside the current account scope.
		/// This event gives the client the opportunity to apply the addressbook settings.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_CtiNotifyLineAddRemove(object sender, AsnCtiNotifyLineAddRemoveArgument argument)
		{
			string sLinePhoneNumber = argument.u8sLinePhoneNumber.Asn1ToString();
			string sMonitorCrossRefId = argument.u8sLineMonitorCrossRefID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_CtiNotifyLineAddRemove [LinePhoneNumber={0}] [MonitorCrossRefID={1}] {2}", sLinePhoneNumber, sMonitorCrossRefId, this.m_Client.ToLogString());
			}

			//lineInfo
			CtiLineInfo lineInfo = null;

			// Any addremove value other than added or removed falls through. The event is then
			// sent as LINEINFORMATIONCHANGED with a null line info.
			LineChangeEventType eventType = LineChangeEventType.LINEINFORMATIONCHANGED;
			switch ((int)argument.addremove.mValue)
			{
				case (int)E_CTI_ADDREMOVE_MODES.addremoveAdded:
					lineInfo = new CtiLineInfo(argument.lineInfo);
					eventType = LineChangeEventType.LINEADDED;
					break;

				case (int)E_CTI_ADDREMOVE_MODES.addremoveRemoved:
					lineInfo = new CtiLineInfo(argument.lineInfo);
					eventType = LineChangeEventType.LINEREMOVED;
					break;
			}
			//optionalParameters
			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			LineChangeArgs lineAddRemoveReceived = new LineChangeArgs(eventType, sLinePhoneNumber, sMonitorCrossRefId, optionalParams, lineInfo);
			// The event is stored first and subscribers are called afterwards. The same order is
			// used in every handler below.
			if (m_Client._bStoreEvents)
				m_Client.AddEvent(lineInfo, lineAddRemoveReceived, E_UCEVENTSTORE_ARG_TYPE.MonitoredCtiLineChangeEventArgs);

			OnLineChanges(lineAddRemoveReceived);
		}
		#endregion protocol_CtiNotifyLineAddRemove

		#region protocol_CtiNotifyLineInfoChanged
		/// <summary>
		/// Is fired in the event of changes of the line information (like language or prefered device).
		/// This event gives the client the opportunity to reread the info and react accordingly.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_CtiNotifyLineInfoChanged(object sender, AsnCtiNotifyLineInfoChangedArgument argument)
		{
			string sLinePhoneNumber = argument.u8sLinePhoneNumber.Asn1ToString();
			string sMonitorCrossRefId = argument.u8sMonitorCrossRefID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_CtiNotifyLineInfoChanged [LinePhoneNumber={0}] [MonitorCrossRefID={1}] {2}", sLinePhoneNumber, sMonitorCrossRefId, this.m_Client.ToLogString());
			}

			CtiLineInfo lineInfo = new CtiLineInfo(argument.lineInfo);
			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			LineChangeArgs lineInfoReceived = new LineChangeArgs(LineChangeEventType.LINEINFORMATIONCHANGED, sLinePhoneNumber, sMonitorCrossRefId, optionalParams, lineInfo);
			if (m_Client._bStoreEvents)
				m_Client.AddEvent(lineInfo, lineInfoReceived, E_UCEVENTSTORE_ARG_TYPE.MonitoredCtiLineChangeEventArgs);

			OnLineChanges(lineInfoReceived);
		}
		#endregion protocol_CtiNotifyLineInfoChanged

		#region protocol_CtiNotifyLineCallInformationChanged
		/// <summary>
		/// Is fired if the call information for a line monitored by CtiLineMonitorStart has changed.
		/// This event is also fired for every additional calls on the monitored line while the line is busy.
		/// So at least a reason containing "call" prefix can be expected.
		/// "reasonCallRemoved" is returned if the line becomes idle.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_CtiNotifyLineCallInformationChanged(object sender, AsnCtiNotifyLineCallInformationChangedArgument argument)
		{
			string sLinePhoneNumber = argument.u8sLinePhoneNumber.Asn1ToString();
			string sMonitorCrossRefId = argument.u8sMonitorCrossRefID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_CtiNotifyLineCallInformationChanged [LinePhoneNumber={0}] [MonitorCrossRefID={1}] {2}", sLinePhoneNumber, sMonitorCrossRefId, this.m_Client.ToLogString());
			}
			CtiCallInformation callInformation = new CtiCallInformation(argument.callinformation);
			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			LineChangeArgs callInfoChanchedReceived = new LineChangeArgs(LineChangeEventType.CALLINFORMATIONCHANGED, sLinePhoneNumber, sMonitorCrossRefId, optionalParams, callInformation, (E_CTI_CALLINFORMATION_REASON)argument.reason.mValue);
			if (m_Client._bStoreEvents)
				m_Client.AddEvent(callInformation, callInfoChanchedReceived, E_UCEVENTSTORE_ARG_TYPE.MonitoredCtiLineChangeEventArgs);

			OnLineChanges(callInfoChanchedReceived);
		}
		#endregion protocol_CtiNotifyLineCallInformationChanged

		#region protocol_CtiNotifyLineCallFeaturesChanged
		/// <summary>
		/// Is fired if the call features for a line monitored by CtiLineMonitorStart has changed.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_CtiNotifyLineCallFeaturesChanged(object sender, AsnCtiNotifyLineCallFeaturesChangedArgument argument)
		{
			string sLinePhoneNumber = argument.u8sLinePhoneNumber.Asn1ToString();
			string sMonitorCrossRefId = argument.u8sLineMonitorCrossRefID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_CtiNotifyLineCallFeaturesChanged [LinePhoneNumber={0}] [MonitorCrossRefID={1}] {2}", sLinePhoneNumber, sMonitorCrossRefId, this.m_Client.ToLogString());
			}

			List<CtiCallFeature> callFeatures = new List<CtiCallFeature>();
			// A missing feature list is sent as an empty list, never as null. Subscribers can rely
			// on that.
			if(argument.callFeaturesList != null)
				callFeatures.AddRange(argument.callFeaturesList.elements.Select(item => new CtiCallFeature(item)));

			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			LineChangeArgs callFeaturesChangedReceived = new LineChangeArgs(LineChangeEventType.CALLFEATURESCHANGED, sLinePhoneNumber, sMonitorCrossRefId, optionalParams, callFeatures);

			if (m_Client._bStoreEvents)
				m_Client.AddEvent(callFeatures, callFeaturesChangedReceived, E_UCEVENTSTORE_ARG_TYPE.MonitoredCtiLineChangeEventArgs);

			OnLineChanges(callFeaturesChangedReceived);
		}
		#endregion protocol_CtiNotifyLineCallFeaturesChanged

		#region protocol_CtiNotifyLineDoNotDisturbChanged
		/// <summary>
		/// Is fired, if the "do not disturb" mode of a line monitored by CtiMonitorStart has changed.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_CtiNotifyLineDoNotDisturbChanged(object sender, AsnCtiNotifyLineDoNotDisturbChangedArgument argument)
		{
			string sLinePhoneNumber = argument.u8sLinePhoneNumber.Asn1ToString();
			string sMonitorCrossRefId = argument.u8sMonitorCrossRefID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_CtiNotifyLineDoNotDisturbChanged [LinePhoneNumber={0}] [MonitorCrossRefID={1}] {2}", sLinePhoneNumber, sMonitorCrossRefId, this.m_Client.ToLogString());
			}
			
			// Only the value 1 counts as do-not-disturb on. Every other value, including 0, means
			// off.
			bool doNotDisturb = argument.iDoNotDisturb.mValue == 1;

			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			LineChangeArgs receivedDoNotDisturb = new LineChangeArgs(LineChangeEventType.DONOTDISTURBCHANGED, sLinePhoneNumber, sMonitorCrossRefId, optionalParams, doNotDisturb);
			if (m_Client._bStoreEvents)
				m_Client.AddEvent(doNotDisturb, receivedDoNotDisturb, E_UCEVENTSTORE_ARG_TYPE.MonitoredCtiLineChangeEventArgs);

			OnLineChanges(receivedDoNotDisturb);
		}

		#endregion protocol_CtiNotifyLineDoNotDisturbChanged

		#region protocol_CtiNotifyLineForwardingChanged
		/// <summary>
		/// Is fired, if the lines forwarding options for a line monitored by CtiMonitorStart have changed on a circuit.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_CtiNotifyLineForwardingChanged(object sender, AsnCtiNotifyLineForwardingChangedArgument argument)
		{
			string sLinePhoneNumber = argument.u8sLinePhoneNumber.Asn1ToString();
			string sMonitorCrossRefId = argument.u8sMonitorCrossRefID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_CtiNotifyLineForwardingChanged [LinePhoneNumber={0}] [MonitorCrossRefID={1}] {2}", sLinePhoneNumber, sMonitorCrossRefId, this.m_Client.ToLogString());
			}

			List<LineForward> lineForwards = new List<LineForward>();
			// A missing forwarding list is sent as an empty list, never as null.
			if (argument.seqLineForwards != null)
				lineForwards.AddRange(argument.seqLineForwards.elements.Select(item => new LineForward(item)));

			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			LineChangeArgs receivedForwarding = new LineChangeArgs(LineChangeEventType.FORWARDINGCHANGED, sLinePhoneNumber, sMonitorCrossRefId, optionalParams, lineForwards);
			if (m_Client._bStoreEvents)
				m_Client.AddEvent(lineForwards, receivedForwarding, E_UCEVENTSTORE_ARG_TYPE.MonitoredCtiLineChangeEventArgs);

			OnLineChanges(receivedForwarding);
		}
		#endregion protocol_CtiNotifyLineForwardingChanged

		#region protocol_CtiNotifyConferenceCreated
		/// <summary>
		/// Is fired, by creation of a conference on a line monitored by CtiMonitorStart has changed.
		/// Conference attributes included.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_CtiNotifyConferenceCreated(object sender, AsnCtiNotifyConferenceCreatedArgument argument)
		{
			string sLinePhoneNumber = argument.u8sLinePhoneNumber.Asn1ToString();
			string sMonitorCrossRefId = argument.u8sLineMonitorCrossRefID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_CtiNotifyConferenceCreated [LinePhoneNumber={0}] [MonitorCrossRefID={1}] {2}", sLinePhoneNumber, sMonitorCrossRefId, this.m_Client.ToLogString());
			}

			CtiConferenceCallInformation conferenceInfo = new CtiConferenceCallInformation(argument);
			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			// Creation and destruction are both sent as CONFERENCECHANGED with
			// reasonCallConferenced. Subscribers can tell them apart only from the conference
			// info.
			LineChangeArgs receivedCall = new LineChangeArgs(LineChangeEventType.CONFERENCECHANGED, sLinePhoneNumber, sMonitorCrossRefId, optionalParams, conferenceInfo, E_CTI_CALLINFORMATION_REASON.reasonCallConferenced);
			if (m_Client._bStoreEvents)
				m_Client.AddEvent(conferenceInfo, receivedCall, E_UCEVENTSTORE_ARG_TYPE.MonitoredCtiLineChangeEventArgs);

			OnLineChanges(receivedCall);
		}

		#endregion protocol_CtiNotifyConferenceCreated

		#region protocol_CtiNotifyConferenceDestroyed
		/// <summary>
		/// Is fired, by destruction of a conference on a line monitored by CtiMonitorStart.
		/// Conference attributes included.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_CtiNotifyConferenceDestroyed(object sender, AsnCtiNotifyConferenceDestroyedArgument argument)
		{
			string sLinePhoneNumber = argument.u8sLinePhoneNumber.Asn1ToString();
			string sMonitorCrossRefId = argument.u8sLineMonitorCrossRefID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_CtiNotifyConferenceDestroyed [LinePhoneNumber={0}] [MonitorCrossRefID={1}] {2}", sLinePhoneNumber, sMonitorCrossRefId, this.m_Client.ToLogString());
			}

			CtiConferenceCallInformation conferenceInfo = new CtiConferenceCallInformation(argument);
			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			// Same event type and reason as for a created conference.
			LineChangeArgs receivedCall = new LineChangeArgs(LineChangeEventType.CONFERENCECHANGED, sLinePhoneNumber, sMonitorCrossRefId, optionalParams, conferenceInfo, E_CTI_CALLINFORMATION_REASON.reasonCallConferenced);
			if (m_Client._bStoreEvents)
				m_Client.AddEvent(conferenceInfo, receivedCall, E_UCEVENTSTORE_ARG_TYPE.MonitoredCtiLineChangeEventArgs);

			OnLineChanges(receivedCall);
		}

		#endregion protocol_CtiNotifyConferenceDestroyed

		#region protocol_CtiNotifyConferencePartyAdded
		/// <summary>
		/// Is fired, if partys is added to a conference on a line monitored by CtiMonitorStart.
		/// Conference and Call attributes included.
		/// An additional call can also generate this event.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_CtiNotifyConferencePartyAdded(object sender, AsnCtiNotifyConferencePartyAddedArgument argument)
		{
			string sLinePhoneNumber = argument.u8sLinePhoneNumber.Asn1ToString();
			string sMonitorCrossRefId = argument.u8sLineMonitorCrossRefID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_CtiNotifyConferencePartyAdded [LinePhoneNumber={0}] [MonitorCrossRefID={1}] {2}", sLinePhoneNumber, sMonitorCrossRefId, this.m_Client.ToLogString());
			}

			CtiConferenceCallInformation conferenceInfo = new CtiConferenceCallInformation(argument);
			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			// Party added and party removed are both sent as CONFERENCEPARTYCHANGED with
			// reasonRemotePartyChanged.
			LineChangeArgs receivedCall = new LineChangeArgs(LineChangeEventType.CONFERENCEPARTYCHANGED, sLinePhoneNumber, sMonitorCrossRefId, optionalParams, conferenceInfo, E_CTI_CALLINFORMATION_REASON.reasonRemotePartyChanged);
			if (m_Client._bStoreEvents)
				m_Client.AddEvent(conferenceInfo, receivedCall, E_UCEVENTSTORE_ARG_TYPE.MonitoredCtiLineChangeEventArgs);

			OnLineChanges(receivedCall);
		}

		#endregion protocol_CtiNotifyConferencePartyAdded

		#region protocol_CtiNotifyConferencePartyRemoved
		/// <summary>
		/// Is fired, if party is removed from a conference on a line monitored by CtiMonitorStart.
		/// Conference attributes included.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_CtiNotifyConferencePartyRemoved(object sender, AsnCtiNotifyConferencePartyRemovedArgument argument)
		{
			string sLinePhoneNumber = argument.u8sLinePhoneNumber.Asn1ToString();
			string sMonitorCrossRefId = argument.u8sLineMonitorCrossRefID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_CtiNotifyConferencePartyRemoved [LinePhoneNumber={0}] [MonitorCrossRefID={1}] {2}", sLinePhoneNumber, sMonitorCrossRefId, this.m_Client.ToLogString());
			}

			CtiConferenceCallInformation conferenceInfo = new CtiConferenceCallInformation(argument);
			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			LineChangeArgs receivedCall = new LineChangeArgs(LineChangeEventType.CONFERENCEPARTYCHANGED, sLinePhoneNumber, sMonitorCrossRefId, optionalParams, conferenceInfo, E_CTI_CALLINFORMATION_REASON.reasonRemotePartyChanged);
			if (m_Client._bStoreEvents)
				m_Client.AddEvent(null, receivedCall, E_UCEVENTSTORE_ARG_TYPE.MonitoredCtiLineChangeEventArgs);

			OnLineChanges(receivedCall);
		}
		#endregion protocol_CtiNotifyConferencePartyRemoved

		#region protocol_CtiNotifyLineRemoteOfficeChanged
		/// <summary>
		/// Is fired, if the remote office state for a line monitored by CtiMonitorStart has changed on a circuit.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_CtiNotifyLineRemoteOfficeChanged(object sender, AsnCtiNotifyLineRemoteOfficeChangedArgument argument)
		{
			string sLinePhoneNumber = argument.u8sLinePhoneNumber.Asn1ToString();
			string sMonitorCrossRefId = argument.u8sMonitorCrossRefID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_CtiNotifyLineRemoteOfficeChanged [LinePhoneNumber={0}] [MonitorCrossRefID={1}] {2}", sLinePhoneNumber, sMonitorCrossRefId, this.m_Client.ToLogString());
			}

			RemoteOfficeState remoteOfficeState = new RemoteOfficeState(argument.remoteOfficeState);
			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			LineChangeArgs receivedRemoteOfficeChange = new LineChangeArgs(LineChangeEventType.REMOTEOFFICECHANGED, sLinePhoneNumber, sMonitorCrossRefId, optionalParams, remoteOfficeState);
			if (m_Client._bStoreEvents)
				m_Client.AddEvent(remoteOfficeState, receivedRemoteOfficeChange, E_UCEVENTSTORE_ARG_TYPE.MonitoredCtiLineChangeEventArgs);

			OnLineChanges(receivedRemoteOfficeChange);
		}
		#endregion protocol_CtiNotifyLineRemoteOfficeChanged

		#region protocol_LocationInformationChanged
		/// <summary>
		/// Is fired if the information of a location has changed.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="argument"></param>
		private void protocol_LocationInformationChanged(object sender, AsnLocationInformationChangedArgument argument)
		{
			string locationId = argument.u8sLocationID.Asn1ToString();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call protocol_LocationInformationChanged [LocationId={0}] {1}", locationId, this.m_Client.ToLogString());
			}

			ErrorInfo error41User;
			// The notification carries only the location ID, so the current data is fetched
			// synchronously with a second request before subscribers are told.
			var locationInfo = GetLocationInformation2(locationId, out error41User);

			// If the lookup fails, the change is logged as a warning and dropped. No event is
			// stored and no subscriber is called.
			if(error41User != null)
			{
				m_Log.Warn("Error receiving location information for [{0}]: {1} {2}", locationId, error41User.GetError4Log(), this.m_Client.ToLogString());
				return;
			}

			OptionalParameters optionalParams = new OptionalParameters(argument.optionalParams);

			LocationChangeArgs locationInfoReceived = new LocationChangeArgs(locationId, locationInfo, optionalParams);
			if (m_Client._bStoreEvents)
				m_Client.AddEvent(locationInfo, locationInfoReceived, E_UCEVENTSTORE_ARG_TYPE.LocationChangeEventArgs);

			OnLocationChanges(locationInfoReceived);
		}
		#endregion protocol_LocationInformationChanged

		#endregion EventRegistration and EventHandler

		#region METHODS

		#region Events
		public event CtiLineControllerEvent LineChangedEvent;

		public event CtiLocationEvent LocationChangedEvent;

		/// <summary>
		/// Each subscriber is called in turn. A subscriber whose target implements
		/// ISynchronizeInvoke, such as a UI control, is called synchronously on that target's
		/// thread through Invoke. All other subscribers run on the thread that raised the protocol
		/// notification. An exception from one subscriber stops the delivery to the subscribers
		/// after it.
		/// </summary>
		private void OnLineChanges(LineChangeArgs e)
		{
			// Copy to a temporary variable to be thread-safe.
			var invocationList = this.LineChangedEvent;
			if (invocationList != null)
			{
				foreach (CtiLineControllerEvent item in invocationList.GetInvocationList())
				{
					ISynchronizeInvoke obj = item.Target as ISynchronizeInvoke;
					if (obj != null && obj.InvokeRequired)
					{
						obj.Invoke(item, new object[] { this, e });
					}
					else
						item(this, e);
				}
			}
		}

		/// <summary>
		/// Same dispatch rules as OnLineChanges, used for location notifications.
		/// </summary>
		private void OnLocationChanges(LocationChangeArgs e)
		{
			// Copy to a temporary variable to be thread-safe.
			var invocationList = this.LocationChangedEvent;
			if (invocationList != null)
			{
				foreach (CtiLocationEvent item in invocationList.GetInvocationList())
				{
					ISynchronizeInvoke obj = item.Target as ISynchronizeInvoke;
					if (obj != null && obj.InvokeRequired)
					{
						obj.Invoke(item, new object[] { this, e });
					}
					else
						item(this, e);
				}
			}
		}
		#endregion Events

		#region CleanUp
		/// <summary>
		/// Removes currently monitored CrossRefIds.
		/// </summary>
		/// <param name="monitoredLines"></param>
		internal void CleanUp(List<string> monitoredLines)
		{
			// Holding the lock keeps a concurrent start from adding lines while the monitors are
			// being stopped. The loop runs over a copy of the keys, because CtiLineMonitorStop
			// removes entries from the dictionary during the loop. Removing from a live Keys
			// enumeration would throw.
			lock (((ICollection)m_MonitoredCrossRefIDs).SyncRoot)
			{
				ErrorInfo error4User = null;
				// The dictionary keys are line phone numbers, and that is what CtiLineMonitorStop
				// expects. Each failure is logged inside that call. Only the last error is kept in
				// error4User, and it is not returned.
				foreach (var monitoredCrossRefId in m_MonitoredCrossRefIDs.Keys.ToList())
					CtiLineMonitorStop(monitoredCrossRefId, out error4User);
			}
		}
		#endregion CleanUp

		#region ASN1 interface
		#region CtiMakeCall
		internal bool MakeCall(string fromLinePhoneNumber, string toPhoneNumber, bool formatNumber, out string sConnectionId, out ErrorInfo error4User)
		{
			error4User = null;

			// The protocol expects a number flag: 1 asks the server to format the number, 0 sends
			// it as given.
			long asnFormatNumber = 1;   // do format number before sending it to the pbx
			if (formatNumber == false) asnFormatNumber = 0;   // do not format the number

			var param = new AsnCtiMakeCallArgument(fromLinePhoneNumber, toPhoneNumber, asnFormatNumber);
			AsnCtiMakeCallResult asnCtiMakeCallResult = new AsnCtiMakeCallResult();
			AsnCtiMakeCallError asnCtiMakeCallError = new AsnCtiMakeCallError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiMakeCall {0}", this.m_Client.ToLogString());
			}

			// The last argument -1 is passed unchanged to the protocol invoke, as in every request
			// in this class. The call waits for the result.
			long res = m_Connection.protocol.Invoke_asnCtiMakeCall(param, asnCtiMakeCallResult, asnCtiMakeCallError, -1);

			// Every request maps its result the same way. PROT_NOT_ERROR means success.
			// PROT_PROC_REMOTE_ERROR means the server rejected the request, and its error object
			// holds the reason. Any other code is a transport or ROSE-level failure, and its text
			// comes from SnaccROSEBase.GetErrorString.
			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					// The connection ID is set only on success. Every failure path sets it to an
					// empty string, never null.
					sConnectionId = asnCtiMakeCallResult.u8sConnectionID.Asn1ToString();
					return true;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					sConnectionId = string.Empty;
					// For this request the remote error value is shown as an E_PHONELINEERROR
					// name.
					error4User = new ErrorInfo(res, (long)(asnCtiMakeCallError).mValue, ((E_PHONELINEERROR)asnCtiMakeCallError.mValue).ToString(), E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					sConnectionId = string.Empty;
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}
		}
		#endregion

		#region StopRecording
		/// <summary>
		/// Stops the recording for a call. 
		/// The call must have been previously started with StartCallRecording
		/// </summary>
		/// <param name="sConnectionId">the call assigned to the user with the corresponding linenumber with no numberformatting</param>
		internal bool StopRecording(string sConnectionId, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiStopCallRecordingArgument(sConnectionId);
			var result = new AsnCtiStopCallRecordingResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiStopCallRecording {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiStopCallRecording(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					return true;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}
		}
		#endregion StopRecording

		#region DropCall
		/// <summary>
		/// Ends a call on the PBX
		/// </summary>
		/// <param name="sConnectionId">the call assigned to the user with the corresponding linenumber with no numberformatting</param>
		internal bool DropCall(string sConnectionId, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiDropCallArgument(sConnectionId);
			var result = new AsnCtiDropCallResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiDropCall {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiDropCall(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion DropCall

		#region CtiMerge
		/// <summary>
		/// Merges two calls.
		/// </summary>
		/// <param name="sConnectionId1">the callid to be merged with callid2 belonging to the same line</param>
		/// <param name="sConnectionId2">the callid to be merged with callid1 belonging to the same line</param>
		internal bool Merge(string sConnectionId1, string sConnectionId2, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiMergeCallsArgument(sConnectionId1, sConnectionId2);
			var result = new AsnCtiMergeCallsResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiMergeCalls {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiMergeCalls(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion CtiMerge

		#region CtiSwapHold
		/// <summary>
		/// Swaps the hold and active state of to calls on a line
		/// </summary>
		/// <param name="sConnectionId">a call id of one of the calls that should be swapped</param>
		internal bool SwapHold(string sConnectionId, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiSwapHoldArgument(sConnectionId);
			var result = new AsnCtiSwapHoldResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiSwapHold {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiSwapHold(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion CtiSwapHold

		#region CompleteCall
		/// <summary>
		/// Completes a busy call if the target (or one of the targets) becomes idle.
		/// </summary>
		/// <param name="sConnectionId">the call assigned to the user with the corresponding linenumber with no numberformatting</param>
		internal bool CompleteCall(string sConnectionId, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiCompleteCallArgument(sConnectionId);
			var result = new AsnCtiCompleteCallResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiCompleteCall {0}", this.m_Client.ToLogString());
			}
			
			long res = m_Connection.protocol.Invoke_asnCtiCompleteCall(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion CompleteCall

		#region Hold
		/// <summary>
		/// Puts a call in hold state
		/// </summary>
		/// <param name="sConnectionId">the call assigned to the user with the corresponding linenumber with no numberformatting</param>
		/// <param name="bswitch">if true, the call is held. if false, the call goes off hold</param>
		internal bool Hold(string sConnectionId, bool bswitch, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiHoldArgument(bswitch, sConnectionId);
			var result = new AsnCtiHoldResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiHold {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiHold(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion Hold

		#region AnswerCall
		/// <summary>
		/// Connect a call
		/// </summary>
		/// <param name="connectionId">the call assigned to the user with the corresponding linenumber with no numberformatting</param>
		internal bool AnswerCall(string connectionId, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiAnswerCallArgument(connectionId);
			var result = new AsnCtiAnswerCallResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiAnswerCall {0}", this.m_Client.ToLogString());
			}
		
			long res = m_Connection.protocol.Invoke_asnCtiAnswerCall(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion AnswerCall

		#region DialDigits
		/// <summary>
		/// Sends digits designated by the digits ptagran if the call is alerting on a phone line.
		/// </summary>
		/// <param name="connectionId">the call assigned to the user with the corresponding linenumber with no numberformatting</param>
		/// <param name="digits">The digits to be dialed</param>
		internal bool DialDigits(string connectionId, string digits, out ErrorInfo error4User)
		{
			error4User = null;

			// The two zero arguments are passed to the protocol exactly as written.
			var param = new AsnCtiDialDigitsArgument(connectionId, 0, 0, digits);
			var result = new AsnCtiDialDigitsResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiDialDigits {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiDialDigits(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}

		#endregion DialDigits

		#region PickupCall
		/// <summary>
		/// Picks up the call targeted by contactId
		/// </summary>
		/// <param name="connectionId">the call id of the telephone user that hosts the targeted call</param>
		/// <param name="sLinePhoneNumber">the user (or device) that handles the incomming call</param>
		/// <param name="contactId">the call id of the caller</param>
		internal bool PickupCall(string connectionId, string sLinePhoneNumber, string contactId, bool formatNumber, out ErrorInfo error4User)
		{
			error4User = null;

			// The format flag is converted to 1 or 0 in the same way as in MakeCall.
			var param = new AsnCtiPickupCallArgument(contactId, connectionId, sLinePhoneNumber, formatNumber == true ? 1 : 0);
			var result = new AsnCtiPickupCallResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiPickupCall {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiPickupCall(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion PickupCall

		#region ForwardCall

		internal bool ForwardCall(string sLinePhoneNumber, string forwardToNumber, out ErrorInfo error4User)
		{
			return ForwardCall(sLinePhoneNumber, forwardToNumber, null, out error4User);
		}

		/// <summary>
		/// Sets the forward on the PBX
		/// </summary>
		/// <param name="sLinePhoneNumber">the user to set a forward on</param>
		/// <param name="forwardToNumber">the destination for the call</param>
		internal bool ForwardCall(string sLinePhoneNumber, string forwardToNumber, long? forwardMode, out ErrorInfo error4User)
		{
			error4User = null;
			var param = new AsnCtiSetForwardArgument(sLinePhoneNumber, forwardToNumber);

			// The ForwardMode optional parameter is sent only when a mode is given. Without a
			// mode, the request carries no optional parameters.
			if(forwardMode.HasValue)
			{
				var forwardToNumberMode = (long)forwardMode;
				var optionalParameters = new OptionalParameters();
				var paramITEx = new OptionalParam("ForwardMode", forwardToNumberMode);
				optionalParameters.Add(paramITEx);
				param.optionalParams = optionalParameters.GetAsnObject();
			}

			var result = new AsnCtiSetForwardResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiSetForward {0}", this.m_Client.ToLogString());
			}
		
			long res = m_Connection.protocol.Invoke_asnCtiSetForward(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion ForwardCall

		#region RemoveForward
		internal bool RemoveForward(string sLinePhoneNumber, out ErrorInfo error4User)
		{
			return RemoveForward(sLinePhoneNumber, null, null, out error4User);
		}

		/// <summary>
		/// Removes the forward on the pbx for a user.
		/// </summary>
		/// <param name="sLinePhoneNumber">the user to remove the forward from</param>
		internal bool RemoveForward(string sLinePhoneNumber, long? forwardMode, string forwardDestination, out ErrorInfo error4User)
		{
			error4User = null;
			var param = new AsnCtiRemoveForwardArgument(sLinePhoneNumber);

			// Each optional parameter is added only when it is given. The optional parameter block
			// is attached only if at least one parameter was added, so the two-argument overload
			// sends none.
			var optionalParameters = new OptionalParameters();
			if (forwardMode.HasValue)
			{
				var forwardToNumberMode = (long)forwardMode;
				var paramExtension = new OptionalParam("ForwardMode", forwardToNumberMode);
				optionalParameters.Add(paramExtension);
			}

			if (forwardDestination != null)
			{
				var paramExtension = new OptionalParam("ForwardDestination", forwardDestination);
				optionalParameters.Add(paramExtension);
			}

			if (optionalParameters.Count > 0)
				param.optionalParams = optionalParameters.GetAsnObject();

			var result = new AsnCtiRemoveForwardResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiRemoveForward {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiRemoveForward(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion RemoveForward

		#region CtiLineSetDoNotDisturb
		/// <summary>
		/// Used to activate or deactivate the DND-state on a line.
		/// </summary>
		/// <param name="sLinePhoneNumber">The linenumber</param>
		/// <param name="bSwitch">True for activation, False for deactivation of DND</param>
		/// <returns></returns>
		internal bool CtiLineSetDoNotDisturb(string sLinePhoneNumber, bool bSwitch, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiLineSetDoNotDisturbArgument(sLinePhoneNumber, bSwitch);
			var result = new AsnCtiLineSetDoNotDisturbResult();
			var error = new AsnCtiLineSetDoNotDisturbError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiLineSetDoNotDisturb {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiLineSetDoNotDisturb(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					// Here the remote error is passed with -1 as its second value and the raw
					// error text. It is logged only at debug level, not as an error.
					error4User = new ErrorInfo(res, -1, error.mValue.ToString(), E_ERRORSOURCE.PROTOCOL_ERROR);
					if (m_Log.IsDebugEnabled)
					{
						m_Log.Debug(error4User.GetError4Log());
					}
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					if (m_Log.IsDebugEnabled)
					{
						m_Log.Debug(error4User.GetError4Log());
					}
					return false;
			}

			return true;
		}
		#endregion CtiLineSetDoNotDisturb

		#region RedirectCall
		/// <summary>
		/// Redirects an incoming call that is offered to a line or devices that are attached to the dialled line
		/// able to accept.  
		/// For example, a line and device that are attached to the dialled line might all be alerting when the call is presented during normal call delivery, 
		/// one of them answers, and the others stop alerting. 
		/// </summary>
		/// <param name="contactId">the call id of the caller</param>
		/// <param name="connectionId">the call id of the telephone user that hosts the targeted call</param>
		/// <param name="redirectToNumber">the redirect destination</param>
		internal bool RedirectCall(string contactId, string connectionId, string redirectToNumber, bool formatNumber, out ErrorInfo error4User)
		{
			error4User = null;

			long asnFormatNumber = 1;   // do format number before sending it to the pbx
			if (formatNumber == false) asnFormatNumber = 0;   // do not format the number

			var param = new AsnCtiRedirectCallArgument(contactId, connectionId, redirectToNumber, asnFormatNumber);
			var result = new AsnCtiRedirectCallResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiRedirectCall {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiRedirectCall(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					return true;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}
		}
		#endregion RedirectCall

		#region StartRecording
		/// <summary>
		/// Starts the recording of a call
		/// </summary>
		/// <param name="sConnectionId">the call that is to be recorded</param>
		internal bool StartRecording(string sConnectionId, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiStartCallRecordingArgument(sConnectionId);
			var result = new AsnCtiStartCallRecordingResult();
			var error = new AsnRequestError();


			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiStartCallRecording {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiStartCallRecording(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion StartRecording

		#region CtiEnumPhoneLines
        /// <summary>
        /// This function retrieves a list of phone lines  
        /// and optionally attaches a monitor on the change notifications from these phone 
        /// lines. The returned list of phones gets updated on the fly once a change on the 
        /// phone lines occurs. To detach the monitor from the phone lines just invoke the 
        /// function CtiLineMonitorStart again with the monitorCrossRefID sent but with the 
        /// action argument set to detachChangeMonitors.
        /// monitorCrossRefID is the cross reference number of the operation CtiLineMonitorStart 
        /// that was first attaching a monitor on telephone lines for the same application. 
        /// Both, the enumerated phone lines as well as the change notifications, are 
        /// dependent on the fParam.
        /// </summary>
        /// <param name="bAttachChangeNotify">attachs a change notification handler to the elements enumerated upon request</param>
        /// <param name="typeofLines">flags for filtering out phone types e.g. only devices</param>
        /// <returns></returns>
		internal List<CtiLineInfo> CtiEnumPhoneLines(bool bAttachChangeNotify, E_PHONELINE_TYPES typeofLines, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiEnumPhoneLinesArgument(
				(int)typeofLines,
				bAttachChangeNotify == true ? 1 : 0);    // attach changes

			var result = new AsnCtiEnumPhoneLinesResult();
			var error = new AsnCtiEnumPhoneLinesError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiEnumPhoneLines {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiEnumPhoneLines(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					{
						var receivedLines = new List<CtiLineInfo>();

						// Every element of the result is converted. If the server returns zero
						// lines, the result is an empty list. Null is returned only on failure.
						for (int i = 0; i < result.seqLines.elements.Length; i++)
						{
							receivedLines.Add(new CtiLineInfo(result.seqLines.elements[i]));
						}

						string sLogMessage = string.Format("{0} Line Infos", result.seqLines.elements.Length);

						m_Log.Info(sLogMessage);
						return receivedLines;
					}

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo(
						res,
						(long)(error).mValue,
						((E_PHONELINEERROR)error.mValue).ToString(),
						E_ERRORSOURCE.PROTOCOL_ERROR);

					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					// Callers have to check for null. An empty list means success with no lines.
					return null;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return null;
			}
		}
		#endregion

		#region CtiLineMonitorStart

		/// <summary>
		/// Compares the given number against the line number keys. Lines whose monitor start failed
		/// are never in the dictionary.
		/// </summary>
		private bool IsLineAlreadyMonitored(string sLinePhoneNumber)
		{
			bool found=false;

			lock (((ICollection)m_MonitoredCrossRefIDs).SyncRoot)
			{
				foreach (KeyValuePair<string, string> monitoredCrossRefId in m_MonitoredCrossRefIDs)
				{
					if (sLinePhoneNumber == monitoredCrossRefId.Key)
					{
						found = true;
						break;
					}
				}
			}
			
			//the monitor entry is only available if the attachmonitor method was called and got a valid answer!
			return found;
		}

		/// <summary>
		/// Returns null when the line has no monitor. Callers treat both null and whitespace as
		/// "not monitored".
		/// </summary>
		private string GetMonitoredCrossRefId(string sLinePhoneNumber)
		{
			lock (((ICollection)m_MonitoredCrossRefIDs).SyncRoot)
			{
				if (m_MonitoredCrossRefIDs.ContainsKey(sLinePhoneNumber))
					return m_MonitoredCrossRefIDs[sLinePhoneNumber];
			}
			return null;
		}

		/// <summary>
		/// This function attaches a monitor on the change notifications from a phone line designated by
		/// the linePhoneNumber. The notifications that are sent through the Asynchronous Event protocol
		/// depend on the CTI-Server event mask. To detach the monitor from the phone line just invoke
		/// the function CtiLineMonitorStart with the monitorCrossRefID sent in the result of this function
		/// for the phone line, but with the action argument set to detachChangeMonitors. When the
		/// service provider synchronization is lost, this is an indication that the service provider might
		/// be shutting down and the client should reinitialize. If the service provider shuts down or the
		/// network connection is lost, the monitors are removed automatically. The monitorCrossRefID
		/// argument designates an arbitrarily chosen number that will identify all notifications 
		/// from the CTI services regarding the phone line.
		/// </summary>
		/// <param name="sLinePhoneNumber"></param>
		/// <returns></returns>
		internal bool CtiLineMonitorStart(string sLinePhoneNumber, out string sMonitorCrossRefId, out ErrorInfo error4User)
		{
			// The lock is held across the whole remote call, so two concurrent starts for the same
			// line cannot both reach the server and both try to add the same key.
			// GetMonitoredCrossRefId takes the same lock again; this works because Monitor locks
			// are re-entrant on the same thread.
			lock (((ICollection)m_MonitoredCrossRefIDs).SyncRoot)
			{
				error4User = null;
				// If this line already has a stored cross reference ID, it is returned as it is
				// and no second monitor is requested. A null or whitespace value means the line is
				// not monitored yet.
				sMonitorCrossRefId = GetMonitoredCrossRefId(sLinePhoneNumber);

				//true: do nothing ... monitor already attached ... and there is already an monitorCrossRefId!
				if (!String.IsNullOrWhiteSpace(sMonitorCrossRefId))
				{
					return true;
				}
				var param = new AsnCtiLineMonitorStartArgument(sLinePhoneNumber);
				var result = new AsnCtiLineMonitorStartResult();
				var error = new AsnCtiLineMonitorStartError();

				if (m_Log.IsDebugEnabled)
				{
					m_Log.Debug("asn1Call Invoke_asnCtiLineMonitorStart {0}", this.m_Client.ToLogString());
				}

				long res = m_Connection.protocol.Invoke_asnCtiLineMonitorStart(param, result, error, -1);

				switch ((E_PROTOCOLERROR)res)
				{
					case E_PROTOCOLERROR.PROT_NOT_ERROR:
						sMonitorCrossRefId = result.u8sMonitorCrossRefID.Asn1ToString();
						// The dictionary is keyed by line phone number, and its value is the cross
						// reference ID from the server. Lines are recorded only after the server
						// has answered successfully, so a failed start leaves nothing behind. Add
						// would throw on a duplicate key, but the early return above rules that
						// out while the lock is held.
						m_MonitoredCrossRefIDs.Add(sLinePhoneNumber, sMonitorCrossRefId);
						string logMessage = string.Format("start Monitor [{0}] MonitorCrossRefID, für Line [{1}]",
																						 sMonitorCrossRefId,
																						 sLinePhoneNumber);
						m_Log.Info(logMessage);
						return true;

					case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
						error4User = new ErrorInfo(
							res,
							(long)(error).mValue,
							((E_PHONELINEERROR)error.mValue).ToString(),
							E_ERRORSOURCE.PROTOCOL_ERROR);

						m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
						return false;

					default:
						error4User = new ErrorInfo(
							res,
							res,
							"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
							E_ERRORSOURCE.PROTOCOL_ERROR);
						m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
						return false;
				}
			}
		}
		#endregion CtiLineMonitorStart

		#region CtiLineMonitorStop
		/// <summary>
		/// This function detaches the monitor that was attached with CtiLineMonitorStart
		/// from the phone line designated by the linePhoneNumber.
		/// If no monitor is attached to the line, nothing is done.
		/// </summary>
		/// <param name="sLinePhoneNumber">the line, for which the Monitor should stop</param>
		internal bool CtiLineMonitorStop(string sLinePhoneNumber, out ErrorInfo error4User)
		{
			// Same lock as in start, so the lookup, the remote stop and the removal happen as one
			// step with respect to other callers.
			lock (((ICollection)m_MonitoredCrossRefIDs).SyncRoot)
			{
				error4User = null;
				var monitorCrossRefId = GetMonitoredCrossRefId(sLinePhoneNumber);

				// A line that has no monitor is reported as success without contacting the server.
				if (string.IsNullOrWhiteSpace(monitorCrossRefId))
				{
					return true;
				}

				var param = new AsnCtiLineMonitorStopArgument(monitorCrossRefId);
				var result = new AsnCtiLineMonitorStopResult();
				var error = new AsnCtiLineMonitorStopError();

				if (m_Log.IsDebugEnabled)
				{
					m_Log.Debug("asn1Call Invoke_asnCtiLineMonitorStop {0}", this.m_Client.ToLogString());
				}

				long res = m_Connection.protocol.Invoke_asnCtiLineMonitorStop(param, result, error, -1);

				switch ((E_PROTOCOLERROR)res)
				{
					case E_PROTOCOLERROR.PROT_NOT_ERROR:
						// The entry is removed only when the server confirms the stop. If the stop
						// fails, the line stays recorded as monitored, and a later stop will try
						// again.
						m_MonitoredCrossRefIDs.Remove(sLinePhoneNumber);
						string logMessage = string.Format("stop Monitor [{0}] MonitorCrossRefID, für Line [{1}]",
																						 monitorCrossRefId,
																						 sLinePhoneNumber);
						m_Log.Info(logMessage);
						return true;

					case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
						error4User = new ErrorInfo(
							res,
							(long)(error).mValue,
							((E_PHONELINEERROR)error.mValue).ToString(),
							E_ERRORSOURCE.PROTOCOL_ERROR);

						m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
						return false;

					default:
						error4User = new ErrorInfo(
							res,
							res,
							"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
							E_ERRORSOURCE.PROTOCOL_ERROR);
						m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
						return false;
				}
			}
		}
		#endregion CtiLineMonitorStop

		#region CtiSetupConference
		/// <summary>
		/// Parties in one connection enter the setup conference state after having issued this request. 
		/// With this request the setup conference state is finished and a new call is established between 
		/// the parties of the connection indicated.Conference attributes may be changed by means of CtiSetConferenceAttributes.
		/// </summary>
		/// <param name="sConnectionId">the call that is to be brought in setupconferencestate</param>
		/// <param name="toNumber">the called/target number to establish the second call</param>
		/// <param name="formatNumber">if true the PBX does number formatting</param>
		internal bool CtiSetupConference(string sConnectionId, string toNumber, bool formatNumber, out ErrorInfo error4User)
		{
			error4User = null;

			long asnFormatNumber = 1;   // do format number before sending it to the pbx
			if (formatNumber == false) asnFormatNumber = 0;   // do not format the number

			var param = new AsnCtiSetupConferenceArgument(sConnectionId, toNumber, asnFormatNumber);
			var result = new AsnCtiSetupConferenceResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiSetupConference {0}", this.m_Client.ToLogString());
			}
			
			long res = m_Connection.protocol.Invoke_asnCtiSetupConference(param, result, error, -1);

			// The switch runs on the raw long value instead of the enum, but it maps the results
			// the same way as the other requests. Failures are logged only at debug level.
			switch (res)
			{
				case (long)E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case (long)E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo(E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR, error);
					if (m_Log.IsDebugEnabled)
					{
						m_Log.Debug(error4User.GetError4Log());
					}
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					if (m_Log.IsDebugEnabled)
					{
						m_Log.Debug(error4User.GetError4Log());
					}
					return false;
			}

			return true;
		}
		#endregion CtiSetupConference

		#region CtiConference
		/// <summary>
		/// Establishes a connection between parties in two existing connections. A third connection is released.
		/// Conference attributes are required.
		/// </summary>
		/// <param name="sConnectionId1">the first call, a conference should be established with</param>
		/// <param name="sConnectionId2">the second call, a conference should be established with</param>
		internal bool CtiConference(string sConnectionId1, string sConnectionId2, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiConferenceArgument(sConnectionId1, sConnectionId2);
			var result = new AsnCtiConferenceResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiConference {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiConference(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion CtiConference

		#region CtiSnapshotPhoneLine
		/// <summary>
		/// Returns the current status of a monitored line.
		/// This is e.g. necessary, need when a CTI-Client reconnectsto a CTI-Server
		/// without "seeing" all call events.
		/// </summary>
		/// <param name="lineSnapshot">container that will hold the snapshot</param>
		/// <param name="sLinePhoneNumber">the telephone number of the user</param>
		internal bool CtiSnapshotPhoneLine(string sLinePhoneNumber, out CtiPhoneLineSnapshot lineSnapshot, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnCtiSnapshotPhoneLineArgument(sLinePhoneNumber);
			var result = new AsnCtiSnapshotPhoneLineResult();
			var error = new AsnCtiSnapshotPhoneLineError();
			// The snapshot is set to null first, so it stays null on every failure path.
			lineSnapshot = null;

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiSnapshotPhoneLine {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiSnapshotPhoneLine(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					lineSnapshot = new CtiPhoneLineSnapshot(result);
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo(
						res,
						(long)(error).mValue,
						((E_PHONELINEERROR)error.mValue).ToString(),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion CtiSnapshotPhoneLine

		#region CtiSetRemoteOffice
		internal bool CtiSetRemoteOffice(string sLinePhoneNumber, bool bEnable, string sDestinationNumber, out ErrorInfo error4User)
		{
			error4User = null;

			// Enabled maps to 1 and disabled to 0. The first field of the remote office state is
			// sent as an empty string.
			long intEnable = 0;
			if (bEnable)
				intEnable = 1;

			var remoteOfficeState = new AsnRemoteOfficeState("", intEnable, sDestinationNumber);
			var param = new AsnCtiLineSetRemoteOfficeArgument(sLinePhoneNumber, remoteOfficeState);
			var result = new AsnCtiLineSetRemoteOfficeResult();
			var error = new AsnCtiLineSetRemoteOfficeError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnCtiLineSetRemoteOffice {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnCtiLineSetRemoteOffice(param, result, error, -1);

			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo(
						res,
						(long)(error).mValue,
						((E_PHONELINEERROR)error.mValue).ToString(),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return false;
			}

			return true;
		}
		#endregion CtiSetRemoteOffice

		#region GetLocationInformation
		internal LocationInformation GetLocationInformation(string locationID, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnGetLocationInformationArgument(locationID);
			var result = new AsnGetLocationInformationResult();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnGetLocationInformation {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnGetLocationInformation(param, result, error, -1);

			// Set only on success. Both failure paths return null first.
			UCServerConnector.Model.LocationInformation temp;
			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					temp = new LocationInformation(result);
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return null;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return null;
			}

			return temp;
		}
		#endregion GetLocationInformation
		
		#region GetLocationInformation2
		internal LocationInformation2 GetLocationInformation2(string locationID, out ErrorInfo error4User)
		{
			error4User = null;

			var param = new AsnGetLocationInformationArgument(locationID);
			var result = new AsnGetLocationInformation2Result();
			var error = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnGetLocationInformation2 {0}", this.m_Client.ToLogString());
			}

			long res = m_Connection.protocol.Invoke_asnGetLocationInformation2(param, result, error, -1);

			LocationInformation2 temp;
			switch ((E_PROTOCOLERROR)res)
			{
				case E_PROTOCOLERROR.PROT_NOT_ERROR:
					// Only the location data part of the result is kept.
					temp = new LocationInformation2(result.asnLocationData);
					break;

				case E_PROTOCOLERROR.PROT_PROC_REMOTE_ERROR:
					error4User = new ErrorInfo((E_PROTOCOLERROR)res, error);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return null;

				default:
					error4User = new ErrorInfo(
						res,
						res,
						"ROSE_Error: " + SnaccROSEBase.GetErrorString(res),
						E_ERRORSOURCE.PROTOCOL_ERROR);
					m_Log.Error("{0} {1}", error4User.GetError4Log(), this.m_Client.ToLogString());
					return null;
			}

			return temp;
		}
		#endregion GetLocationInformation2

		#endregion ASN1 interface

		#endregion METHODS

		#endregion LineController class
	}
}
