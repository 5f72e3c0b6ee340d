// The event side of the SelneNo interop: the event interface that _IApplicationEvents_EventProvider implements,
// its event accessors and Dispose cleanup, and the events of ApplicationClass.

namespace SelneNo
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComEventInterface pairs this .NET event interface with the source interface
    /// _IApplicationEvents and with _IApplicationEvents_EventProvider, the class that implements
    /// it, so hooking one of these events through the interop is served by that provider. FHidden
    /// and ComVisible(false) keep this .NET-side interface out of type-library browsers and out of
    /// COM's view.
    /// </summary>
    [ComEventInterface(typeof(_IApplicationEvents), typeof(_IApplicationEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface _IApplicationEvents_Event
    {
        /// <summary>
        /// There are thirteen events here. The provider's explicit accessors and the events of
        /// ApplicationClass repeat the same names with the same delegate types. Adding, removing or
        /// renaming one here means changing all three lists together.
        /// </summary>
        event _IApplicationEvents_OnCallBusyEventHandler OnCallBusy;
        event _IApplicationEvents_OnCallConnectedEventHandler OnCallConnected;
        event _IApplicationEvents_OnCallDestroyedEventHandler OnCallDestroyed;
        event _IApplicationEvents_OnCallDialingEventHandler OnCallDialing;
        event _IApplicationEvents_OnCallDisconnectedEventHandler OnCallDisconnected;
        event _IApplicationEvents_OnCallHoldEventHandler OnCallHold;
        event _IApplicationEvents_OnCallOfferingEventHandler OnCallOffering;
        event _IApplicationEvents_OnCallRingbackEventHandler OnCallRingback;
        event _IApplicationEvents_OnRemotePartyChangedEventHandler OnRemotePartyChanged;
        event _IApplicationEvents_OnNewUserMessageEventHandler OnNewUserMessage;
        event _IApplicationEvents_OnCallConferencedEventHandler OnCallConferenced;
        event _IApplicationEvents_OnReconnectEventHandler OnReconnect;
        event _IApplicationEvents_OnDisconnectEventHandler OnDisconnect;
    }

    internal sealed partial class _IApplicationEvents_EventProvider
    {
        /// <summary>
        /// Each line is an explicit interface implementation that forwards to the provider's add_
        /// or remove_ method of the same name: OnCallBusy += h through the interface calls
        /// add_OnCallBusy(h), and -= h calls remove_OnCallBusy(h). Because the implementation is
        /// explicit, these events are reachable only through _IApplicationEvents_Event.
        /// </summary>
        event _IApplicationEvents_OnCallBusyEventHandler _IApplicationEvents_Event.OnCallBusy { add { add_OnCallBusy(value); } remove { remove_OnCallBusy(value); } }
        event _IApplicationEvents_OnCallConnectedEventHandler _IApplicationEvents_Event.OnCallConnected { add { add_OnCallConnected(value); } remove { remove_OnCallConnected(value); } }
        event _IApplicationEvents_OnCallDestroyedEventHandler _IApplicationEvents_Event.OnCallDestroyed { add { add_OnCallDestroyed(value); } remove { remove_OnCallDestroyed(value); } }
        event _IApplicationEvents_OnCallDialingEventHandler _IApplicationEvents_Event.OnCallDialing { add { add_OnCallDialing(value); } remove { remove_OnCallDialing(value); } }
        event _IApplicationEvents_OnCallDisconnectedEventHandler _IApplicationEvents_Event.OnCallDisconnected { add { add_OnCallDisconnected(value); } remove { remove_OnCallDisconnected(value); } }
        event _IApplicationEvents_OnCallHoldEventHandler _IApplicationEvents_Event.OnCallHold { add { add_OnCallHold(value); } remove { remove_OnCallHold(value); } }
        event _IApplicationEvents_OnCallOfferingEventHandler _IApplicationEvents_Event.OnCallOffering { add { add_OnCallOffering(value); } remove { remove_OnCallOffering(value); } }
        event _IApplicationEvents_OnCallRingbackEventHandler _IApplicationEvents_Event.OnCallRingback { add { add_OnCallRingback(value); } remove { remove_OnCallRingback(value); } }
        event _IApplicationEvents_OnRemotePartyChangedEventHandler _IApplicationEvents_Event.OnRemotePartyChanged { add { add_OnRemotePartyChanged(value); } remove { remove_OnRemotePartyChanged(value); } }
        event _IApplicationEvents_OnNewUserMessageEventHandler _IApplicationEvents_Event.OnNewUserMessage { add { add_OnNewUserMessage(value); } remove { remove_OnNewUserMessage(value); } }
        event _IApplicationEvents_OnCallConferencedEventHandler _IApplicationEvents_Event.OnCallConferenced { add { add_OnCallConferenced(value); } remove { remove_OnCallConferenced(value); } }
        event _IApplicationEvents_OnReconnectEventHandler _IApplicationEvents_Event.OnReconnect { add { add_OnReconnect(value); } remove { remove_OnReconnect(value); } }
        event _IApplicationEvents_OnDisconnectEventHandler _IApplicationEvents_Event.OnDisconnect { add { add_OnDisconnect(value); } remove { remove_OnDisconnect(value); } }

        // Dispose's cleanup: unadvises every sink still connected and lets go of the connection point.
        private void Finalize()
        {
            // Enter comes before the try, so the finally calls Exit only once the lock is really
            // held. Locking on the provider instance itself serialises this walk of the sink list
            // with any other code that locks the same object.
            System.Threading.Monitor.Enter(this);
            try
            {
                // With no connection point there is nothing to unadvise or release. The return
                // still passes through the finally, which lets go of the lock.
                if (m_ConnectionPoint == null)
                    return;
                // Each sink's cookie is handed back to Unadvise, and an empty list goes straight
                // to the release. An exception from any Unadvise leaves the loop and skips
                // ReleaseComObject. The empty catch then drops it, so the caller sees no error and
                // any remaining sinks stay advised.
                foreach (_IApplicationEvents_SinkHelper sink in m_aEventSinkHelpers)
                    m_ConnectionPoint.Unadvise(sink.m_dwCookie);
                // This lowers the runtime-callable wrapper's reference count on the connection
                // point. The m_ConnectionPoint field still holds its reference afterwards.
                Marshal.ReleaseComObject(m_ConnectionPoint);
            }
            catch (System.Exception)
            {
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
    }

    public partial class ApplicationClass
    {
        /// <summary>
        /// These extern events have no bodies because the runtime supplies the accessors for this
        /// imported COM class. The thirteen names and delegate types match
        /// _IApplicationEvents_Event, which the Application coclass interface extends.
        /// </summary>
        public virtual extern event _IApplicationEvents_OnCallBusyEventHandler OnCallBusy;
        public virtual extern event _IApplicationEvents_OnCallConnectedEventHandler OnCallConnected;
        public virtual extern event _IApplicationEvents_OnCallDestroyedEventHandler OnCallDestroyed;
        public virtual extern event _IApplicationEvents_OnCallDialingEventHandler OnCallDialing;
        public virtual extern event _IApplicationEvents_OnCallDisconnectedEventHandler OnCallDisconnected;
        public virtual extern event _IApplicationEvents_OnCallHoldEventHandler OnCallHold;
        public virtual extern event _IApplicationEvents_OnCallOfferingEventHandler OnCallOffering;
        public virtual extern event _IApplicationEvents_OnCallRingbackEventHandler OnCallRingback;
        public virtual extern event _IApplicationEvents_OnRemotePartyChangedEventHandler OnRemotePartyChanged;
        public virtual extern event _IApplicationEvents_OnNewUserMessageEventHandler OnNewUserMessage;
        public virtual extern event _IApplicationEvents_OnCallConferencedEventHandler OnCallConferenced;
        public virtual extern event _IApplicationEvents_OnReconnectEventHandler OnReconnect;
        public virtual extern event _IApplicationEvents_OnDisconnectEventHandler OnDisconnect;
    }
}
