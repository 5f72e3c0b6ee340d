/*
 * Exposes a user's CTI phone lines: it lists lines, drives call control on them, and tracks which
 * lines are monitored so that only changes on those lines reach subscribers. A cache of the user's
 * own lines is filled on the first read of Infos and dropped whenever the controller reports a
 * line added or removed. The monitored-line list is guarded by its collection SyncRoot and the
 * cache by a lock on the instance, because controller events, MonitorStart/MonitorStop and CleanUp
 * can run on different threads. Call-control methods forward to the line controller and copy any
 * returned ErrorInfo into the user's LastError. GetEvents must run first so that the filter exists
 * and controller events are subscribed; CleanUp undoes both and ends monitoring.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Jallavik.Shared.Common;
using NLog;
using UCServerConnector.Eventing;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector
{
    /// <summary>
    /// Entry point for the line operations of one user; only this library constructs it, passing
    /// that user.
    /// </summary>
    public class Lines
    {
        private static Logger Log = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Raised only for line changes that pass the filter and belong to a monitored line.
        /// </summary>
        public event CtiLineControllerEvent LineChangedEvent;
        /// <summary>
        /// Raised for every location change reported by the controller, with no filtering.
        /// </summary>
        public event CtiLocationEvent LocationChangedEvent;
        private User m_User;
        private FilterEvents<LineChangeEventType> m_FilterEvents;
        // cache Phone Line Infos (change on CtiLineAdded / CtiLineRemoved)
        private List<CtiLineInfo> m_Infos = null;

        /// <summary>
        /// Phone numbers of the lines this instance has started monitoring. Each number appears at
        /// most once, and only numbers listed here have their change events forwarded.
        /// </summary>
        readonly List<string> m_MonitoredLines = new List<string>();

        public List<CtiLineInfo> Infos 
        {
            get
            {
                // The lock keeps a reload from interleaving with the invalidation done by the
                // event handler. If the load returns null, for example when there is no line
                // controller, the cache stays empty and the next read tries again.
                lock (this)
                {
                    if (m_Infos == null)
                    {
                        m_Infos = GetOwnCtiPhoneLines();
                    }
                    return m_Infos;
                }
            }
        }
        #region Constructors
        internal Lines(User user)
        {
            m_User = user;
        }
        #endregion

        public void GetEvents()
        {
            try
            {
                // A new, empty filter is created on every call, before the null checks, so Events
                // is non-null afterwards even if no subscription happens.
                m_FilterEvents = new FilterEvents<LineChangeEventType>();

                if (m_User == null)
                {
                    Log.Warn("GetEvents - User is null!");
                    return;
                }
                if (m_User._Client == null)
                {
                    Log.Warn("GetEvents - Client is null!");
                    return;
                }
                if (m_User._Client._LineController == null)
                {
                    Log.Warn("GetEvents - LineController is null!");
                    return;
                }

                // Each call attaches both handlers once more, and CleanUp detaches one of each, so
                // GetEvents and CleanUp are meant to be called in pairs.
                m_User._Client._LineController.LineChangedEvent += _LineController_LineChangedEvent;
                m_User._Client._LineController.LocationChangedEvent += _LineController_LocationChangedEvent;
            }
            catch(Exception e)
            {
                // Exceptions are logged and swallowed, so a failed setup leaves the instance
                // without events instead of throwing.
                string sMessage = String.Format("ControllerException: {0} at {1}", e.Message, e.StackTrace);
                Log.ErrorException(sMessage,e);
            }
        }

        internal void CleanUp()
        {
            // Both the line-change and the location handlers are removed here.
            if (m_User._Client._LineController != null)
            {
                m_User._Client._LineController.LineChangedEvent -= _LineController_LineChangedEvent;
                m_User._Client._LineController.LocationChangedEvent -= _LineController_LocationChangedEvent;
            }
            if (m_FilterEvents != null)
            {
                m_FilterEvents.Clear();
            }
            // Monitoring ends inside the list lock, so no concurrent MonitorStart or MonitorStop
            // can change the list meanwhile.
            lock (((ICollection)m_MonitoredLines).SyncRoot)
            {
                // With a live connection, the whole list is handed to the controller's CleanUp in
                // one call; otherwise each line is stopped one at a time through MonitorStop.
                if (m_User._Client.eConnectionStatus == E_STATUSTYP.ST_CONNECTED)
                {
                    // is connected
                    if (m_User._Client._LineController != null)
                    {
                        m_User._Client._LineController.CleanUp(m_MonitoredLines);
                    }
                }
                else // remove lonely
                {
                    int i;
                    // MonitorStop removes each entry it stops successfully, so the list is walked
                    // from the end and no entry is skipped. The lock can be taken again because the
                    // same thread already holds it.
                    for (i = m_MonitoredLines.Count - 1; i >= 0; i--)
                    {
                        this.MonitorStop(m_MonitoredLines[i]);
                    }
                }
            }
        }

        private void _LineController_LineChangedEvent(object o, LineChangeArgs e)
        {
            // Adding or removing a line invalidates the cached Infos so that the next read fetches
            // the list again; other change types keep the cache.
            if (e.EventType == LineChangeEventType.LINEADDED || e.EventType == LineChangeEventType.LINEREMOVED)
            {
                lock (this)
                {
                    m_Infos = null;
                }
            }
            // A change is forwarded only when its type is not excluded and its line number is in
            // the monitored list. For example, with "100" monitored, a change for "200" is
            // dropped.
            if (!m_FilterEvents.Contains(e.EventType) && this.MonitorLinesContainLinePhoneNumber(e.sLinePhoneNumber))
            {
                if (LineChangedEvent != null)
                {
                    LineChangedEvent(o, e);
                }
            }
        }
        private bool MonitorLinesContainLinePhoneNumber(string sLinePhoneNumber)
        {
            // Reads the list under the same SyncRoot lock that MonitorStart, MonitorStop and
            // CleanUp use.
            lock (((ICollection)m_MonitoredLines).SyncRoot)
            {
                return m_MonitoredLines.Contains(sLinePhoneNumber);
            }
        }
        private void _LineController_LocationChangedEvent(object o, LocationChangeArgs e)
        {
            if (LocationChangedEvent != null)
            {
                LocationChangedEvent(o, e);
            }
        }

        public FilterEvents<LineChangeEventType> Events
        {
            // This is null until GetEvents runs. Excluding a change type here suppresses it in
            // LineChangedEvent.
            get { return m_FilterEvents; }
        }

        /// <summary>
        /// Retrieve the usable Cti Phone Lines of the given line types
        /// </summary>
        /// <returns></returns>
        public List<CtiLineInfo> GetCtiPhoneLines(E_PHONELINE_TYPES lineTypes)
        {
            // Returns null without touching LastError when no line controller exists; otherwise
            // the given line types are passed to CtiEnumPhoneLines.
            if (m_User._Client._LineController == null) return null;

            ErrorInfo oE;
            List<CtiLineInfo> infos = m_User._Client._LineController.CtiEnumPhoneLines(true, lineTypes, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return infos;
        }

        public List<CtiLineInfo> GetOwnCtiPhoneLines()
        {
            // Sends the same request restricted to the user's own lines; Infos calls this to fill
            // its cache.
            if (m_User._Client._LineController == null) return null;

            ErrorInfo oE;
            List<CtiLineInfo> infos = m_User._Client._LineController.CtiEnumPhoneLines(true, E_PHONELINE_TYPES.userOwnLines, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return infos;
        }

        /// <summary>
        /// Make a call from one of the line phone number with phonenumber to phonenumber.
        /// </summary>
        /// <param name="fromLinePhoneNumber"></param>
        /// <param name="toPhoneNumber"></param>
        /// <returns></returns>
        public bool MakeCall(string fromLinePhoneNumber, string toPhoneNumber, bool formatNumber, out string sConnectionId)
        {
            ErrorInfo oE;
            // sConnectionId is the connection ID reported back by the controller for the new call.
            bool bRet = m_User._Client._LineController.MakeCall(fromLinePhoneNumber, toPhoneNumber, formatNumber, out sConnectionId, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }


        /// <summary>
        /// Drops a call
        /// </summary>
        /// <param name="sConnectionId"></param>
        /// <returns></returns>
        public bool DropCall(string sConnectionId)
        {
            ErrorInfo oE;
            // The call-control methods from here on dereference the line controller directly, so a
            // controller must exist before they are called.
            bool bRet = m_User._Client._LineController.DropCall(sConnectionId, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool CompleteCall(string sConnectionId)
        {
            ErrorInfo oE;
            bool bRet = m_User._Client._LineController.CompleteCall(sConnectionId, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool StartRecording(string sConnectionId)
        {
            ErrorInfo oE;
            bool bRet = m_User._Client._LineController.StartRecording(sConnectionId, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        /// <summary>
        /// Swaps the held call with the active call. This is only for single lines useful
        /// </summary>
        /// <param name="sConnectionId"></param>
        /// <returns></returns>
        public bool SwapHold(string sConnectionId)
        {
            ErrorInfo oE;
            bool bRet = m_User._Client._LineController.SwapHold(sConnectionId, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool Merge(string sConnectionId1, string sConnectionId2)
        {
            ErrorInfo oE;
            // The two connection IDs are passed to the controller's Merge in the order given.
            bool bRet = m_User._Client._LineController.Merge(sConnectionId1, sConnectionId2, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool DialDigits(string connectionId, string digits)
        {
            ErrorInfo oE;
            // The digits are sent unchanged on the named connection.
            bool bRet = m_User._Client._LineController.DialDigits(connectionId, digits, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }
        public bool Hold(bool bSwitch, string sConnectionId)
        {
            ErrorInfo oE;
            // The controller takes the connection ID first and the switch second, the reverse of
            // this method's parameter order.
            bool bRet = m_User._Client._LineController.Hold(sConnectionId, bSwitch, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        /// <summary>
        /// Answers a Call, that is in Initial state
        /// </summary>
        /// <param name="connectionId"></param>
        /// <returns></returns>
        public bool AnswerCall(string connectionId)
        {
            ErrorInfo oE;
            bool bRet = m_User._Client._LineController.AnswerCall(connectionId, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        /// <summary>
        /// Picks up a Call, that is SC-allocated
        /// </summary>
        /// <param name="connectionId"></param>
        /// <param name="sLinePhoneNumber"></param>
        /// <returns></returns>
        public bool PickupCall(string connectionId, string sLinePhoneNumber, string contactId,
            bool formatNumber)
        {
            ErrorInfo oE;
            // contactId and formatNumber go to the controller together with the line number the
            // call is picked up on.
            bool bRet = m_User._Client._LineController.PickupCall(connectionId, sLinePhoneNumber, 
                contactId, formatNumber, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool ForwardCall(string sLinePhoneNumber, string forwardToNumber, E_LINE_FORWARD_MODE forwardMode)
        {
            ErrorInfo oE;
            // The forward mode enum is passed as its long value. The two-argument overload below
            // passes no mode to the controller.
            bool bRet = m_User._Client._LineController.ForwardCall(sLinePhoneNumber, forwardToNumber, (long)forwardMode, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }
        public bool ForwardCall(string sLinePhoneNumber, string forwardToNumber)
        {
            ErrorInfo oE;
            bool bRet = m_User._Client._LineController.ForwardCall(sLinePhoneNumber, forwardToNumber, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool RemoveForward(string sLinePhoneNumber)
        {
            ErrorInfo oE;
            // Sends only the line number. The overload below also passes a mode and a destination,
            // so that one specific forward can be named.
            bool bRet = m_User._Client._LineController.RemoveForward(sLinePhoneNumber, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool RemoveForward(string sLinePhoneNumber, long forwardMode, string forwardDestination)
        {
            ErrorInfo oE;
            bool bRet = m_User._Client._LineController.RemoveForward(sLinePhoneNumber, forwardMode, forwardDestination, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool SetDoNotDisturb(string sLinePhoneNumber, bool bSwitch)
        {
            ErrorInfo oE;
            // bSwitch is passed unchanged to CtiLineSetDoNotDisturb.
            bool bRet = m_User._Client._LineController.CtiLineSetDoNotDisturb(sLinePhoneNumber, bSwitch, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        /// <summary>
        /// Redirects the Call to number 'redirectToNumber'
        /// </summary>
        /// <returns></returns>
        public bool RedirectCall(string contactId, string connectionId, string redirectToNumber, 
            bool formatNumber)
        {
            ErrorInfo oE;
            // formatNumber is forwarded with the redirect target, as in MakeCall and PickupCall.
            bool bRet = m_User._Client._LineController.RedirectCall(contactId, connectionId, 
                redirectToNumber, formatNumber, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool StopRecording(string sConnectionId)
        {
            ErrorInfo oE;
            bool bRet = m_User._Client._LineController.StopRecording(sConnectionId, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool MonitorStop(string sLinePhoneNumber)
        {
            // The list lock is taken before the contains check, so the check and the removal form
            // one step for other threads.
            lock (((ICollection)m_MonitoredLines).SyncRoot)
            {
                ErrorInfo oE;
                // A line that is not in the list counts as already stopped: the method returns
                // true without contacting the controller or changing LastError.
                if (m_MonitoredLines.Contains(sLinePhoneNumber))
                {
                    if (m_User._Client._LineController.CtiLineMonitorStop(sLinePhoneNumber, out oE))
                    {
                        // Only a successful stop removes the number, so after a failed stop the
                        // line stays listed and a later MonitorStop or CleanUp tries it again.
                        m_MonitoredLines.Remove(sLinePhoneNumber);
                        // On this path LastError is replaced even when oE is null, unlike the
                        // other methods, which store only a non-null error.
                        m_User.LastError = oE;
                        return true;
                    }
                    else
                    {
                        m_User.LastError = oE;
                        return false;
                    }
                }
            }
            return true;
        }

        public bool MonitorStart(string sLinePhoneNumber, out string sMonitorCrossRefId)
        {
            // The out value is cleared first; the controller call below then assigns it.
            sMonitorCrossRefId = null;
            ErrorInfo oE;
            // start monitoring
            if (m_User._Client._LineController.CtiLineMonitorStart(sLinePhoneNumber, out sMonitorCrossRefId, out oE) == false)
            {
                m_User.LastError = oE;
                return false;
            }
            // The controller call runs outside the lock. The number is recorded only after
            // monitoring has started, and a repeated start does not list it twice.
            lock (((ICollection)m_MonitoredLines).SyncRoot)
            {
                if (!m_MonitoredLines.Contains(sLinePhoneNumber))
                {
                    m_MonitoredLines.Add(sLinePhoneNumber);
                }
            }
            return true;
        }
        /// <summary>
        /// Overload for callers that do not need the cross-reference ID.
        /// </summary>
        public bool MonitorStart(string sLinePhoneNumber)
        {
            string sMonitorCrossRefId;
            return this.MonitorStart(sLinePhoneNumber, out sMonitorCrossRefId);
        }

        /// <summary>
        /// Both obsolete overloads only take sLinePhoneNumber from the line info and delegate to
        /// the string-based methods.
        /// </summary>
        [Obsolete("Please use MonitorStart(LinePhoneNumber) instead")]
        public bool MonitorStart(CtiLineInfo oLine)
        {
            string sMonitorCrossRefId;
            return this.MonitorStart(oLine.sLinePhoneNumber, out sMonitorCrossRefId);
        }

        [Obsolete("Please use MonitorStop(LinePhoneNumber) instead")]
        public bool MonitorStop(CtiLineInfo oLine)
        {
            return MonitorStop(oLine.sLinePhoneNumber);
        }

        public bool GetCtiPhoneLineSnapshot(string sLinePhoneNumber, out CtiPhoneLineSnapshot lineSnapshot)
        {
            ErrorInfo oE;
            // lineSnapshot is whatever the controller returns through its out parameter; bRet
            // reports success.
            bool bRet = m_User._Client._LineController.CtiSnapshotPhoneLine(sLinePhoneNumber, out lineSnapshot, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool SetupConference(string sConnectionId, string toNumber, bool formatNumber)
        {
            ErrorInfo oE;
            // Sets up a conference from an existing connection to toNumber; Conference below joins
            // two existing connections instead.
            bool bRet = m_User._Client._LineController.CtiSetupConference(sConnectionId, toNumber, 
                formatNumber, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        public bool Conference(string sConnectionId1, string sConnectionId2)
        {
            ErrorInfo oE;
            bool bRet = m_User._Client._LineController.CtiConference(sConnectionId1, sConnectionId2, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }
        
        public bool SetRemoteOffice(string sLinePhoneNumber, bool bEnable, string sDestinationNumber)
        {
            // A null destination becomes an empty string, so CtiSetRemoteOffice never receives
            // null.
            if (sDestinationNumber == null)
            {
                sDestinationNumber = string.Empty;
            }
            ErrorInfo oE;
            bool bRet = m_User._Client._LineController.CtiSetRemoteOffice(sLinePhoneNumber, bEnable, sDestinationNumber, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            return bRet;
        }

        /// <summary>
        /// Returns location information for the given location id.
        /// </summary>
        /// <param name="locationID"></param>
        /// <returns></returns>
        public bool GetLocationInformation(string locationID, out LocationInformation locationInformation)
        {
            ErrorInfo oE;
            // The returned object, not the ErrorInfo, decides the result: the method returns true
            // exactly when the controller returned a non-null object, even if an error was also
            // recorded.
            locationInformation = m_User._Client._LineController.GetLocationInformation(locationID, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            if (locationInformation != null)
            {
                return true;
            }
            return false;
        }

        public bool GetLocationInformation2(string locationID, out LocationInformation2 locationInformation)
        {
            ErrorInfo oE;
            // Works like GetLocationInformation, for the LocationInformation2 type.
            locationInformation = m_User._Client._LineController.GetLocationInformation2(locationID, out oE);
            if (oE != null)
            {
                m_User.LastError = oE;
            }
            if (locationInformation != null)
            {
                return true;
            }
            return false;
        }
    } // class Lines
}
