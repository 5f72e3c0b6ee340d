using System;
using System.Collections.Generic;
using System.Linq;

namespace UCServerConnector.Eventing
{
    /// <summary>
    /// Holds the event types a session wants; the bool marks a type still due for its first-time
    /// delivery.
    /// </summary>
    internal class ClientEventParameters : IDisposable
    {
        private Guid m_EventingSessionId;
        private volatile Dictionary<E_UCEVENTSTORE_ARG_TYPE, bool> m_EventTypes;

        private readonly object _syncRoot = new object();

        private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// object initializer
        /// </summary>
        internal ClientEventParameters(Guid eventingSessionId)
        {
            m_EventingSessionId = eventingSessionId;

            this.m_EventTypes = new Dictionary<E_UCEVENTSTORE_ARG_TYPE, bool>();
        }

        /// <summary>
        /// Disposes the Obecjt
        /// </summary>
        public void Dispose()
        {
            lock (this._syncRoot)
            {
                // After Dispose the dictionary is null, so any later call that reads it throws
                // NullReferenceException.
                if (this.m_EventTypes != null)
                {
                    this.m_EventTypes.Clear();
                    this.m_EventTypes = null;
                }
            }
        }

        /// <summary>
        /// Get the registered event types. The bool value show, if event type are deliver at the first time.
        /// </summary>
        /// <param name="bOnlyFirstTimeRequests">if true, only event types for first time request will be returned</param>
        /// <returns>List of event types with a bool value</returns>
        public Dictionary<E_UCEVENTSTORE_ARG_TYPE, bool> GetEventTypes(bool bOnlyFirstTimeRequests = false)
        {
            Dictionary<E_UCEVENTSTORE_ARG_TYPE, bool> dictRet = new Dictionary<E_UCEVENTSTORE_ARG_TYPE, bool>();
            lock (this._syncRoot)
            {
                foreach (var v in m_EventTypes)
                {
                    // With the filter on, only types whose first-time flag is still true are
                    // returned; the result is a copy.
                    if ((bOnlyFirstTimeRequests == false) || (v.Value == true))
                        dictRet.Add(v.Key, v.Value);
                }
            }
            return dictRet;
        }

        /// <summary>
        /// Get the registered event types for the first time request.
        /// </summary>
        /// <returns>list of event types for the first time</returns>
        public List<E_UCEVENTSTORE_ARG_TYPE> GetEventTypesFirstRequest()
        {
            var ctypes = GetEventTypes(true);
            List<E_UCEVENTSTORE_ARG_TYPE> listRet = new List<E_UCEVENTSTORE_ARG_TYPE>();
            foreach (var item in ctypes)
            {
                listRet.Add(item.Key);
            }

            return listRet;
        }

        /// <summary>
        /// True/false if special event type enabled
        /// </summary>
        /// <param name="eEventType">E_UCEVENTSTORE_ARG_TYPE value of event</param>
        /// <returns>True/false</returns>
        public bool ContainsEventType(E_UCEVENTSTORE_ARG_TYPE eEventType)
        {
            bool bRet = false;

            lock (this._syncRoot)
            {
                bRet = this.m_EventTypes.ContainsKey(eEventType);
            }
            return bRet;
        }

