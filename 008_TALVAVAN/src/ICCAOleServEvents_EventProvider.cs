/*
 * Bridges a COM object's outgoing event interface to .NET delegates for four events: quit,
 * visibility, server status and OnXDelay. The constructor only stores the object's connection
 * point container. The first add call runs Init, which finds the connection point by interface ID
 * and creates the sink list that all four events share. Each add advises a new sink helper and
 * keeps its cookie; each remove unadvises one matching sink and releases the connection point once
 * the list would be empty. All add and remove calls lock on the instance.
 */
namespace TALVAVAN
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    
    
    [ComVisible(false)]
    internal sealed partial class ICCAOleServEvents_EventProvider : TALVAVAN.ICCAOleServEvents_Event, System.IDisposable
    {
        
        /// <summary>
        /// Set by the constructor and never replaced; Init asks it for the connection point each
        /// time the subscription is rebuilt.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// One list holds the sinks for all four events, so its count covers every kind of
        /// subscription. It is null before the first add and again after the last remove.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null before the first add and after the last sink is removed; the add methods treat null
        /// as the signal to call Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Finds the connection point for the event interface whose IID is built from the sixteen
        /// bytes below, then starts an empty sink list. It runs only under the instance lock and
        /// only while the connection point is null, so it never throws away a list that still holds
        /// live sinks.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmpConnectionPoint = null;
            System.Guid tmpIID = new System.Guid(new byte[] {
                        243,
                        99,
                        158,
                        185,
                        9,
                        143,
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
            m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
            m_ConnectionPoint = ((System.Runtime.InteropServices.ComTypes.IConnectionPoint)(tmpConnectionPoint));
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Subscribes one quit handler through its own sink. Adding the same handler twice creates
        /// two sinks, so it runs twice per event until it has been removed twice.
        /// </summary>
        public void add_OnQuit(TALVAVAN.ICCAOleServEvents_OnQuitEventHandler handler)
        {
            // Taking the same lock as the remove methods makes the null check, Init and the list
            // update one atomic step.
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                TALVAVAN.ICCAOleServEvents_SinkHelper tmpSinkHelper = new TALVAVAN.ICCAOleServEvents_SinkHelper();
                int tmpCookie = 0;
                // The cookie identifies this sink to the connection point, and Unadvise accepts
                // nothing else, so it is stored on the helper.
                this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpCookie);
                tmpSinkHelper.m_dwCookie = tmpCookie;
                tmpSinkHelper.m_OnQuitDelegate = handler;
                // If Advise threw, the sink never reaches the list, so no remove will later try to
                // unadvise it.
                this.m_aEventSinkHelpers.Add(tmpSinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first sink whose quit delegate equals handler. If the handler was never
        /// added, or no add has happened yet, nothing changes.
        /// </summary>
        public void remove_OnQuit(TALVAVAN.ICCAOleServEvents_OnQuitEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    // Taken before the removal, so a value of 1 means the list is empty
                    // afterwards. Example: one quit sink and one visibility sink give 2, so
                    // removing the quit sink keeps the connection point alive for the visibility
                    // sink.
                    int tmpCount = this.m_aEventSinkHelpers.Count;
                    int tmpIndex = 0;
                    if ((0 < tmpCount))
                    {
                        do
                        {
                            TALVAVAN.ICCAOleServEvents_SinkHelper tmpSinkHelper = ((TALVAVAN.ICCAOleServEvents_SinkHelper)(this.m_aEventSinkHelpers[tmpIndex]));
                            // Sinks added for the other events leave this field null, so they are
                            // skipped even though they sit in the same list.
                            if (((tmpSinkHelper.m_OnQuitDelegate != null) 
                                        && tmpSinkHelper.m_OnQuitDelegate.Equals(handler)))
                            {
                                // The loop breaks right after RemoveAt, so the shift of later
                                // indices never matters.
                                this.m_aEventSinkHelpers.RemoveAt(tmpIndex);
                                this.m_ConnectionPoint.Unadvise(tmpSinkHelper.m_dwCookie);
                                if ((tmpCount > 1))
                                {
                                    break;
                                }
                                // Reached only when the removed sink was the last one. Releasing
                                // the connection point and clearing both fields makes the next add
                                // run Init and get a fresh connection point.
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
        /// Uses the same subscribe sequence as the quit event, but stores the handler in the sink's
        /// visibility delegate field.
        /// </summary>
        public void add_OnVisible(TALVAVAN.ICCAOleServEvents_OnVisibleEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                TALVAVAN.ICCAOleServEvents_SinkHelper tmpSinkHelper = new TALVAVAN.ICCAOleServEvents_SinkHelper();
                int tmpCookie = 0;
                this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpCookie);
                tmpSinkHelper.m_dwCookie = tmpCookie;
                tmpSinkHelper.m_OnVisibleDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmpSinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Works like the quit removal but matches only on the visibility delegate field.
        /// </summary>
        public void remove_OnVisible(TALVAVAN.ICCAOleServEvents_OnVisibleEventHandler handler)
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
                            TALVAVAN.ICCAOleServEvents_SinkHelper tmpSinkHelper = ((TALVAVAN.ICCAOleServEvents_SinkHelper)(this.m_aEventSinkHelpers[tmpIndex]));
                            if (((tmpSinkHelper.m_OnVisibleDelegate != null) 
                                        && tmpSinkHelper.m_OnVisibleDelegate.Equals(handler)))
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
        /// Subscribes a server status handler. Its sink has its own cookie, so unadvising it later
        /// does not touch sinks for other events.
        /// </summary>
        public void add_OnServersStatus(TALVAVAN.ICCAOleServEvents_OnServersStatusEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                TALVAVAN.ICCAOleServEvents_SinkHelper tmpSinkHelper = new TALVAVAN.ICCAOleServEvents_SinkHelper();
                int tmpCookie = 0;
                this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpCookie);
                tmpSinkHelper.m_dwCookie = tmpCookie;
                tmpSinkHelper.m_OnServersStatusDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmpSinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// When several equal handlers are registered, each call removes only the earliest one in
        /// the list.
        /// </summary>
        public void remove_OnServersStatus(TALVAVAN.ICCAOleServEvents_OnServersStatusEventHandler handler)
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
                            TALVAVAN.ICCAOleServEvents_SinkHelper tmpSinkHelper = ((TALVAVAN.ICCAOleServEvents_SinkHelper)(this.m_aEventSinkHelpers[tmpIndex]));
                            if (((tmpSinkHelper.m_OnServersStatusDelegate != null) 
                                        && tmpSinkHelper.m_OnServersStatusDelegate.Equals(handler)))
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
        /// Subscribes an OnXDelay handler on the shared connection point, calling Init first if no
        /// sink currently exists.
        /// </summary>
        public void add_OnXDelay(TALVAVAN.ICCAOleServEvents_OnXDelayEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                TALVAVAN.ICCAOleServEvents_SinkHelper tmpSinkHelper = new TALVAVAN.ICCAOleServEvents_SinkHelper();
                int tmpCookie = 0;
                this.m_ConnectionPoint.Advise(tmpSinkHelper, out tmpCookie);
                tmpSinkHelper.m_dwCookie = tmpCookie;
                tmpSinkHelper.m_OnXDelayDelegate = handler;
                this.m_aEventSinkHelpers.Add(tmpSinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one OnXDelay subscription. It releases the connection point only when that sink
        /// was the only one left of any kind.
        /// </summary>
        public void remove_OnXDelay(TALVAVAN.ICCAOleServEvents_OnXDelayEventHandler handler)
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
                            TALVAVAN.ICCAOleServEvents_SinkHelper tmpSinkHelper = ((TALVAVAN.ICCAOleServEvents_SinkHelper)(this.m_aEventSinkHelpers[tmpIndex]));
                            if (((tmpSinkHelper.m_OnXDelayDelegate != null) 
                                        && tmpSinkHelper.m_OnXDelayDelegate.Equals(handler)))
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
        /// The cast to IConnectionPointContainer throws if the wrapped COM object does not expose
        /// that interface. No connection is made here, so a provider that never gets an add call
        /// never advises the source.
        /// </summary>
        public ICCAOleServEvents_EventProvider(object RCWObj)
        {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(RCWObj));
        }
        
        /// <summary>
        /// Calls Finalize directly, then suppresses finalization so the garbage collector does not
        /// call it a second time for this instance.
        /// </summary>
        public void Dispose()
        {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }
}
