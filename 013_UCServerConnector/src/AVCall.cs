/*
 * Wraps a user's AV call controller: it relays the controller's call-change and STUN/TURN
 * configuration events to its own subscribers and passes call requests through, storing any
 * returned error on the user. GetEvents must run before events reach subscribers, and CleanUp
 * detaches the same handlers. The timed AskServerForSTUNandTURNConfig overload shares a wait
 * handle with the configuration handler: it sends the request, blocks until the handler signals or
 * the timeout passes, then reads the configuration back from the controller.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using NLog;
using UCServerConnector.Controller;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector
{
    public class AVCall
    {
        #region static members

        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        #endregion

        #region private members

        private User m_User;
        /// <summary>
        /// Created fresh for each timed STUN/TURN request and signaled by the configuration
        /// handler; while it is still null, configuration events pass through without signaling
        /// anything.
        /// </summary>
        private ManualResetEvent waitSTUNandTURNevent;

        #endregion
        #region public events and delegates

        public event AVCallChangedEvent AVConversationEvent;
        public event STUNandTURNConfigChangedEvent STUNandTURNConfigChanged;

        #endregion

        #region internal methods

        internal AVCall(User user)
        {
            m_User = user;
        }

        #endregion

        #region public methods

        /// <summary>
        /// Subscribes to both controller events. Each call adds the handlers again, so a second
        /// call would forward every event twice. Exceptions, for example from a null client or
        /// controller, are logged and swallowed.
        /// </summary>
        public void GetEvents()
        {
            try
            {
                m_User._Client._AVCallController.AVCallChanged += new AVCallController.AVCallChangedEvent(handler_AVCallChangedEvent);
                m_User._Client._AVCallController.STUNandTURNConfigChanged += new AVCallController.STUNandTURNConfigChangedEvent(handler_STUNandTURNConfigChangedEvent);                
            }
            catch (Exception exception)
            {
                string exMsg = string.Format("ControllerException: {0} at {1}", exception.Message, exception.StackTrace);
                m_Log.ErrorException(exMsg, exception);
            }
        }

        /// <summary>
        /// Removal with new delegate instances works because delegates with the same target and
        /// method compare equal. Failures are logged, not rethrown.
        /// </summary>
        internal void CleanUp()
        {
            try
            {
                m_User._Client._AVCallController.STUNandTURNConfigChanged -= new AVCallController.STUNandTURNConfigChangedEvent(handler_STUNandTURNConfigChangedEvent);
                m_User._Client._AVCallController.AVCallChanged -= new AVCallController.AVCallChangedEvent(handler_AVCallChangedEvent);
            }
            catch (Exception exception)
            {
                m_Log.ErrorException("AVCall CleanUp " + m_User.ToLogString(), exception);
            }
        }

        /// <summary>
        /// Releases a waiting timed request before fanning the list out into one
        /// STUNandTURNConfigChanged event per entry; the waiter re-reads the configuration from the
        /// controller instead of using this list.
        /// </summary>
        private void handler_STUNandTURNConfigChangedEvent(object o, STUNandTURNDataEventArgs e)
        {
            if (waitSTUNandTURNevent != null)
            {
                waitSTUNandTURNevent.Set();
            }

            foreach (var item in e.ConfigDataList)
            {
                OnSTUNandTURNConfigChangedEvent(item);
            }
        }

        private void OnSTUNandTURNConfigChangedEvent(STUNandTURNData data)
        {
            // Copying the delegate first keeps a subscriber that detaches between the null check
            // and the call from causing a null invocation.
            STUNandTURNConfigChangedEvent tmp = STUNandTURNConfigChanged;
            if (tmp != null)
            {
                tmp(this, data);
            }
        }

        /// <summary>
        /// Returns false only when the request could not be sent. On a timeout it still returns
        /// true, with an empty list, so callers must check the count.
        /// </summary>
        public bool AskServerForSTUNandTURNConfig(int millisecondsTimeout, bool forceServerRequest, out List<STUNandTURNData> oSTUNandTURNArguments)
        {
            oSTUNandTURNArguments = new List<STUNandTURNData>();

            // Without forcing, the controller's current configuration is tried first, so no server
            // round trip is needed when it already has entries.
            if (!forceServerRequest)
            {
                oSTUNandTURNArguments = GetSTUNandTURNConfig();
            }

            // Example: with forceServerRequest false and two stored entries, this block is skipped
            // and true is returned at once. With zero entries, or when forced, a server request is
            // sent and awaited.
            if (forceServerRequest || oSTUNandTURNArguments.Count == 0)
            {
                // Assigned before sending so the handler can signal it even if the reply arrives
                // before WaitOne starts; a manual-reset handle stays signaled, so an early reply
                // is not lost.
                waitSTUNandTURNevent = new ManualResetEvent(false);
                waitSTUNandTURNevent.Reset();

                if (AskServerForSTUNandTURNConfig())
                {
                    var isSingled = waitSTUNandTURNevent.WaitOne(millisecondsTimeout);
                    if (isSingled)
                    {
                        oSTUNandTURNArguments = GetSTUNandTURNConfig();
                    }
                    else
                    {
                        if (m_Log.IsDebugEnabled)
                        {
                            m_Log.Debug("AskServerForSTUNandTURNConfig request timed out after {0} msec {1}", millisecondsTimeout, m_User.ToLogString());
                        }
                    }

                    return true;
                }

                return false; ;
            }

            return true;
        }

        /// <summary>
        /// Any controller exception becomes an empty list, which the timed overload treats as no
        /// configuration and answers with a server request.
        /// </summary>
        internal List<STUNandTURNData> GetSTUNandTURNConfig()
        {
            try
            {
                return m_User._Client._AVCallController.GetSTUNandTURNConfig();
            }
            catch (Exception exception)
            {
                m_Log.ErrorException("GetSTUNandTURNConfig has exception " + m_User.ToLogString(), exception);
                return new List<STUNandTURNData>();
            }
        }

        public bool AskServerForSTUNandTURNConfig()
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._AVCallController.AskServerForSTUNandTURNConfig(out errorInfo);

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }

            return returnValue;
        }

        private void handler_AVCallChangedEvent(object o, AVCallEventArgs e)
        {
            AVCallChangedEvent tmp = AVConversationEvent;
            if (tmp != null)
            {
                tmp(this, e);
            }
        }

        /// <summary>
        /// The controller fills callAndConnectionId through ref. LastError is overwritten only on
        /// failure, so after a success it still holds the previous error; the Raise methods below
        /// follow the same pattern.
        /// </summary>
        public bool AVMakeCall(AVMakeCallArgument makeCallArgument, ref AVCallAndConnectionId callAndConnectionId)
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._AVCallController.AVMakeCall(makeCallArgument, ref callAndConnectionId, out errorInfo);

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }

            return returnValue;
        }

        public bool RaiseAVAlertEvent(AVAlertArgument alertArgument)
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._AVCallController.RaiseAVAlertEvent(alertArgument, out errorInfo);

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }

            return returnValue;
        }

        public bool RaiseAVCallMessageEvent(AVCallMessageArgument messageArgument)
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._AVCallController.RaiseAVCallMessageEvent(messageArgument, out errorInfo);

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }

            return returnValue;
        }

        public bool RaiseAVCallStateChangedEvent(AVCallStateChangedArgument stateChangedArgument)
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._AVCallController.RaiseAVCallStateChangedEvent(stateChangedArgument, out errorInfo);

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }

            return returnValue;
        }

        public bool RaiseAVConnectEvent(AVConnectArgument connectArgument)
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._AVCallController.RaiseAVConnectEvent(connectArgument, out errorInfo);

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }

            return returnValue;
        }

        public bool RaiseAVDropCallEvent(AVDropCallArgument dropCallArgument)
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._AVCallController.RaiseAVDropCallEvent(dropCallArgument, out errorInfo);

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }

            return returnValue;
        }

        #endregion
    }
}
