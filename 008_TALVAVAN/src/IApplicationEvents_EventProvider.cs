/*
 * Turns COM connection-point subscriptions into add/remove event accessors. The constructor keeps
 * the source object as a connection-point container. The first add looks up one connection point
 * and starts an empty list of sink helpers. Each add advises a new sink helper that holds just
 * that handler and the cookie the source returned, so every subscription is its own COM advise.
 * Each remove unadvises the first helper holding an equal delegate. Removing the sole remaining
 * helper releases the connection point and drops the list, which returns the provider to its
 * starting state. All accessors lock on the instance, so adds and removes run one at a time.
 */
#pragma warning disable 1591

namespace TALVAVAN
{
	using System.Runtime.InteropServices;

	internal sealed partial class IApplicationEvents_EventProvider : IApplicationEvents_Event, System.IDisposable
	{
		/// <summary>
		/// Set only by the constructor; Init asks it for the connection point each time the
		/// provider starts from the empty state.
		/// </summary>
		private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
		/// <summary>
		/// Helpers for every event kind share this list. It is null before the first add and again
		/// after the last removal, and the remove methods test for that null to do nothing.
		/// </summary>
		private System.Collections.ArrayList m_aEventSinkHelpers;

		/// <summary>
		/// Null means no subscription is live; the add methods test it to decide whether Init must
		/// run first.
		/// </summary>
		private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

		/// <summary>
		/// Runs under the instance lock from an add method, before Advise, because both the
		/// connection point and the helper list start out null.
		/// </summary>
		private void  Init()
		{
			System.Runtime.InteropServices.ComTypes.IConnectionPoint cp = null;
            // The identifier of the outgoing interface requested from the container; it must match
            // the interface the sink helper implements for Advise to succeed.
            System.Guid tmp = new System.Guid(
                new byte[] { 5, 3, 146, 149, 250, 122, 211, 17, 146, 188, 0, 8, 199, 153, 235, 177 });
			m_ConnectionPointContainer.FindConnectionPoint(ref tmp, out cp);
			m_ConnectionPoint = cp;

			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}


		/// <summary>
		/// Adding the same handler twice advises two helpers, so it fires twice until it is removed
		/// twice. A null handler is still advised but can never be removed, because matching skips
		/// null delegates.
		/// </summary>
		public  void  add_OnQuit(IApplicationEvents_OnQuitEventHandler Event_Renamed)
		{
			// Holding the lock keeps Init, Advise and the list update together, so another
			// accessor cannot see a half-built state.
			System.Threading.Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				IApplicationEvents_SinkHelper helper = new IApplicationEvents_SinkHelper();
				int cookie;
                // Advise runs before the helper is stored; if it throws, the helper never enters
                // the list and the finally block still releases the lock.
                m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnQuitDelegate = Event_Renamed;
				m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				System.Threading.Monitor.Exit(this);
			}
		}


		/// <summary>
		/// Unadvises the first helper whose OnQuit delegate equals the argument, where
		/// Delegate.Equals compares target and method. An unknown handler, a null handler, or a
		/// call before any add changes nothing.
		/// </summary>
		public  void  remove_OnQuit(IApplicationEvents_OnQuitEventHandler Event_Renamed)
		{
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						// len is read before RemoveAt shrinks the list; the break right after the
						// removal keeps the stale bound from indexing the shorter list.
						int len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; ++i)
						{
							IApplicationEvents_SinkHelper helper = (IApplicationEvents_SinkHelper) m_aEventSinkHelpers[i];

							if (helper.m_OnQuitDelegate != null && helper.m_OnQuitDelegate.Equals(Event_Renamed))
							{
								m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								// len counts helpers of every event kind, so the release happens
								// only for the very last helper. For example, with an OnQuit and
								// an OnVisible handler added, removing OnQuit sees len 2 and keeps
								// the connection; removing OnVisible then sees len 1 and releases
								// it.
								if (len == 1)
								{
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									// Clearing both fields makes the next add call Init, which
									// looks up a new connection point and starts a fresh list.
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
		}

		/// <summary>
		/// Same steps as add_OnQuit, but the handler is stored in the helper's server-status slot.
		/// </summary>
		public  void  add_OnServerStatus(IApplicationEvents_OnServerStatusEventHandler Event_Renamed)
		{
			System.Threading.Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				IApplicationEvents_SinkHelper helper = new IApplicationEvents_SinkHelper();
				int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnServerStatusDelegate = Event_Renamed;
				m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				System.Threading.Monitor.Exit(this);
			}
		}


		/// <summary>
		/// Only helpers whose server-status slot holds an equal delegate can match; helpers added
		/// for other events are skipped.
		/// </summary>
		public  void  remove_OnServerStatus(IApplicationEvents_OnServerStatusEventHandler Event_Renamed)
		{
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; ++i)
						{
							IApplicationEvents_SinkHelper helper = (IApplicationEvents_SinkHelper) m_aEventSinkHelpers[i];

							if (helper.m_OnServerStatusDelegate != null && helper.m_OnServerStatusDelegate.Equals(Event_Renamed))
							{
								m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								if (len == 1)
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
		}

		/// <summary>
		/// Each call advises a separate helper, even when a helper for another event already
		/// exists.
		/// </summary>
		public  void  add_OnVisible(IApplicationEvents_OnVisibleEventHandler Event_Renamed)
		{
			System.Threading.Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				IApplicationEvents_SinkHelper helper = new IApplicationEvents_SinkHelper();
				int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnVisibleDelegate = Event_Renamed;
				m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				System.Threading.Monitor.Exit(this);
			}
		}


		public  void  remove_OnVisible(IApplicationEvents_OnVisibleEventHandler Event_Renamed)
		{
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; ++i)
						{
							IApplicationEvents_SinkHelper helper = (IApplicationEvents_SinkHelper) m_aEventSinkHelpers[i];

							if (helper.m_OnVisibleDelegate != null && helper.m_OnVisibleDelegate.Equals(Event_Renamed))
							{
								m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								if (len == 1)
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
		}

		/// <summary>
		/// Same steps as the other add accessors, with the handler kept in the language-set slot.
		/// </summary>
		public  void  add_OnNewLanguageSet(IApplicationEvents_OnNewLanguageSetEventHandler Event_Renamed)
		{
			System.Threading.Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				IApplicationEvents_SinkHelper helper = new IApplicationEvents_SinkHelper();
				int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnNewLanguageSetDelegate = Event_Renamed;
				m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				System.Threading.Monitor.Exit(this);
			}
		}


		public  void  remove_OnNewLanguageSet(IApplicationEvents_OnNewLanguageSetEventHandler Event_Renamed)
		{
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						int len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; ++i)
						{
							IApplicationEvents_SinkHelper helper = (IApplicationEvents_SinkHelper) m_aEventSinkHelpers[i];

							if (helper.m_OnNewLanguageSetDelegate != null && helper.m_OnNewLanguageSetDelegate.Equals(Event_Renamed))
							{
								m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								if (len == 1)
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
		}

		/// <summary>
		/// The cast throws InvalidCastException if the object is not a connection-point container;
		/// no connection point is looked up until the first add.
		/// </summary>
		public IApplicationEvents_EventProvider(object ConnectionPointContainer)
		{
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer) ConnectionPointContainer;
		}

		public void  Dispose()
		{
			// Suppressing finalization after the explicit call stops the garbage collector from
			// running the finalizer again for this instance.
			Finalize();
			System.GC.SuppressFinalize(this);
		}
	}
}
