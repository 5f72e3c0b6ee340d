/*
 * Connects a COM statistics source's property change event to .NET delegates. The constructor
 * stores the connection point container. The first add runs Init, which finds the connection point
 * and creates the sink list. Each add advises a new sink, keeps its cookie and stores the
 * delegate. Each remove unadvises the first matching sink, and once the last sink is removed it
 * releases the connection point so a later add starts over. Both operations lock on the instance.
 */
namespace TALVAVAN
{
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    
    
    [ComVisible(false)]
    internal sealed partial class IStatisticsEvents_EventProvider : TALVAVAN.IStatisticsEvents_Event, System.IDisposable
    {
        
        /// <summary>
        /// Kept for the provider's lifetime so that Init can look up the connection point again
        /// after a full release.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Null before the first add and after the last remove; it is set and cleared together with
        /// the connection point.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Finds the connection point for the interface ID held in the byte array below and starts
        /// an empty sink list. It is called only under the lock and only while the connection point
        /// is null.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmpConnectionPoint = null;
            System.Guid tmpIID = new System.Guid(new byte[] {
                        103,
                        128,
                        73,
                        148,
                        126,
                        183,
                        211,
                        17,
                        146,
                        58,
                        0,
                        8,
                        199,
                        153,
                        235,
                        177});
            m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
            m_ConnectionPoint = ((System.Runtime.InteropServices.ComTypes.IConnectionPoint)(tmpConnectionPoint));
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Each call advises its own sink, so adding the same handler twice causes two calls per
        /// event.
        /// </summary>
        public void add_OnPropertyChanges(TALVAVAN.IStatisticsEvents_OnPropertyChangesEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                TALVAVAN.IStatisticsEvents_SinkHelper tmpSinkHelper = new TALVAVAN.IStatisticsEvents_SinkHelper();
                int tmpCookie = 0;
                // The cookie returned here is what Unadvise needs later, so it is stored on the
                // sink before the sink is added to the list.
                this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpCookie);
                tmpSinkHelper.m_dwCookie = tmpCookie;
                tmpSinkHelper.m_OnPropertyChangesDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmpSinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes at most one sink per call, the first whose delegate equals handler; an unknown
        /// handler changes nothing.
        /// </summary>
        public void remove_OnPropertyChanges(TALVAVAN.IStatisticsEvents_OnPropertyChangesEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int tmpCount = this.m_aEventSinkHelpers.Count;
                    int tmpIndex = 0;
                    if ((0 < tmpCount))
                    {
                        do
                        {
                            TALVAVAN.IStatisticsEvents_SinkHelper tmpSinkHelper = ((TALVAVAN.IStatisticsEvents_SinkHelper)(this.m_aEventSinkHelpers[tmpIndex]));
                            if (((tmpSinkHelper.m_OnPropertyChangesDelegate != null) 
                                        && tmpSinkHelper.m_OnPropertyChangesDelegate.Equals(handler)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(tmpIndex);
                                this.m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
                                if ((tmpCount > 1))
                                {
                                    break;
                                }
                                // Releasing the connection point and clearing both fields means
                                // the next add calls Init again.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            tmpIndex = (tmpIndex + 1);
                        }
                        while ((tmpIndex < tmpCount));
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// The cast throws if the wrapped object is not a connection point container; no connection
        /// is made until the first add.
        /// </summary>
        public IStatisticsEvents_EventProvider(object RCWObj)
        {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(RCWObj));
        }
        
        /// <summary>
        /// Calls Finalize directly, then suppresses finalization so it is not run a second time.
        /// </summary>
        public void Dispose()
        {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }
}
