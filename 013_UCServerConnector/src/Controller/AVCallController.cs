using System;
using System.Collections.Generic;
using Jallavik.Shared.Common;
using NLog;
using UCServerConnector.Model;

namespace UCServerConnector.Controller
{
    /// <summary>
    /// Controller for AV related methods and events.
    /// </summary>
    internal class AVCallController : ControllerBase
    {
        /// <summary>
        /// Delegates the event handler for the STUN and TURN configuration changes.
        /// </summary>
        /// <param name="o">Sender.</param>
        /// <param name="e">Specific data for the STUN and TURN event.</param>
        internal delegate void STUNandTURNConfigChangedEvent(object o, UCServerConnector.EventingArgs.STUNandTURNDataEventArgs e);
        /// <summary>
        /// Delegates the event handler for AV call state changes.
        /// </summary>
        /// <param name="o">Sender.</param>
        /// <param name="e">Specific data for the AV call event.</param>
        internal delegate void AVCallChangedEvent(object o, AVCallEventArgs e);

        /// <summary>
        /// Logger
        /// </summary>
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Event handler for STUN and TURN config changes.
        /// </summary>
        internal event STUNandTURNConfigChangedEvent STUNandTURNConfigChanged;
        /// <summary>
        /// Event handler for AV call state changes.
        /// </summary>
        internal event AVCallChangedEvent AVCallChanged;

        /// <summary>
        /// STUN and TURN configuration.
        /// </summary>
        private List<STUNandTURNData> m_ConfigListForStunAndTurn;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="client">Parent.</param>
        internal AVCallController(Client client)
            : base(client)
        {
            // The cache starts empty rather than null, so GetSTUNandTURNConfig can be called
            // before any server update.
            m_ConfigListForStunAndTurn = new List<STUNandTURNData>();
            // Subscribing in the constructor means the controller receives protocol events as soon
            // as it exists. CleanUp must remove the same seven handlers, or the connection would
            // keep this instance alive and keep invoking it.
            GetEvents();
        }

        /// <summary>
        /// Register to all possible AV related events.
        /// </summary>
        private void GetEvents()
        {
            m_Log.Trace("Subscribe to Events: STUNandTURNConfigChanged/AVAlert/AVCallMessage/AVCallStateChanged/AVCallStateChanged/AVConnect/AVDropCall/AVNewCall");

            m_Client._Connection.protocol.STUNandTURNConfigChanged += protocol_STUNandTURNConfigChanged;

            m_Client._Connection.protocol.AVAlert += protocol_AVAlert;
            m_Client._Connection.protocol.AVCallMessage += protocol_AVCallMessage;
            m_Client._Connection.protocol.AVCallStateChanged += protocol_AVCallStateChanged;
            m_Client._Connection.protocol.AVConnect += protocol_AVConnect;
            m_Client._Connection.protocol.AVDropCall += protocol_AVDropCall;
            m_Client._Connection.protocol.AVNewCall += protocol_AVNewCall;
        }

        protected internal override void CleanUp()
        {
            m_Client._Connection.protocol.AVAlert -= protocol_AVAlert;
            m_Client._Connection.protocol.AVCallMessage -= protocol_AVCallMessage;
            m_Client._Connection.protocol.AVCallStateChanged -= protocol_AVCallStateChanged;
            m_Client._Connection.protocol.AVConnect -= protocol_AVConnect;
            m_Client._Connection.protocol.AVDropCall -= protocol_AVDropCall;
            m_Client._Connection.protocol.AVNewCall -= protocol_AVNewCall;
            m_Client._Connection.protocol.STUNandTURNConfigChanged -= protocol_STUNandTURNConfigChanged;

            // Handlers are removed before the base cleanup runs. This keeps incoming protocol
            // events from reaching this controller once the base part is torn down.
            base.CleanUp();
        }

        /// <summary>
        /// The AV call state has changed.
        /// </summary>
        /// <param name="e">Specific data for AV call state changed event.</param>
        private void OnAVConversationChangedEvent(AVCallEventArgs e)
        {
            // When no one has subscribed, the event is still kept in the event store, but nothing
            // else happens.
            if (AVCallChanged != null)
            {
                AVCallChanged(this, e);
            }
        }

