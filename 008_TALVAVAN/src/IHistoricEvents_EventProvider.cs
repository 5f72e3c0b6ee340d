/*
 * Connects four events of a COM history source to .NET delegates: new item, changed item, deleted
 * item and request status. Construction only casts and stores the container. The connection point
 * and sink list are created on the first add, under a lock on the instance. Each subscription is a
 * separate sink helper, advised with its own cookie and kept in one list shared by all four
 * events. A remove unadvises a single matching sink and, when that sink was the last in the list,
 * releases the connection point and clears both fields so that a later add starts over.
 */
namespace TALVAVAN
{
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    
    
    [ComVisible(false)]
    internal sealed partial class IHistoricEvents_EventProvider : TALVAVAN.IHistoricEvents_Event, System.IDisposable
    {
        
        /// <summary>
        /// Stays set for the provider's whole lifetime, because Init may be run again after a full
        /// release and needs it each time.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Shared by the four events. It is null whenever the connection point is null, since Init
        /// sets both and the removal path clears both.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null means nothing is currently advised; each add method checks this before deciding to
        /// call Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Looks up the connection point for the interface ID held in the byte array below and
        /// starts a new, empty sink list. Callers hold the instance lock and call it only while the
        /// connection point is null.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmpConnectionPoint = null;
            System.Guid tmpIID = new System.Guid(new byte[] {
                        66,
                        113,
                        69,
                        52,
                        66,
                        184,
                        211,
                        17,
                        146,
                        61,
                        0,
                        8,
                        199,
                        153,
                        235,
                        177});
            // A failure here throws before either field is assigned, so the provider stays
            // uninitialised and a later add can retry.
            m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
            m_ConnectionPoint = ((System.Runtime.InteropServices.ComTypes.IConnectionPoint)(tmpConnectionPoint));
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Subscribes a new-item handler with a fresh sink. Registering one handler twice gives two
        /// sinks and two calls per event.
        /// </summary>
        public void add_OnHistoNewItem(TALVAVAN.IHistoricEvents_OnHistoNewItemEventHandler handler)
        {
            // This lock is shared with every other add and remove on the instance, so a concurrent
            // remove cannot release the connection point between the null check and Advise.
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                TALVAVAN.IHistoricEvents_SinkHelper tmpSinkHelper = new TALVAVAN.IHistoricEvents_SinkHelper();
                int tmpCookie = 0;
                // The returned cookie is the connection point's only handle for this sink, and the
                // remove methods pass it back to Unadvise.
                this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpCookie);
                tmpSinkHelper.m_dwCookie = tmpCookie;
                tmpSinkHelper.m_OnHistoNewItemDelegate = handler;
                // The sink is stored only after Advise has succeeded, so the list holds only sinks
                // the source knows about.
                this.m_aEventSinkHelpers.Add(tmpSinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes the first sink whose new-item delegate equals handler. An unknown handler, or a
        /// call before any add, leaves the state as it was.
        /// </summary>
        public void remove_OnHistoNewItem(TALVAVAN.IHistoricEvents_OnHistoNewItemEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Null before any add and after a full release; both cases are treated as having
                // nothing to remove.
                if ((this.m_aEventSinkHelpers != null))
                {
                    int tmpCount = this.m_aEventSinkHelpers.Count;
                    int tmpIndex = 0;
                    if ((0 < tmpCount))
                    {
                        do
                        {
                            TALVAVAN.IHistoricEvents_SinkHelper tmpSinkHelper = ((TALVAVAN.IHistoricEvents_SinkHelper)(this.m_aEventSinkHelpers[tmpIndex]));
                            // Sinks belonging to the other history events hold null in this field
                            // and are passed over.
                            if (((tmpSinkHelper.m_OnHistoNewItemDelegate != null) 
                                        && tmpSinkHelper.m_OnHistoNewItemDelegate.Equals(handler)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(tmpIndex);
                                this.m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
                                if ((tmpCount > 1))
                                {
                                    break;
                                }
                                // Runs only when the list held exactly one sink. The connection
                                // point is released and both fields are set to null, so the
                                // provider goes back to its state before the first add.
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
        /// Subscribes a changed-item handler; apart from the delegate field it fills, the steps
        /// match the new-item subscription.
        /// </summary>
        public void add_OnHistoChangeItem(TALVAVAN.IHistoricEvents_OnHistoChangeItemEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                TALVAVAN.IHistoricEvents_SinkHelper tmpSinkHelper = new TALVAVAN.IHistoricEvents_SinkHelper();
                int tmpCookie = 0;
                this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpCookie);
                tmpSinkHelper.m_dwCookie = tmpCookie;
                tmpSinkHelper.m_OnHistoChangeItemDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmpSinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Matches on the changed-item delegate field only, and removes at most one sink per call.
        /// </summary>
        public void remove_OnHistoChangeItem(TALVAVAN.IHistoricEvents_OnHistoChangeItemEventHandler handler)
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
                            TALVAVAN.IHistoricEvents_SinkHelper tmpSinkHelper = ((TALVAVAN.IHistoricEvents_SinkHelper)(this.m_aEventSinkHelpers[tmpIndex]));
                            // A sink added for another history event is never removed here, even
                            // if it holds an equal delegate in its own field.
                            if (((tmpSinkHelper.m_OnHistoChangeItemDelegate != null) 
                                        && tmpSinkHelper.m_OnHistoChangeItemDelegate.Equals(handler)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(tmpIndex);
                                this.m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
                                if ((tmpCount > 1))
                                {
                                    break;
                                }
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
        /// Subscribes a deleted-item handler, calling Init first when no sink is currently advised.
        /// </summary>
        public void add_OnHistoDeleteItem(TALVAVAN.IHistoricEvents_OnHistoDeleteItemEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                TALVAVAN.IHistoricEvents_SinkHelper tmpSinkHelper = new TALVAVAN.IHistoricEvents_SinkHelper();
                int tmpCookie = 0;
                this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpCookie);
                tmpSinkHelper.m_dwCookie = tmpCookie;
                tmpSinkHelper.m_OnHistoDeleteItemDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmpSinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one deleted-item sink. Leaving the loop right after RemoveAt keeps later list
        /// indices from shifting under it.
        /// </summary>
        public void remove_OnHistoDeleteItem(TALVAVAN.IHistoricEvents_OnHistoDeleteItemEventHandler handler)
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
                            TALVAVAN.IHistoricEvents_SinkHelper tmpSinkHelper = ((TALVAVAN.IHistoricEvents_SinkHelper)(this.m_aEventSinkHelpers[tmpIndex]));
                            if (((tmpSinkHelper.m_OnHistoDeleteItemDelegate != null) 
                                        && tmpSinkHelper.m_OnHistoDeleteItemDelegate.Equals(handler)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(tmpIndex);
                                this.m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
                                if ((tmpCount > 1))
                                {
                                    break;
                                }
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
        /// Subscribes a request status handler on the shared connection point, with a sink and
        /// cookie of its own.
        /// </summary>
        public void add_OnRequestStatus(TALVAVAN.IHistoricEvents_OnRequestStatusEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                TALVAVAN.IHistoricEvents_SinkHelper tmpSinkHelper = new TALVAVAN.IHistoricEvents_SinkHelper();
                int tmpCookie = 0;
                this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpCookie);
                tmpSinkHelper.m_dwCookie = tmpCookie;
                tmpSinkHelper.m_OnRequestStatusDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmpSinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one request status sink. It releases the connection point only if that sink was
        /// the last subscription of any kind.
        /// </summary>
        public void remove_OnRequestStatus(TALVAVAN.IHistoricEvents_OnRequestStatusEventHandler handler)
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
                            TALVAVAN.IHistoricEvents_SinkHelper tmpSinkHelper = ((TALVAVAN.IHistoricEvents_SinkHelper)(this.m_aEventSinkHelpers[tmpIndex]));
                            if (((tmpSinkHelper.m_OnRequestStatusDelegate != null) 
                                        && tmpSinkHelper.m_OnRequestStatusDelegate.Equals(handler)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(tmpIndex);
                                this.m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
                                if ((tmpCount > 1))
                                {
                                    break;
                                }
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
        /// The cast throws if the wrapped object is not a connection point container. Nothing is
        /// advised until the first add call.
        /// </summary>
        public IHistoricEvents_EventProvider(object RCWObj)
        {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(RCWObj));
        }
        
        /// <summary>
        /// Runs Finalize directly, then tells the garbage collector to skip finalization for this
        /// instance.
        /// </summary>
        public void Dispose()
        {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }
}
