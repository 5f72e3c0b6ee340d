namespace TALVAVAN {
    internal sealed partial class IAgentStatisticsEvents_EventProvider : IAgentStatisticsEvents_Event, System.IDisposable {
        
        // A reference to the server's connection point container.
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        // A collection of helpers that wrap each sink and its cookie.
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        // A reference to the server's connection point for the sink.
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        // The event provider must query for the connection point when
        // the first event sink subscribes to the event. This method
        // initializes the event provider resources when the first sink
        // adds a delegate to the multicast delegate chain.
        private void Init() {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pConnectionPoint = null;
            System.Guid g = new System.Guid(new byte[] {
                        154,
                        99,
                        190,
                        164,
                        91,
                        146,
                        209,
                        17,
                        144,
                        114,
                        0,
                        96,
                        8,
                        113,
                        150,
                        9});
            // A failing HRESULT throws here, before m_ConnectionPoint is set, so a later
            // subscriber retries Init.
            m_ConnectionPointContainer.FindConnectionPoint(ref g, out pConnectionPoint);
            m_ConnectionPoint = ((System.Runtime.InteropServices.ComTypes.IConnectionPoint)(pConnectionPoint));
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        // This method adds the subscriber's event delegate to the
        // event provider's multicast event chain and advises the client's
        // connection point.
        public void add_OnStatistics(IAgentStatisticsEvents_OnStatisticsEventHandler handler) {
            int cookie;
            // Locking on this serializes adds and removes against the shared list and connection
            // point.
            System.Threading.Monitor.Enter(this);
            try {
                // Initialize the eventprovider if this is the first subscriber.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                // Create a new helper that holds the callback.
                IAgentStatisticsEvents_SinkHelper sinkHelper = new IAgentStatisticsEvents_SinkHelper();
                // Advise runs before the helper is stored. If it throws, the list is unchanged,
                // while the connection point from Init is kept.
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                // The cookie is the only key Unadvise accepts when this subscriber is removed.
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnStatisticsDelegate = handler;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        // This method removes the sink from the event provider's event chain.
        public void remove_OnStatistics(IAgentStatisticsEvents_OnStatisticsEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                int index = -1;
                // The list is null before the first subscriber and after the last one leaves, so
                // removal then does nothing.
                if ((m_aEventSinkHelpers != null)) {
                    int i, count = m_aEventSinkHelpers.Count;
                    for (i = 0; (i < count); i = (i + 1)) {
                        IAgentStatisticsEvents_SinkHelper sinkHelper;
                        sinkHelper = ((IAgentStatisticsEvents_SinkHelper)(m_aEventSinkHelpers[i]));
                        // Matching uses delegate equality and stops at the first hit, so a handler
                        // added twice needs two removals. A handler that was never added is
                        // ignored.
                        if (((sinkHelper.m_OnStatisticsDelegate != null) 
                                    && sinkHelper.m_OnStatisticsDelegate.Equals(handler))) {
                            m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // count was read before RemoveAt, so a value above 1 means other
                            // helpers still remain. Only the last remaining subscriber reaches the
                            // release below.
                            if ((count > 1)) {
                                break;
                            }
                            // Release the connection point.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            // Clearing both fields makes the next add_OnStatistics call Init
                            // again.
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        // The class constructor.
        public IAgentStatisticsEvents_EventProvider(object pObject) {
            // The cast throws if pObject does not expose IConnectionPointContainer.
            m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(pObject));
        }
        
        public void Dispose() {
            Finalize();
            System.GC.SuppressFinalize(this);
        }
    }
}