        /// <summary>
        /// The server has changed the STUN and TURN configuration.
        /// </summary>
        /// <param name="e">Specific data for the STUN and TURN config changed.</param>
        private void OnSTUNandTURNConfigChanged(UCServerConnector.EventingArgs.STUNandTURNDataEventArgs e)
        {
            if (STUNandTURNConfigChanged != null)
            {
                STUNandTURNConfigChanged(this, e);
            }
        }

        /// <summary>
        /// Server has received a new AV call request.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="asnArgument">Server argument.</param>
        private void protocol_AVNewCall(object sender, ENetASNLibV4.AsnAVNewCallArgument asnArgument)
        {
            AVNewCallArgument avNewCallArgument = new AVNewCallArgument(asnArgument);
            AVCallEventArgs avLocalArgumentNotification = new AVCallEventArgs(E_AV_EVENTTYPE.AV_NEWCALL, avNewCallArgument);

            // The Debug calls are guarded so the format string and the ToLogString call are only
            // evaluated when debug logging is on.
            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call protocol_AVNewCall Event [Id={0}] {1}", avNewCallArgument.CallAndConnectionId, m_Client.ToLogString()));

            // The event is stored in the client's event store before subscribers are told.
            // Handlers that read the store from inside AVCallChanged will therefore already find
            // it. These AV events are stored without checking _bStoreEvents, unlike the STUN/TURN
            // update.
            m_Client.AddEvent(null, avLocalArgumentNotification, E_UCEVENTSTORE_ARG_TYPE.AVConversationEventArgs);
            OnAVConversationChangedEvent(avLocalArgumentNotification);
        }

        /// <summary>
        /// Server has received a drop AV call request.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="asnArgument">Server argument.</param>
        private void protocol_AVDropCall(object sender, ENetASNLibV4.AsnAVDropCallArgument asnArgument)
        {
            AVDropCallArgument avNewCallArgument = new AVDropCallArgument(asnArgument);
            AVCallEventArgs avLocalArgumentNotification = new AVCallEventArgs(E_AV_EVENTTYPE.AV_DROPCALL, avNewCallArgument);

            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call protocol_AVDropCall Event [{0}] {1}", avNewCallArgument.dropTarget, m_Client.ToLogString()));

            m_Client.AddEvent(null, avLocalArgumentNotification, E_UCEVENTSTORE_ARG_TYPE.AVConversationEventArgs);
            OnAVConversationChangedEvent(avLocalArgumentNotification);
        }

        /// <summary>
        /// Counterpart has accepted AV call setup.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="asnArgument">Server argument.</param>
        private void protocol_AVConnect(object sender, ENetASNLibV4.AsnAVConnectArgument asnArgument)
        {
            AVConnectArgument avConnectArgument = new AVConnectArgument(asnArgument);
            AVCallEventArgs avLocalArgumentNotification = new AVCallEventArgs(E_AV_EVENTTYPE.AV_CONNECT, avConnectArgument);

            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call protocol_AVConnect Event [Id={0}] {1}", avConnectArgument.sCallId, m_Client.ToLogString()));

            // Only the connect notification carries a contact, and it is a clone of the own
            // contact taken at this moment. Later changes to the live contact therefore do not
            // alter what the event store holds for this event.
            Contact contactCopy = (Contact)m_Client._MyContactController._Contact.Clone();
            m_Client.AddEvent(contactCopy, avLocalArgumentNotification, E_UCEVENTSTORE_ARG_TYPE.AVConversationEventArgs);
            OnAVConversationChangedEvent(avLocalArgumentNotification);
        }

        /// <summary>
        /// Counterpart has changed there AV call state e.g. put on hold.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="asnArgument">Server argument.</param>
        private void protocol_AVCallStateChanged(object sender, ENetASNLibV4.AsnAVCallStateChangedArgument asnArgument)
        {
            AVCallStateChangedArgument avConnectArgument = new AVCallStateChangedArgument(asnArgument);
            AVCallEventArgs avLocalArgumentNotification = new AVCallEventArgs(E_AV_EVENTTYPE.AV_CALLSTATECHANGED, avConnectArgument);

            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call protocol_AVCallStateChanged Event [Id={0}] {1}", avConnectArgument.sCallId, m_Client.ToLogString()));

            m_Client.AddEvent(null, avLocalArgumentNotification, E_UCEVENTSTORE_ARG_TYPE.AVConversationEventArgs);
            OnAVConversationChangedEvent(avLocalArgumentNotification);
        }

