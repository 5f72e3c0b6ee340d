/*
 * Subscribes managed handlers to the events of a COM object through its connection point, and
 * unsubscribes them, with one add and one remove method per event. The constructor keeps the
 * object as a connection point container. The first add calls Init, which looks up the connection
 * point for one outgoing interface and creates the shared helper list. Each add builds a new sink
 * helper, advises it to get a cookie, stores the handler in that event's field and appends the
 * helper to the list. Each remove finds the first helper holding an equal handler and unadvises
 * its cookie; if that was the last helper of any event, it releases the connection point and
 * clears both fields so a later add starts over. Every add and remove method locks on the
 * instance, so changes to the list and the connection point do not interleave.
 */
#pragma warning disable 1591

namespace TALVAVAN
{
    /// <summary>
    /// The Event provider is a helper class that managed connecting and disconnecting
    /// to the connection point.
    /// </summary>
    internal sealed partial class IAgentPhoneEvents_EventProvider : IAgentPhoneEvents_Event, System.IDisposable
    {
        /// <summary>
        /// The object passed to the constructor, cast to the container interface. It is set once
        /// and never cleared here, so Init can look up the connection point again after an earlier
        /// one has been released.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Sink helpers that are currently advised, for all events together, in the order they were
        /// added. It is null before the first add and again after the last remove, and every remove
        /// method tests it for null before searching.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Connection point found by Init. Null means not initialised, which each add checks before
        /// advising. This field and the helper list are set together in Init and cleared together
        /// when the last helper is removed.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Looks up the connection point and starts an empty helper list. It is called only from
        /// the add methods, with the instance lock held, while the connection point is null: on
        /// first use, or after the last remove has released it.
        /// </summary>
        void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
            // Identifier of the outgoing interface whose connection point is requested;
            // FindConnectionPoint takes it by reference.
            System.Guid g = new System.Guid(0xB99E6418, 0x8F09, 0x11D1, 0x90, 0x72, 0x00, 0x60, 0x08, 0x71, 0x96, 0x09);
            // A failed lookup leaves Init through an exception before the list is created, so
            // m_ConnectionPoint stays null and the next add calls Init again. The calling add
            // method's finally block still releases the lock.
            m_ConnectionPointContainer.FindConnectionPoint(ref g, out pCP);
            m_ConnectionPoint = pCP;
            // The new list replaces the field. Whenever Init runs, that field is already null,
            // either from construction or from the remove that released the connection point, so
            // no helpers are dropped.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Subscribes a handler to OnConferenced. Under the instance lock it initialises the
        /// connection point if needed and advises a new sink helper to get its cookie. It then
        /// records the cookie and the handler on the helper and keeps the helper in the shared list
        /// for remove_OnConferenced to find.
        /// </summary>
        public void add_OnConferenced(IAgentPhoneEvents_OnConferencedEventHandler handler)
        {
            // Every add and remove method locks this same object, so Init, Advise and the list
            // updates of one call finish before another call reads the fields.
            System.Threading.Monitor.Enter(this);
            try
            {
                // Null on first use and after the last remove released the connection point; Init
                // restores both the connection point and a new list.
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                // Advise runs before the helper is stored. If it throws, nothing has been added to
                // the list, and the finally block still releases the lock.
                m_ConnectionPoint.Advise(helper, out cookie);
                // Unadvise needs this cookie later; without it the remove method could not detach
                // this helper from the connection point.
                helper.m_dwCookie = cookie;
                helper.m_OnConferencedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Detaches the first helper whose OnConferenced delegate equals the handler. Delegate
        /// equality compares target and method, so a new delegate built from the same instance
        /// method matches the one that was added. A handler that was never added, or a null
        /// handler, matches nothing, and the call returns without any change.
        /// </summary>
        public void remove_OnConferenced(IAgentPhoneEvents_OnConferencedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Null when nothing has been added or the last helper was removed. In that case
                // the method does nothing, which also keeps it from calling Unadvise on a null
                // connection point.
                if (null != m_aEventSinkHelpers)
                {
                    // The count is taken before removal, so it includes the helper about to go,
                    // and a value of 1 means the list will be empty afterwards. Example: one
                    // helper gives a count of 1; after RemoveAt the list holds 0 entries and the
                    // connection point is released.
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        // Each add method assigns only its own delegate field. This null check
                        // skips helpers whose OnConferenced field holds no delegate before Equals
                        // is called on it.
                        if ((null != helper.m_OnConferencedDelegate) && (helper.m_OnConferencedDelegate.Equals(handler)))
                        {
                            // The helper leaves the list before Unadvise runs. If Unadvise throws,
                            // the helper is already out of the list and the lock is still released
                            // by finally.
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            // This counts helpers of every event, not only this one. With one
                            // OnConferenced and one OnHeld helper, cbEventSinks is 2, so the
                            // connection point is kept for OnHeld.
                            if (cbEventSinks <= 1)
                            {
                                // Drops the runtime wrapper's reference to the connection point.
                                // The fields are nulled right after so the next add runs Init
                                // again instead of using the released object.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            // Stops after the first match. RemoveAt shifted the later entries down
                            // and the captured count is now one too high, so continuing would skip
                            // an entry and could index past the end of the list.
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnConnectionCleared. Each call gets its own helper and its own advise
        /// cookie, even when the same handler is already subscribed. Example: adding handler h
        /// twice creates helpers with cookies c1 and c2, and h runs twice per event until both are
        /// removed.
        /// </summary>
        public void add_OnConnectionCleared(IAgentPhoneEvents_OnConnectionClearedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only the OnConnectionCleared field is assigned on this helper. This is what lets
                // remove_OnConnectionCleared pick out its own subscriptions from the mixed list.
                helper.m_OnConnectionClearedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnConnectionCleared subscription. Continuing the duplicate example, removing
        /// h once finds the c1 helper first, unadvises c1 and stops. The c2 helper still delivers
        /// the event to h.
        /// </summary>
        public void remove_OnConnectionCleared(IAgentPhoneEvents_OnConnectionClearedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    // A list of zero entries cannot occur here, because the last remove sets the
                    // field to null instead of leaving it empty.
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnConnectionClearedDelegate) && (helper.m_OnConnectionClearedDelegate.Equals(handler)))
                        {
                            // After this RemoveAt, index i holds the next helper, which the
                            // following break leaves unexamined.
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnDeliveredOut. Helpers are appended in call order to one list shared by
        /// all events, so the order of adds decides which duplicate a later remove finds first.
        /// </summary>
        public void add_OnDeliveredOut(IAgentPhoneEvents_OnDeliveredOutEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnDeliveredOutDelegate = handler;
                // The helper is appended only after Advise succeeded and its cookie was stored, so
                // every entry in the list has a live cookie.
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Scans from index 0, so among equal handlers the oldest OnDeliveredOut subscription is
        /// removed first.
        /// </summary>
        public void remove_OnDeliveredOut(IAgentPhoneEvents_OnDeliveredOutEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnDeliveredOutDelegate) && (helper.m_OnDeliveredOutDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            // The connection point uses the cookie to tell which advised sink to
                            // drop; the helper's other fields play no part in Unadvise.
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnDeliveredIn. A null handler is not rejected: a helper is still advised
        /// and kept with no delegate in its field. Every remove skips helpers without a delegate in
        /// its own field, so none of them can match that helper.
        /// </summary>
        public void add_OnDeliveredIn(IAgentPhoneEvents_OnDeliveredInEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnDeliveredInDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes the first OnDeliveredIn helper whose handler equals the argument, using the
        /// cookie saved by add_OnDeliveredIn to unadvise it.
        /// </summary>
        public void remove_OnDeliveredIn(IAgentPhoneEvents_OnDeliveredInEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnDeliveredInDelegate) && (helper.m_OnDeliveredInDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            // Example: helpers for OnDeliveredIn and OnHeld give a count of 2, so
                            // removing the OnDeliveredIn one leaves the connection point in place
                            // for OnHeld.
                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnDiverted. Monitor.Enter is called before the try, so the Exit in finally
        /// only runs once the lock is actually held.
        /// </summary>
        public void add_OnDiverted(IAgentPhoneEvents_OnDivertedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnDivertedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnDiverted subscription. If the handler is not found, the loop ends with no
        /// changes and no exception. The connection point is also kept when no OnDiverted
        /// subscription remains but other events still have helpers.
        /// </summary>
        public void remove_OnDiverted(IAgentPhoneEvents_OnDivertedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnDivertedDelegate) && (helper.m_OnDivertedDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnEstablished. After the last subscription of any event was removed, the
        /// connection point is null. An add in that state runs Init again, gets a fresh connection
        /// point from the kept container and starts a new list.
        /// </summary>
        public void add_OnEstablished(IAgentPhoneEvents_OnEstablishedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnEstablishedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Example trace: three helpers, with the matching OnEstablished one at index 1.
        /// cbEventSinks is 3, index 0 is skipped, and index 1 matches. RemoveAt leaves 2 entries,
        /// Unadvise runs, 3 is greater than 1 so the connection point is kept, and break ends the
        /// loop.
        /// </summary>
        public void remove_OnEstablished(IAgentPhoneEvents_OnEstablishedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnEstablishedDelegate) && (helper.m_OnEstablishedDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnFailed. The cookie comes from Advise as an int out parameter and is
        /// stored only on the helper, so the list is the only record of which cookies are live.
        /// </summary>
        public void add_OnFailed(IAgentPhoneEvents_OnFailedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnFailedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnFailed subscription. The list and the connection point are released and
        /// nulled together only when the list empties, so a non-null list always comes with the
        /// connection point that the Unadvise call here uses.
        /// </summary>
        public void remove_OnFailed(IAgentPhoneEvents_OnFailedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnFailedDelegate) && (helper.m_OnFailedDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnHeld. Nothing here checks whether the handler is already present, so
        /// subscriptions are counted per call rather than per distinct delegate.
        /// </summary>
        public void add_OnHeld(IAgentPhoneEvents_OnHeldEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnHeldDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes at most one OnHeld subscription per call; a handler added n times needs n calls
        /// to be fully detached.
        /// </summary>
        public void remove_OnHeld(IAgentPhoneEvents_OnHeldEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnHeldDelegate) && (helper.m_OnHeldDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnNetworkReached. Init runs inside the lock, so two threads adding at once
        /// cannot both see a null connection point and each look one up, the second overwriting the
        /// first.
        /// </summary>
        public void add_OnNetworkReached(IAgentPhoneEvents_OnNetworkReachedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnNetworkReachedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnNetworkReached subscription. The comparison uses the stored delegate's
        /// Equals, so for a multicast handler the whole invocation list must match the stored one,
        /// in the same order.
        /// </summary>
        public void remove_OnNetworkReached(IAgentPhoneEvents_OnNetworkReachedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnNetworkReachedDelegate) && (helper.m_OnNetworkReachedDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnOriginated. The helper is the sink object handed to the connection
        /// point, and the list keeps a managed reference to it until the matching remove takes it
        /// out.
        /// </summary>
        public void add_OnOriginated(IAgentPhoneEvents_OnOriginatedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnOriginatedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnOriginated subscription. Removing an entry shifts the indexes of later
        /// helpers, including those of other events. No index is stored anywhere, so only the
        /// cookies on the helpers need to stay correct.
        /// </summary>
        public void remove_OnOriginated(IAgentPhoneEvents_OnOriginatedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnOriginatedDelegate) && (helper.m_OnOriginatedDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnQueued. If Advise throws after Init has run, the connection point stays
        /// initialised with an empty list, and later adds reuse it without calling Init again.
        /// </summary>
        public void add_OnQueued(IAgentPhoneEvents_OnQueuedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnQueuedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnQueued subscription. The cast on each entry holds because the add methods
        /// are the only code here that puts items into the list, and they add only sink helpers.
        /// </summary>
        public void remove_OnQueued(IAgentPhoneEvents_OnQueuedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnQueuedDelegate) && (helper.m_OnQueuedDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnRetrieved. Example: on a fresh provider, add_OnRetrieved(h) runs Init
        /// and advises helper A, receiving cookie c. The list becomes [A], and A carries h in its
        /// OnRetrieved field only.
        /// </summary>
        public void add_OnRetrieved(IAgentPhoneEvents_OnRetrievedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnRetrievedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Continuing the example: remove_OnRetrieved(h) sees a count of 1 and matches A at index
        /// 0. It empties the list, unadvises c, releases the connection point and nulls both
        /// fields, which returns the provider to its just-constructed state.
        /// </summary>
        public void remove_OnRetrieved(IAgentPhoneEvents_OnRetrievedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnRetrievedDelegate) && (helper.m_OnRetrievedDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnServiceInitiated. Constructing the provider makes no COM call besides
        /// the cast; the connection point is first looked up here or in another add method.
        /// </summary>
        public void add_OnServiceInitiated(IAgentPhoneEvents_OnServiceInitiatedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnServiceInitiatedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnServiceInitiated subscription. ReleaseComObject runs with the lock held,
        /// and the connection point is nulled in the same block, so no other add or remove call can
        /// reach the released object.
        /// </summary>
        public void remove_OnServiceInitiated(IAgentPhoneEvents_OnServiceInitiatedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnServiceInitiatedDelegate) && (helper.m_OnServiceInitiatedDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnTransferred. The list is an untyped ArrayList, so each remove method
        /// restores the helper type with a cast before reading its fields.
        /// </summary>
        public void add_OnTransferred(IAgentPhoneEvents_OnTransferredEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnTransferredDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnTransferred subscription. A second call with the same handler, after its
        /// only helper was removed, finds no match and changes nothing.
        /// </summary>
        public void remove_OnTransferred(IAgentPhoneEvents_OnTransferredEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnTransferredDelegate) && (helper.m_OnTransferredDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnLogon with the same steps as every add method: lock, lazy Init, new
        /// helper, Advise, store cookie and delegate, append, then unlock in finally.
        /// </summary>
        public void add_OnLogon(IAgentPhoneEvents_OnLogonEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnLogonDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnLogon subscription. The finally block releases the lock whether the
        /// handler was found or not, and also when Unadvise or ReleaseComObject throws.
        /// </summary>
        public void remove_OnLogon(IAgentPhoneEvents_OnLogonEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnLogonDelegate) && (helper.m_OnLogonDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnLogoff. Adds from different threads are serialised by the instance lock,
        /// and the list order follows the order in which those threads acquired it.
        /// </summary>
        public void add_OnLogoff(IAgentPhoneEvents_OnLogoffEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnLogoffDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnLogoff subscription. Only the list is checked for null, because the
        /// connection point is non-null whenever the list is: Init sets both, and this method
        /// clears both.
        /// </summary>
        public void remove_OnLogoff(IAgentPhoneEvents_OnLogoffEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnLogoffDelegate) && (helper.m_OnLogoffDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnNotReady. The handler is stored after the cookie, and both are written
        /// before the lock is released, so no remove call can see the helper with its cookie unset.
        /// </summary>
        public void add_OnNotReady(IAgentPhoneEvents_OnNotReadyEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnNotReadyDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnNotReady subscription. Helpers that carry only another event's delegate
        /// are passed over by the null check, so they are never unadvised here.
        /// </summary>
        public void remove_OnNotReady(IAgentPhoneEvents_OnNotReadyEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnNotReadyDelegate) && (helper.m_OnNotReadyDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnReady. Adding the same handler to OnReady and to another event creates
        /// two separate helpers, each advised with its own cookie.
        /// </summary>
        public void add_OnReady(IAgentPhoneEvents_OnReadyEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnReadyDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnReady subscription. It unadvises only the helper whose OnReady field
        /// matched, leaving the same handler subscribed to any other event.
        /// </summary>
        public void remove_OnReady(IAgentPhoneEvents_OnReadyEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnReadyDelegate) && (helper.m_OnReadyDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnWorkNotReady. Its first add on a fresh provider is also the call that
        /// triggers the connection point lookup, if no other event has been subscribed yet.
        /// </summary>
        public void add_OnWorkNotReady(IAgentPhoneEvents_OnWorkNotReadyEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnWorkNotReadyDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnWorkNotReady subscription. If this helper is the last one in the list, the
        /// connection point is released here even though other events were subscribed and removed
        /// earlier.
        /// </summary>
        public void remove_OnWorkNotReady(IAgentPhoneEvents_OnWorkNotReadyEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnWorkNotReadyDelegate) && (helper.m_OnWorkNotReadyDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnWorkReady. Every subscription adds one entry to the shared list, so the
        /// list length equals the number of live advises across all events.
        /// </summary>
        public void add_OnWorkReady(IAgentPhoneEvents_OnWorkReadyEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnWorkReadyDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnWorkReady subscription. Because the list length equals the number of live
        /// advises, a count of 1 before removal means this Unadvise drops the last one.
        /// </summary>
        public void remove_OnWorkReady(IAgentPhoneEvents_OnWorkReadyEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnWorkReadyDelegate) && (helper.m_OnWorkReadyDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnBackInService. The connection point reference is shared by all events,
        /// so this add reuses whatever connection point an earlier add of any event obtained.
        /// </summary>
        public void add_OnBackInService(IAgentPhoneEvents_OnBackInServiceEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnBackInServiceDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnBackInService subscription. The connection point is released only through
        /// the last-helper branch of a remove, never by a remove that leaves other helpers in the
        /// list.
        /// </summary>
        public void remove_OnBackInService(IAgentPhoneEvents_OnBackInServiceEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnBackInServiceDelegate) && (helper.m_OnBackInServiceDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnOutOfService. Until the matching remove, the helper stays both advised
        /// on the connection point and referenced from the list.
        /// </summary>
        public void add_OnOutOfService(IAgentPhoneEvents_OnOutOfServiceEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnOutOfServiceDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnOutOfService subscription. A match is decided by delegate equality, not by
        /// reference, so passing the exact delegate object that was added is not required.
        /// </summary>
        public void remove_OnOutOfService(IAgentPhoneEvents_OnOutOfServiceEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnOutOfServiceDelegate) && (helper.m_OnOutOfServiceDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnMonitorStartAgent. It works like the other add methods and writes only
        /// the helper's OnMonitorStartAgent field.
        /// </summary>
        public void add_OnMonitorStartAgent(IAgentPhoneEvents_OnMonitorStartAgentEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnMonitorStartAgentDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnMonitorStartAgent subscription. The search stops at the first equal
        /// delegate, so at most one Unadvise call is made per call.
        /// </summary>
        public void remove_OnMonitorStartAgent(IAgentPhoneEvents_OnMonitorStartAgentEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnMonitorStartAgentDelegate) && (helper.m_OnMonitorStartAgentDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnMonitorStopAgent. The cookie is kept on the helper instead of in a
        /// separate table, so removing the helper from the list also discards its cookie.
        /// </summary>
        public void add_OnMonitorStopAgent(IAgentPhoneEvents_OnMonitorStopAgentEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnMonitorStopAgentDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnMonitorStopAgent subscription. Unadvise is called on the connection point
        /// held in the field, which is the same one the helper was advised on, because the field
        /// changes only once the list is empty.
        /// </summary>
        public void remove_OnMonitorStopAgent(IAgentPhoneEvents_OnMonitorStopAgentEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnMonitorStopAgentDelegate) && (helper.m_OnMonitorStopAgentDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Subscribes to OnMonitorEndedAgent. This is the same lock, lazy Init and Advise sequence
        /// as the other add methods, storing the handler in the OnMonitorEndedAgent field.
        /// </summary>
        public void add_OnMonitorEndedAgent(IAgentPhoneEvents_OnMonitorEndedAgentEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();
                IAgentPhoneEvents_SinkHelper helper = new IAgentPhoneEvents_SinkHelper();
                int cookie;

                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnMonitorEndedAgentDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes one OnMonitorEndedAgent subscription. Like every remove, it leaves the list and
        /// the connection point both set, or both null when the removed helper was the last one.
        /// </summary>
        public void remove_OnMonitorEndedAgent(IAgentPhoneEvents_OnMonitorEndedAgentEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    int cbEventSinks = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cbEventSinks; i++)
                    {
                        IAgentPhoneEvents_SinkHelper helper = (IAgentPhoneEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((null != helper.m_OnMonitorEndedAgentDelegate) && (helper.m_OnMonitorEndedAgentDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cbEventSinks <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Takes the event source and casts it to the connection point container. The cast throws
        /// InvalidCastException if the object does not implement that interface, so no provider is
        /// returned without a container. The connection point is not looked up until the first add.
        /// </summary>
        public IAgentPhoneEvents_EventProvider(object obj)
        {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)obj;
        }

        /// <summary>
        /// Calls Finalize on this instance directly, then tells the garbage collector not to run it
        /// again, so disposal and finalization go through one cleanup path and the collector does
        /// not repeat it.
        /// </summary>
        public void Dispose()
        {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }
}
