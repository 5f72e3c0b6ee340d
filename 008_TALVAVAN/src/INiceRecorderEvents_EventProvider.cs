/*
 * Exposes the recorder's COM connection-point events as add/remove accessors. The first add looks
 * up one connection point. Each add advises its own sink helper, which holds one handler and its
 * cookie. Each remove unadvises the first helper with an equal delegate. When the last helper of
 * either kind is removed, the connection point is released and the list is dropped, so a later add
 * starts over. All accessors lock on the instance.
 */
#pragma warning disable 1591

namespace TALVAVAN
{
	using System.Runtime.InteropServices;
	internal sealed partial class INiceRecorderEvents_EventProvider : INiceRecorderEvents_Event, System.IDisposable
	{
		private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
		/// <summary>
		/// Shared by the start and stop helpers; it is null before the first add and after the last
		/// removal.
		/// </summary>
		private System.Collections.ArrayList m_aEventSinkHelpers;

		/// <summary>
		/// Null means no subscription is live; the add methods run Init when they find it null.
		/// </summary>
		private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

		private void  Init()
		{
			System.Runtime.InteropServices.ComTypes.IConnectionPoint cp = null;
            // The identifier of the outgoing interface requested from the container; it must match
            // the sink helper's interface for Advise to succeed.
            System.Guid tmp = new System.Guid(
                new byte[] { 211, 205, 32, 231, 195, 189, 211, 17, 146, 80, 0, 8, 199, 153, 235, 177 });
			m_ConnectionPointContainer.FindConnectionPoint(ref tmp, out cp);
			m_ConnectionPoint = cp;

			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}


		/// <summary>
		/// Each call advises a separate helper, so a handler added twice is called twice and needs
		/// two removes.
		/// </summary>
		public  void  add_OnNiceStartRecordPossible(INiceRecorderEvents_OnNiceStartRecordPossibleEventHandler Event_Renamed)
		{
			System.Threading.Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				INiceRecorderEvents_SinkHelper helper = new INiceRecorderEvents_SinkHelper();
				int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnNiceStartRecordPossibleDelegate = Event_Renamed;
				m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				System.Threading.Monitor.Exit(this);
			}
		}


		public  void  remove_OnNiceStartRecordPossible(INiceRecorderEvents_OnNiceStartRecordPossibleEventHandler Event_Renamed)
		{
			{
				System.Threading.Monitor.Enter(this);
				try
				{
					if (m_aEventSinkHelpers != null)
					{
						// The count includes helpers of both event kinds and is read before
						// RemoveAt; the break after the removal keeps the loop from indexing past
						// the shortened list.
						int len = m_aEventSinkHelpers.Count;
						for (int i = 0; i < len; ++i)
						{
							INiceRecorderEvents_SinkHelper helper = (INiceRecorderEvents_SinkHelper) m_aEventSinkHelpers[i];

							if (helper.m_OnNiceStartRecordPossibleDelegate != null && helper.m_OnNiceStartRecordPossibleDelegate.Equals(Event_Renamed))
							{
								m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								// The release happens only when the removed helper was the only
								// one left; otherwise the connection stays open for the remaining
								// handlers.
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
		/// Same steps as the start accessor, but the handler goes into the helper's stop slot.
		/// </summary>
		public  void  add_OnNiceStopRecordPossible(INiceRecorderEvents_OnNiceStopRecordPossibleEventHandler Event_Renamed)
		{
			System.Threading.Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				INiceRecorderEvents_SinkHelper helper = new INiceRecorderEvents_SinkHelper();
				int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
				helper.m_dwCookie = cookie;
				helper.m_OnNiceStopRecordPossibleDelegate = Event_Renamed;
				m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				System.Threading.Monitor.Exit(this);
			}
		}


		/// <summary>
		/// Null handlers never match, so removing null or an unknown handler leaves the
		/// subscriptions unchanged.
		/// </summary>
		public  void  remove_OnNiceStopRecordPossible(INiceRecorderEvents_OnNiceStopRecordPossibleEventHandler Event_Renamed)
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
							INiceRecorderEvents_SinkHelper helper = (INiceRecorderEvents_SinkHelper) m_aEventSinkHelpers[i];

							if (helper.m_OnNiceStopRecordPossibleDelegate != null && helper.m_OnNiceStopRecordPossibleDelegate.Equals(Event_Renamed))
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

		public INiceRecorderEvents_EventProvider(object ConnectionPointContainer)
		{
            // The cast fails with InvalidCastException if the object is not a connection-point
            // container.
            m_ConnectionPointContainer = 
                (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)ConnectionPointContainer;
		}

		public void  Dispose()
		{
			// Suppressing finalization after the explicit call stops the garbage collector from
			// running the finalizer a second time.
			Finalize();
			System.GC.SuppressFinalize(this);
		}
	}
}