        /// <summary>
        /// A asynchronous AV call message has been received. e.g. Video display not visible
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="asnArgument">Server argument.</param>
        private void protocol_AVCallMessage(object sender, ENetASNLibV4.AsnAVCallMessageArgument asnArgument)
        {
            AVCallMessageArgument avCallMessageArgument = new AVCallMessageArgument(asnArgument);
            AVCallEventArgs avLocalArgumentNotification = new AVCallEventArgs(E_AV_EVENTTYPE.AV_CALLMESSAGE, avCallMessageArgument);

            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call protocol_AVCallMessage Event [Id={0}] {1}", avCallMessageArgument.sCallId, m_Client.ToLogString()));

            m_Client.AddEvent(null, avLocalArgumentNotification, E_UCEVENTSTORE_ARG_TYPE.AVConversationEventArgs);
            OnAVConversationChangedEvent(avLocalArgumentNotification);
        }

        /// <summary>
        /// Server has received a request to send an instant message to the counterpart
        /// that he has received the AV call but has not yet responded to it.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="asnArgument">Server argument.</param>
        private void protocol_AVAlert(object sender, ENetASNLibV4.AsnAVAlertArgument asnArgument)
        {
            AVAlertArgument avAlertArgument = new AVAlertArgument(asnArgument);
            AVCallEventArgs avLocalArgumentNotification = new AVCallEventArgs(E_AV_EVENTTYPE.AV_ALERT, avAlertArgument);

            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call protocol_AVAlert Event [Id={0}] {1}", avAlertArgument.sCallId, m_Client.ToLogString()));
            
            m_Client.AddEvent(null, avLocalArgumentNotification, E_UCEVENTSTORE_ARG_TYPE.AVConversationEventArgs);
            OnAVConversationChangedEvent(avLocalArgumentNotification);
        }

        /// <summary>
        /// Server has changed the STUN and TURN configuration.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="asnArgument">Server argument.</param>
        private void protocol_STUNandTURNConfigChanged(object sender, ENetASNLibV4.AsnSTUNandTURNConfigChangedArgument asnArgument)
        {
            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call protocol_STUNandTURNConfigChanged Event " + m_Client.ToLogString());

            // An update that has no list, or a list with no elements array, is ignored as a whole.
            // The cached configuration stays as it was, and no event is stored or raised. An empty
            // elements array is different: it gets past this check and replaces the cache with an
            // empty list.
            if (asnArgument.listConfigSTUNandTURN == null ||
                asnArgument.listConfigSTUNandTURN.elements == null)
            {
                return;
            }

            // The new list is built completely before it is published. Readers of the cache
            // therefore never see a partly filled list.
            List<STUNandTURNData> configListForStunAndTurn = new List<STUNandTURNData>();

            int nConfigCount = asnArgument.listConfigSTUNandTURN.elements.Length;
            for (int i = 0; i < nConfigCount; ++i)
            {
                STUNandTURNData asnStunAndTurn = new STUNandTURNData(asnArgument.listConfigSTUNandTURN.elements[i]);
                configListForStunAndTurn.Add(asnStunAndTurn);
            }
            // Swapping in a freshly built list, rather than clearing and refilling the cached one,
            // means a list already handed out by GetSTUNandTURNConfig is never modified
            // afterwards. Callers keep whatever snapshot they fetched, and only a new call sees
            // the update.
            m_ConfigListForStunAndTurn = configListForStunAndTurn;

            // The optional parameters travel alongside the list in the same event args that are
            // stored and raised.
            OptionalParameters asnOptionalParameters = new OptionalParameters(asnArgument.optionalParams);
            UCServerConnector.EventingArgs.STUNandTURNDataEventArgs eventArgsNotification = new UCServerConnector.EventingArgs.STUNandTURNDataEventArgs(configListForStunAndTurn, asnOptionalParameters);

            // The STUN/TURN update goes into the event store only when _bStoreEvents is set.
            // Subscribers are notified either way.
            if (m_Client._bStoreEvents)
                m_Client.AddEvent(null, eventArgsNotification, E_UCEVENTSTORE_ARG_TYPE.AVStunAndTurnEventArgs);
        
            OnSTUNandTURNConfigChanged(eventArgsNotification);
        }

