/*
 * Receives COM event callbacks for the _IApplicationEvents interface and passes each one to a
 * matching delegate held in a public field. Code in the same assembly creates the sink with the
 * internal constructor and assigns the delegates it wants. Any event whose delegate is still null
 * is dropped. m_dwCookie is an integer that starts at zero and is never read within this class.
 */
using System.Runtime.InteropServices;

namespace SelneNo
{
    /// <summary>
    /// ClassInterfaceType.None stops an automatic class interface from being generated, so COM
    /// clients reach the sink only through the interfaces it implements. FHidden marks the type as
    /// hidden in the type library.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class _IApplicationEvents_SinkHelper : _IApplicationEvents
    {
        /// <summary>
        /// One delegate field per event, left public so the creating code can assign or replace
        /// handlers directly. A null field means that event is ignored, so no handler needs to be
        /// registered for events nobody cares about.
        /// </summary>
        public _IApplicationEvents_OnCallBusyEventHandler m_OnCallBusyDelegate;
        public _IApplicationEvents_OnCallConnectedEventHandler m_OnCallConnectedDelegate;
        public _IApplicationEvents_OnCallDestroyedEventHandler m_OnCallDestroyedDelegate;
        public _IApplicationEvents_OnCallDialingEventHandler m_OnCallDialingDelegate;
        public _IApplicationEvents_OnCallDisconnectedEventHandler m_OnCallDisconnectedDelegate;
        public _IApplicationEvents_OnCallHoldEventHandler m_OnCallHoldDelegate;
        public _IApplicationEvents_OnCallOfferingEventHandler m_OnCallOfferingDelegate;
        public _IApplicationEvents_OnCallRingbackEventHandler m_OnCallRingbackDelegate;
        public _IApplicationEvents_OnRemotePartyChangedEventHandler m_OnRemotePartyChangedDelegate;
        public _IApplicationEvents_OnNewUserMessageEventHandler m_OnNewUserMessageDelegate;
        public _IApplicationEvents_OnCallConferencedEventHandler m_OnCallConferencedDelegate;
        public _IApplicationEvents_OnReconnectEventHandler m_OnReconnectDelegate;
        public _IApplicationEvents_OnDisconnectEventHandler m_OnDisconnectDelegate;
        /// <summary>
        /// Set to zero by the constructor; nothing in this class reads or changes it afterward.
        /// </summary>
        public int m_dwCookie;

        #region _IApplicationEvents Member

        /// <summary>
        /// Every event method follows this shape: null-check the delegate, then invoke it with the
        /// event argument unchanged. There is no try/catch, so an exception thrown by a handler
        /// travels back to whoever raised the event.
        /// </summary>
        public void OnCallBusy(object a)
        {
            if (m_OnCallBusyDelegate != null)
            {
                m_OnCallBusyDelegate(a);
            }
            return;
        }

        public void OnCallConnected(object a)
        {
            if (m_OnCallConnectedDelegate != null)
            {
                m_OnCallConnectedDelegate(a);
            }
            return;
        }

        public void OnCallDestroyed(object a)
        {
            if (m_OnCallDestroyedDelegate != null)
            {
                m_OnCallDestroyedDelegate(a);
            }
            return;
        }

        public void OnCallDialing(object a)
        {
            if (m_OnCallDialingDelegate != null)
            {
                m_OnCallDialingDelegate(a);
            }
            return;
        }

        public void OnCallDisconnected(object a)
        {
            if (m_OnCallDisconnectedDelegate != null)
            {
                m_OnCallDisconnectedDelegate(a);
            }
            return;
        }

        public void OnCallHold(object a)
        {
            if (m_OnCallHoldDelegate != null)
            {
                m_OnCallHoldDelegate(a);
            }
            return;
        }

        public void OnCallOffering(object a)
        {
            if (m_OnCallOfferingDelegate != null)
            {
                m_OnCallOfferingDelegate(a);
            }
            return;
        }

        public void OnCallRingback(object a)
        {
            if (m_OnCallRingbackDelegate != null)
            {
                m_OnCallRingbackDelegate(a);
            }
            return;
        }

        public void OnRemotePartyChanged(object a)
        {
            if (m_OnRemotePartyChangedDelegate != null)
            {
                m_OnRemotePartyChangedDelegate(a);
            }
            return;
        }

        /// <summary>
        /// This event carries no argument, so its delegate is invoked with none. OnReconnect and
        /// OnDisconnect below work the same way.
        /// </summary>
        public void OnNewUserMessage()
        {
            if (m_OnNewUserMessageDelegate != null)
            {
                m_OnNewUserMessageDelegate();
            }
            return;
        }

        public void OnCallConferenced(object a)
        {
            if (m_OnCallConferencedDelegate != null)
            {
                m_OnCallConferencedDelegate(a);
            }
            return;
        }

        public void OnReconnect()
        {
            if (m_OnReconnectDelegate != null)
            {
                m_OnReconnectDelegate();
            }
            return;
        }

        public void OnDisconnect()
        {
            if (m_OnDisconnectDelegate != null)
            {
                m_OnDisconnectDelegate();
            }
            return;
        }

        #endregion

        #region _IApplicationEvents_SinkHelper Member

        /// <summary>
        /// Internal, so only code in this assembly can create a sink. The explicit zero and null
        /// assignments match the field defaults, so a new sink forwards nothing until delegates are
        /// assigned.
        /// </summary>
        internal _IApplicationEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_OnCallBusyDelegate = null;
            m_OnCallConnectedDelegate = null;
            m_OnCallDestroyedDelegate = null;
            m_OnCallDialingDelegate = null;
            m_OnCallDisconnectedDelegate = null;
            m_OnCallHoldDelegate = null;
            m_OnCallOfferingDelegate = null;
            m_OnCallRingbackDelegate = null;
            m_OnRemotePartyChangedDelegate = null;
            m_OnNewUserMessageDelegate = null;
            m_OnCallConferencedDelegate = null;
            m_OnReconnectDelegate = null;
            m_OnDisconnectDelegate = null;
        }

        #endregion
    }
}
