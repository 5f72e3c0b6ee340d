/*
 * Connects .NET event handlers to a COM event source through that source's connection point for
 * one event interface. The constructor holds the source only through a weak reference. The first
 * add_ accessor calls Init, which asks the source for the connection point and creates the list of
 * sink helpers. Each add_ accessor advises a new sink helper that carries one delegate and keeps
 * it in the list, and each remove_ accessor unadvises the first helper whose delegate for that
 * event equals the handler. When the last helper is removed, the connection point is released and
 * both fields are nulled, so a later add starts again from Init.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;
namespace SelneNo
{
	internal sealed partial class _IApplicationEvents_EventProvider : _IApplicationEvents_Event, IDisposable
	{
		/// <summary>
		/// Held weakly so this provider does not keep the source alive. Init reads Target, so the
		/// source must still be reachable when the first handler is added; otherwise Target is null
		/// and the call on it throws.
		/// </summary>
		private WeakReference m_wkConnectionPointContainer;
		/// <summary>
		/// One sink helper per added handler, in the order added. It is null before the first add
		/// and again after the last remove, and the remove_ accessors read null as nothing to
		/// remove.
		/// </summary>
		private ArrayList m_aEventSinkHelpers;
		/// <summary>
		/// Null means not connected. The add_ accessors test this field, not the list, to decide
		/// whether Init must run.
		/// </summary>
		private IConnectionPoint m_ConnectionPoint;
		/// <summary>
		/// Looks up the connection point for the event interface given by the GUID below and starts
		/// an empty helper list. Callers run it only under the lock and only while
		/// m_ConnectionPoint is null, and the list is also null then, so no advised helpers are
		/// ever dropped by it.
		/// </summary>
		private void Init()
		{
			IConnectionPoint a = null;
			// Interface ID of the outgoing event interface, built from its 16 raw bytes.
			// FindConnectionPoint takes it by ref, matching its COM signature.
			Guid riid = new Guid(new byte[16]
			{
				53,
				221,
				95,
				20,
				51,
				64,
				241,
				71,
				132,
				44,
				50,
				109,
				89,
				139,
				105,
				124
			});
			((IConnectionPointContainer)m_wkConnectionPointContainer.Target).FindConnectionPoint(ref riid, out a);
			// The connection point is stored only after the lookup returns, and the list is
			// created after that. A lookup that throws therefore leaves both fields null, and the
			// next add_ tries Init again.
			m_ConnectionPoint = a;
			m_aEventSinkHelpers = new ArrayList();
		}

		/// <summary>
		/// Subscribes a call-busy handler. Each call creates its own helper and makes its own
		/// Advise call, so adding the same delegate twice gives two helpers with two separate
		/// cookies.
		/// </summary>
		public void add_OnCallBusy(_IApplicationEvents_OnCallBusyEventHandler handler)
		{
			// Locking on this instance serializes every accessor, because the connection point and
			// the helper list are shared by all events.
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				// Advise registers the helper with the source and writes the returned cookie
				// straight into the helper. The matching remove_ later passes that cookie to
				// Unadvise.
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnCallBusyDelegate = handler;
				// The helper is listed only after Advise has returned, so an Advise that throws
				// leaves the list unchanged.
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Scans the helpers in insertion order and undoes only the first one whose busy delegate
		/// equals handler. A handler added twice needs two removals, and a handler never added is
		/// ignored without error.
		/// </summary>
		public void remove_OnCallBusy(_IApplicationEvents_OnCallBusyEventHandler handler)
		{
			lock (this)
			{
				// A null list means no connection was made yet, or the last helper was already
				// removed.
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				// count is read once before the scan. This works because the loop breaks right
				// after its single RemoveAt.
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					// Delegate.Equals compares target and method, so a new delegate made from the
					// same method on the same object matches the stored one.
					if (obj.m_OnCallBusyDelegate != null && obj.m_OnCallBusyDelegate.Equals(handler))
					{
						// RemoveAt shifts later helpers down one place, which does no harm because
						// the loop stops here.
						m_aEventSinkHelpers.RemoveAt(num);
						// The cookie saved by Advise tells the source which advisory to drop.
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						// count is the size before removal, so count <= 1 means the list is now
						// empty. Example: with two handlers added, the first removal sees count 2
						// and keeps the connection, and the second sees count 1 and releases it.
						if (count <= 1)
						{
							// Releasing the wrapper and nulling both fields returns the provider
							// to its starting state. The next add_ for any event then runs Init
							// again.
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					// checked throws on overflow, though num never gets past count here.
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Same pattern as add_OnCallBusy, except the handler goes into the connected-event field
		/// of a new helper.
		/// </summary>
		public void add_OnCallConnected(_IApplicationEvents_OnCallConnectedEventHandler handler)
		{
			lock (this)
			{
				// The first subscription to any event, or the first after the list was emptied,
				// performs the connection-point lookup.
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnCallConnectedDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Matches on the connected-event field only. A helper created by another add_ wraps its
		/// handler in a different field and is passed over here, even when it wraps the same
		/// method.
		/// </summary>
		public void remove_OnCallConnected(_IApplicationEvents_OnCallConnectedEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				// The list can be empty but not null when Init succeeded and the Advise after it
				// threw. Nothing can match then, so the accessor returns with the connection point
				// still held.
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnCallConnectedDelegate != null && obj.m_OnCallConnectedDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						// The connection point serves every event, so it is released only when no
						// helper of any kind remains, not just none for this event.
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Adds a destroyed-call handler. Its helper joins the same shared list as the helpers for
		/// every other event.
		/// </summary>
		public void add_OnCallDestroyed(_IApplicationEvents_OnCallDestroyedEventHandler handler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnCallDestroyedDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Removes one destroyed-call subscription, using the same scan-and-unadvise steps as the
		/// other remove_ accessors.
		/// </summary>
		public void remove_OnCallDestroyed(_IApplicationEvents_OnCallDestroyedEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnCallDestroyedDelegate != null && obj.m_OnCallDestroyedDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Adds a dialing handler with its own helper and its own Advise cookie.
		/// </summary>
		public void add_OnCallDialing(_IApplicationEvents_OnCallDialingEventHandler handler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnCallDialingDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Removing a dialing handler can release the whole connection if it was the last helper
		/// listed for any event.
		/// </summary>
		public void remove_OnCallDialing(_IApplicationEvents_OnCallDialingEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnCallDialingDelegate != null && obj.m_OnCallDialingDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Adds a disconnected-call handler. Init runs first if no connection point is held.
		/// </summary>
		public void add_OnCallDisconnected(_IApplicationEvents_OnCallDisconnectedEventHandler handler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnCallDisconnectedDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Only the first helper whose disconnected delegate equals handler is unadvised, so
		/// repeated adds need repeated removes.
		/// </summary>
		public void remove_OnCallDisconnected(_IApplicationEvents_OnCallDisconnectedEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnCallDisconnectedDelegate != null && obj.m_OnCallDisconnectedDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Adds a hold handler in the same way as the other add_ accessors.
		/// </summary>
		public void add_OnCallHold(_IApplicationEvents_OnCallHoldEventHandler handler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnCallHoldDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Removes the earliest-added matching hold subscription and leaves any later duplicates in
		/// place.
		/// </summary>
		public void remove_OnCallHold(_IApplicationEvents_OnCallHoldEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnCallHoldDelegate != null && obj.m_OnCallHoldDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Adds an offering handler. The cookie from Advise is stored on the helper before the
		/// helper is listed.
		/// </summary>
		public void add_OnCallOffering(_IApplicationEvents_OnCallOfferingEventHandler handler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnCallOfferingDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Removes one offering subscription. If none matches, the loop runs to count and returns
		/// with no change.
		/// </summary>
		public void remove_OnCallOffering(_IApplicationEvents_OnCallOfferingEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnCallOfferingDelegate != null && obj.m_OnCallOfferingDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Adds a ringback handler on the shared connection point.
		/// </summary>
		public void add_OnCallRingback(_IApplicationEvents_OnCallRingbackEventHandler handler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnCallRingbackDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Removes one ringback subscription. The connection point is released after removal only
		/// if the list had a single entry.
		/// </summary>
		public void remove_OnCallRingback(_IApplicationEvents_OnCallRingbackEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnCallRingbackDelegate != null && obj.m_OnCallRingbackDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Adds a remote-party-changed handler, each with its own advisory.
		/// </summary>
		public void add_OnRemotePartyChanged(_IApplicationEvents_OnRemotePartyChangedEventHandler handler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnRemotePartyChangedDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Unadvises the first helper whose remote-party-changed delegate equals handler.
		/// </summary>
		public void remove_OnRemotePartyChanged(_IApplicationEvents_OnRemotePartyChangedEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnRemotePartyChangedDelegate != null && obj.m_OnRemotePartyChangedDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Adds a new-user-message handler with a new helper and cookie.
		/// </summary>
		public void add_OnNewUserMessage(_IApplicationEvents_OnNewUserMessageEventHandler handler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnNewUserMessageDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Removes one new-user-message subscription by delegate equality.
		/// </summary>
		public void remove_OnNewUserMessage(_IApplicationEvents_OnNewUserMessageEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnNewUserMessageDelegate != null && obj.m_OnNewUserMessageDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Adds a conferenced-call handler on the shared connection point.
		/// </summary>
		public void add_OnCallConferenced(_IApplicationEvents_OnCallConferencedEventHandler handler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnCallConferencedDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Removes one conferenced-call subscription and releases the connection if no helpers
		/// remain.
		/// </summary>
		public void remove_OnCallConferenced(_IApplicationEvents_OnCallConferencedEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnCallConferencedDelegate != null && obj.m_OnCallConferencedDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Adds a reconnect handler. It has the same lazy Init and per-handler Advise as the
		/// others.
		/// </summary>
		public void add_OnReconnect(_IApplicationEvents_OnReconnectEventHandler handler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnReconnectDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Removes the first matching reconnect subscription in insertion order.
		/// </summary>
		public void remove_OnReconnect(_IApplicationEvents_OnReconnectEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnReconnectDelegate != null && obj.m_OnReconnectDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Adds a disconnect handler, the last of the event accessors.
		/// </summary>
		public void add_OnDisconnect(_IApplicationEvents_OnDisconnectEventHandler handler)
		{
			lock (this)
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_IApplicationEvents_SinkHelper obj = new _IApplicationEvents_SinkHelper();
				m_ConnectionPoint.Advise(RuntimeHelpers.GetObjectValue(obj), out obj.m_dwCookie);
				obj.m_OnDisconnectDelegate = handler;
				m_aEventSinkHelpers.Add(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// Removes one disconnect subscription. Like every remove_, it exits at once when the list
		/// is null.
		/// </summary>
		public void remove_OnDisconnect(_IApplicationEvents_OnDisconnectEventHandler handler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null)
				{
					return;
				}
				int count = m_aEventSinkHelpers.Count;
				int num = 0;
				if (0 >= count)
				{
					return;
				}
				do
				{
					_IApplicationEvents_SinkHelper obj = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[num];
					if (obj.m_OnDisconnectDelegate != null && obj.m_OnDisconnectDelegate.Equals(handler))
					{
						m_aEventSinkHelpers.RemoveAt(num);
						m_ConnectionPoint.Unadvise(obj.m_dwCookie);
						if (count <= 1)
						{
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
					num = checked(num + 1);
				}
				while (num < count);
			}
		}

		/// <summary>
		/// Takes the source's runtime-callable wrapper. The cast throws here if the object does not
		/// implement IConnectionPointContainer, and no COM call is made until the first add_.
		/// </summary>
		public _IApplicationEvents_EventProvider(object RCWin)
		{
			// Only a weak reference is kept, so the source can be collected while this provider
			// still exists.
			m_wkConnectionPointContainer = new WeakReference(RuntimeHelpers.GetObjectValue((IConnectionPointContainer)RCWin));
		}

		/// <summary>
		/// Runs the finalization cleanup right away instead of waiting for the garbage collector.
		/// </summary>
		public void Dispose()
		{
			Finalize();
			// Without this, the garbage collector would call Finalize a second time later.
			GC.SuppressFinalize(this);
		}
	}
}