        /// <summary>
        /// Get the STUN and TURN configuration.
        /// This is done through an ROSE call, further updates are pushed through the
        /// STUNandTURNConfigChanged event.
        /// </summary>
        /// <param name="error4User">Error information for ROSE calls.</param>
        /// <returns>True if the server has received the request.</returns>
        internal bool AskServerForSTUNandTURNConfig(out ErrorInfo error4User)
        {
            error4User = null;
            ENetASNLibV4.AsnRequestSTUNandTURNArgument asnArgument = new ENetASNLibV4.AsnRequestSTUNandTURNArgument();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Event_asnRequestSTUNandTURN " + m_Client.ToLogString());

            // This only sends the request. A true result means the server accepted it, not that a
            // configuration has arrived. The data comes back later through
            // protocol_STUNandTURNConfigChanged, which fills the cache.
            long nResult = m_Client._Connection.protocol.Event_asnRequestSTUNandTURN(asnArgument);
            E_PROTOCOLERROR err = (E_PROTOCOLERROR)nResult;
            if (err == E_PROTOCOLERROR.PROTOCOL_ERROR_NO_ERROR)
            {
                return true;
            }
            else
            {
                // Every failure path builds error4User before logging it, so a false return always
                // comes with a non-null error. A true return always comes with null.
                error4User = new ErrorInfo(nResult, nResult, ("ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(nResult)), E_ERRORSOURCE.ERRSRC_SERVER);
                m_Log.Error(string.Format("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString()));
                return false;
            }
        }

        /// <summary>
        /// Get the current STUN and TURN configuration.
        /// </summary>
        /// <returns>The STUN and TURN configuration.</returns>
        internal List<STUNandTURNData> GetSTUNandTURNConfig()
        {
            // This returns the cached list itself, not a copy. It stays empty until the first
            // pushed update arrives, and it is never null because the constructor creates it.
            return m_ConfigListForStunAndTurn;
        }

        /// <summary>
        /// Create a new AV call.
        /// </summary>
        /// <param name="makeCallArgument">AV call details.</param>
        /// <param name="callAndConnectionId">Call id.</param>
        /// <param name="error4User">Error information for ROSE calls.</param>
        /// <returns>True if the server has received the request.</returns>
        internal bool AVMakeCall(AVMakeCallArgument makeCallArgument, ref AVCallAndConnectionId callAndConnectionId, out ErrorInfo error4User)
        {
            ENetASNLibV4.AsnAVMakeCallArgument asnAVMakeCallArgument = makeCallArgument.GetAsnObject();
            ENetASNLibV4.AsnAVMakeCallResult asnAVMakeCallResult = new ENetASNLibV4.AsnAVMakeCallResult();
            ENetASNLibV4.AsnAVMakeCallError asnAVMakeCallError = new ENetASNLibV4.AsnAVMakeCallError();
            error4User = null;

            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call Invoke_asnAVMakeCall [{0}->{1}] [Typ={2}] [EndpointId={3}] {4}", makeCallArgument.sUriFrom, makeCallArgument.sUriTo, makeCallArgument.eCallType.ToUpperTrimmedString(), makeCallArgument.sLogEndpointId, m_Client.ToLogString()));
            // This is a blocking invoke that fills asnAVMakeCallResult or asnAVMakeCallError in
            // place. That is why both objects are created before the call. The last argument is
            // passed as -1.
            long nResult = m_Connection.protocol.Invoke_asnAVMakeCall(asnAVMakeCallArgument, asnAVMakeCallResult, asnAVMakeCallError, -1);
            E_PROTOCOLERROR err = (E_PROTOCOLERROR)nResult;

            if (err == E_PROTOCOLERROR.PROTOCOL_ERROR_NO_ERROR)
            {
                // callAndConnectionId is replaced only on success. On any failure the caller's ref
                // value is left as it was passed in.
                callAndConnectionId = new UCServerConnector.Model.AVCallAndConnectionId(asnAVMakeCallResult.callAndConnectionID);
                m_Log.Info(string.Format("CreateAVCall succeeded [CallId={0}] [Endpoint={1}] {2}", callAndConnectionId.sCallId, callAndConnectionId.sEndpointId, m_Client.ToLogString()));
                return true;
            }
            else if (err == E_PROTOCOLERROR.PROTOCOL_ERROR_CALLSETUP_FAILED)
            {
                if (asnAVMakeCallError.errorDetail != null)
                {
                    // The error detail arrives as an ASN.1 enumerated value. Its numeric value is
                    // rewrapped as an Asn1Integer so that ErrorInfo receives the same type as in
                    // the fallback branch below.
                    error4User = new ErrorInfo(nResult, new Com.Garlabex.Asn1.Runtime.Asn1Integer((long)((Com.Garlabex.Asn1.Runtime.Asn1Enumerated)asnAVMakeCallError.errorDetail).mValue), asnAVMakeCallError.u8sErrorString);
                }
                else
                {
                    // When the server reports a call-setup failure without a detail, 999 is used
                    // as the detail code. The server's error string is still passed through.
                    error4User = new ErrorInfo(nResult, new Com.Garlabex.Asn1.Runtime.Asn1Integer(999L), asnAVMakeCallError.u8sErrorString);
                }
                m_Log.Error(string.Format("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString()));
                return false;
            }
            else
            {
                error4User = new ErrorInfo(nResult, nResult, ("ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(nResult)), E_ERRORSOURCE.ERRSRC_SERVER);
                m_Log.Error(string.Format("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString()));
                return false;
            }
        }

        /// <summary>
        /// Server should send an alert to the counterpart.
        /// </summary>
        /// <param name="alertArgument">Instant message.</param>
        /// <param name="error4User">Error information for ROSE calls.</param>
        /// <returns>True if the server has received the request.</returns>
        internal bool RaiseAVAlertEvent(AVAlertArgument alertArgument, out ErrorInfo error4User)
        {
            ENetASNLibV4.AsnAVAlertArgument asnArgument = alertArgument.GetAsnObject();
            error4User = null;

            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call Event_asnAVAlert [Id={0}] [UriTo={1}] {2}", alertArgument.sCallId, alertArgument.sUriTo, m_Client.ToLogString()));

            // Events are sent without a result or error object. Only the numeric protocol result
            // tells success from failure.
            long nResult = m_Connection.protocol.Event_asnAVAlert(asnArgument);
            E_PROTOCOLERROR err = (E_PROTOCOLERROR)nResult;
            if (err == E_PROTOCOLERROR.PROTOCOL_ERROR_NO_ERROR)
            {
                return true;
            }
            else
            {
                error4User = new ErrorInfo(nResult, nResult, ("ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(nResult)), E_ERRORSOURCE.ERRSRC_SERVER);
                m_Log.Error(string.Format("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString()));
                return false;
            }
        }

        /// <summary>
        /// Server should send an AV call message to the counterpart.
        /// </summary>
        /// <param name="messageArgument">AV call message.</param>
        /// <param name="error4User">Error information for ROSE calls.</param>
        /// <returns>True if the server has received the request.</returns>
        internal bool RaiseAVCallMessageEvent(AVCallMessageArgument messageArgument, out ErrorInfo error4User)
        {
            ENetASNLibV4.AsnAVCallMessageArgument asnArgument = messageArgument.GetAsnObject();
            error4User = null;

            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call Event_asnAVCallMessage [UriTo={0}] [Type={1}] {2}", messageArgument.sUriTo, messageArgument.eMessageType.ToUpperTrimmedString(), m_Client.ToLogString()));
            long nResult = m_Connection.protocol.Event_asnAVCallMessage(asnArgument);
            E_PROTOCOLERROR err = (E_PROTOCOLERROR)nResult;
            if (err == E_PROTOCOLERROR.PROTOCOL_ERROR_NO_ERROR)
            {
                return true;
            }
            else
            {
                error4User = new ErrorInfo(nResult, nResult, ("ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(nResult)), E_ERRORSOURCE.ERRSRC_SERVER);
                m_Log.Error(string.Format("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString()));
                return false;
            }
        }

        /// <summary>
        /// Server should send an AV call state changed request to the counterpart.
        /// </summary>
        /// <param name="stateChangedArgument">AV call state changed message.</param>
        /// <param name="error4User">Error information for ROSE calls.</param>
        /// <returns>True if the server has received the request.</returns>
        internal bool RaiseAVCallStateChangedEvent(AVCallStateChangedArgument stateChangedArgument, out ErrorInfo error4User)
        {
            ENetASNLibV4.AsnAVCallStateChangedArgument asnArgument = stateChangedArgument.GetAsnObject();
            error4User = null;

            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call Event_asnAVCallStateChanged [Id={0}] [State={1}] {2}", stateChangedArgument.sCallId, stateChangedArgument.eCallState.ToUpperTrimmedString(), m_Client.ToLogString()));

            long nResult = m_Connection.protocol.Event_asnAVCallStateChanged(asnArgument);
            E_PROTOCOLERROR err = (E_PROTOCOLERROR)nResult;
            if (err == E_PROTOCOLERROR.PROTOCOL_ERROR_NO_ERROR)
            {
                return true;
            }
            else
            {
                error4User = new ErrorInfo(nResult, nResult, ("ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(nResult)), E_ERRORSOURCE.ERRSRC_SERVER);
                m_Log.Error(string.Format("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString()));
                return false;
            }
        }

        /// <summary>
        /// Server should accept the AV call request and provide media session information
        /// to the counterpart. Media session is established.
        /// </summary>
        /// <param name="connectArgument">AV connect message.</param>
        /// <param name="error4User">Error information for ROSE calls.</param>
        /// <returns>True if the server has received the request.</returns>
        internal bool RaiseAVConnectEvent(AVConnectArgument connectArgument, out ErrorInfo error4User)
        {
            ENetASNLibV4.AsnAVConnectArgument asnArgument = connectArgument.GetAsnObject();
            error4User = null;

            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call Event_asnAVConnect [Id={0}] [Type={1}] {2}", connectArgument.sCallId, connectArgument.eCallType.ToUpperTrimmedString(), m_Client.ToLogString()));

            long nResult = m_Connection.protocol.Event_asnAVConnect(asnArgument);
            E_PROTOCOLERROR err = (E_PROTOCOLERROR)nResult;
            if (err == E_PROTOCOLERROR.PROTOCOL_ERROR_NO_ERROR)
            {
                return true;
            }
            else
            {
                error4User = new ErrorInfo(nResult, nResult, ("ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(nResult)), E_ERRORSOURCE.ERRSRC_SERVER);
                m_Log.Error(string.Format("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString()));
                return false;
            }
        }

        /// <summary>
        /// Server should end the current AV call on the specified endpoint.
        /// </summary>
        /// <param name="dropCallArgument">AV drop call message.</param>
        /// <param name="error4User">Error information for ROSE calls.</param>
        /// <returns>True if the server has received the request.</returns>
        internal bool RaiseAVDropCallEvent(AVDropCallArgument dropCallArgument, out ErrorInfo error4User)
        {
            ENetASNLibV4.AsnAVDropCallArgument asnArgument = dropCallArgument.GetAsnObject();
            error4User = null;

            if (m_Log.IsDebugEnabled)
                m_Log.Debug(string.Format("asn1Call Event_asnAVDropCall {0} [Cause={1}] {2}", dropCallArgument.dropTarget.ToLogString(), dropCallArgument.eDropReason.ToUpperTrimmedString(), m_Client.ToLogString()));
            long nResult = m_Connection.protocol.Event_asnAVDropCall(asnArgument);
            E_PROTOCOLERROR err = (E_PROTOCOLERROR)nResult;
            if (err == E_PROTOCOLERROR.PROTOCOL_ERROR_NO_ERROR)
            {
                return true;
            }
            else
            {
                error4User = new ErrorInfo(nResult, nResult, ("ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(nResult)), E_ERRORSOURCE.ERRSRC_SERVER);
                m_Log.Error(string.Format("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString()));
                return false;
            }
        }
    }
}