        /// <summary>
        /// Updates the event types. New event types will be added to the parameter list of the event session.
        /// Unused event-types will be removed.
        /// </summary>
        /// <param name="eTypeNames">List of event types</param>
        /// <param name="bForceFirstTimeRequest">Switch, if all event types should be forced as "first time type"</param>
        /// <returns>true, if there is at least one new event type from the paramteres</returns>
        public bool UpdateEventTypes(List<E_UCEVENTSTORE_ARG_TYPE> eTypeNames, bool bForceFirstTimeRequest)
        {
            bool bNewTypesFromRequest = false, bForceFirstTimeRequestInvoked = false;

            // Duplicates in the request are dropped so each type is handled once.
            List<E_UCEVENTSTORE_ARG_TYPE> lTypeParemeterRequest = eTypeNames.Distinct().ToList();
            // Read before taking the lock; GetEventTypes locks the same object on its own.
            List<E_UCEVENTSTORE_ARG_TYPE> lTypeFirstTimeRequest = this.GetEventTypesFirstRequest();

            lock (this._syncRoot)
            {
                foreach (var item in lTypeParemeterRequest)
                {
                    if (this.m_EventTypes.ContainsKey(item) == false)
                    {
                        if (m_Log.IsDebugEnabled) m_Log.Debug("[Session={0}] UpdateEventTypes ADD [Type={1}]", this.m_EventingSessionId, item);
                        // A newly added type starts with its first-time flag set.
                        this.m_EventTypes.Add(item, true);

                        //Types from request are new
                        bNewTypesFromRequest = true;
                    }
                    else
                    {
                        // Types already flagged as first-time are in that list with a true flag,
                        // so this branch does not change anything for them.
                        if (lTypeFirstTimeRequest.Contains(item))
                        {
                            if (this.m_EventTypes[item] == false)
                            {
                                if (m_Log.IsDebugEnabled) m_Log.Debug("[Session={0}] UpdateEventTypes FirstTime [Type={1}]", this.m_EventingSessionId, item);
                                this.m_EventTypes[item] = true;
                                bForceFirstTimeRequestInvoked = true;
                            }
                        }
                        else if (bForceFirstTimeRequest == true)
                        {
                            if (this.m_EventTypes[item] == false)
                            {
                                if (m_Log.IsDebugEnabled) m_Log.Debug("[Session={0}] UpdateEventTypes FirstTime [Type={1}]", this.m_EventingSessionId, item);
                                this.m_EventTypes[item] = true;
                                bForceFirstTimeRequestInvoked = true;
                            }
                        }
                    }
                }

                List<E_UCEVENTSTORE_ARG_TYPE> evKeys2Remove = new List<E_UCEVENTSTORE_ARG_TYPE>();
                foreach (var eventTypeFromStorage in this.m_EventTypes)
                {
                    // Types absent from the request are dropped; an empty request removes every
                    // type.
                    if (!lTypeParemeterRequest.Contains(eventTypeFromStorage.Key))
                    {
                        evKeys2Remove.Add(eventTypeFromStorage.Key);
                    }
                }

                foreach (var rKey in evKeys2Remove)
                {
                    if (m_Log.IsDebugEnabled) m_Log.Debug("[Session={0}] UpdateEventTypes REMOVE [Type={1}]", this.m_EventingSessionId, rKey);
                    this.m_EventTypes.Remove(rKey);

                    //Not interested, contains will result in not updating the parameters!!!
                    bForceFirstTimeRequestInvoked = true;
                }
            }

            // Returns true when types were added, removed or flagged again; a request matching the
            // stored set exactly returns false.
            if (bForceFirstTimeRequestInvoked) return true;
            return bNewTypesFromRequest;
        }

        /// <summary>
        /// Resets the "First Time" flag for special event type.
        /// </summary>
        /// <param name="eEventType">E_UCEVENTSTORE_ARG_TYPE object specifying the event type.</param>
        /// <returns>true/false</returns>
        public bool ResetFirstTime(E_UCEVENTSTORE_ARG_TYPE eEventType)
        {
            bool bRet = false;

            lock (this._syncRoot)
            {
                if (this.m_EventTypes.ContainsKey(eEventType))
                {
                    if (m_Log.IsDebugEnabled) m_Log.Debug("[Session={0}] ResetFirstTime({1})", this.m_EventingSessionId, eEventType.ToString());
                    // The type stays registered; only its first-time flag is cleared.
                    this.m_EventTypes[eEventType] = false;
                    bRet = true;
                }
            }

            return bRet;
        }

        /// <summary>
        /// Converts the object to a string.
        /// </summary>
        /// <returns>string</returns>
        public override string ToString()
        {
            string strRet = String.Empty;

            lock (this._syncRoot)
            {
                foreach (var v in this.m_EventTypes)
                {
                    // Comma is inserted only between entries, e.g. A(True),B(False).
                    if (string.IsNullOrWhiteSpace(strRet) == false) strRet += ",";
                    strRet += string.Format("{0}({1})", v.Key, v.Value);
                }
            }

            string strRetAll = String.Format("[Session={0}] [EventTypes={1}]", this.m_EventingSessionId, strRet);
            return strRetAll;
        }
    }
}
