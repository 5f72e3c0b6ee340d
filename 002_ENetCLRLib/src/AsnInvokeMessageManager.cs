/*
 * Hands incoming ROSE invoke PDUs to the protocol object's OnInvoke and answers any result other
 * than success with a reject. AddInvoke is the entry point. It either runs the invoke inline, or
 * enqueues it and then queues one thread-pool work item per invoke or wakes a dedicated dispatcher
 * thread that drains the queue. With the flags as initialized here the pool path is taken, so work
 * items may run concurrently and in no fixed order. The queue is shared under its collection
 * SyncRoot. CompleteAllPendingInvokes clears _bProcessingAllowed to stop intake and dispatch, then
 * joins or aborts the thread and drops the queue.
 */
namespace ENetCLRLib
{
	using Com.Garlabex.Asn1.Runtime;
	using Jallavik.Shared.Common;
	using NLog;
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Threading;

	//________________________________________________________
	// 

	/// <summary>
	/// Class of AsnInvokeMessageManager
	/// </summary>

	internal class AsnInvokeMessageManager : IDisposable
	{
		/// <summary>
		/// _syncroot serializes thread creation and Dispose; queue access itself locks the queue's
		/// ICollection.SyncRoot instead.
		/// </summary>
		private volatile object _syncroot;
		private volatile Queue<InvokePDU> _asnInvokeMessages;
		private volatile Thread _thread;

		private volatile SnaccROSEBase _protocol;

		private volatile EventWaitHandle _asnMessageAddedToQueue;

		private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();	// all instances of this class will share the same m_Log

		/// <summary>
		/// Optional; when set, each OnInvoke call holds the IDisposable returned by its GetLock for
		/// the whole call.
		/// </summary>
		private volatile IDisposableLockObject m_DisposableLockObject;
		public void SetDisposableLockObject(IDisposableLockObject obj)
		{
			this.m_DisposableLockObject = obj;
		}

		/// <summary>
		/// Cleared only by CompleteAllPendingInvokes; once false, AddInvoke refuses new invokes and
		/// both dispatch paths stop dequeuing.
		/// </summary>
		private volatile bool _bProcessingAllowed = true;

		/// <summary>
		/// If false, AddInvoke calls ProcessInvokeMessage on the caller's thread and the queue is
		/// not used; if true, _bUseDispatcherPool chooses between the pool and the dedicated
		/// thread.
		/// </summary>
		private volatile bool _bUseDispatcherThread = true;
		private volatile bool _bUseDispatcherPool = true;       // if 'true': every incoming invoke creates a new workeritem for threadpool (dispatched from threadpool)

		//________________________________________________________
		// 

		internal AsnInvokeMessageManager(SnaccROSEBase protocol)
		{
			this._syncroot = new Object();
			this._protocol = protocol;
			this._asnInvokeMessages = new Queue<InvokePDU>();
			// Auto-reset, so each Set releases one wait of the dispatcher thread and then resets
			// itself.
			this._asnMessageAddedToQueue = new EventWaitHandle(false, EventResetMode.AutoReset);

			try
			{
				// The dedicated thread is only needed when queuing without the pool; with the
				// flags as initialized nothing is started here.
				if ((this._bUseDispatcherThread) && (!this._bUseDispatcherPool))
				{
					StartDispatcherThread();
				}
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("Error while starting DispatcherThread", exc);
			}
		}

		//________________________________________________________
		// 

		public void Dispose()
		{
			// Only the queue is released here, under _syncroot and then the queue's own lock; the
			// flag and the dispatcher thread are left to CompleteAllPendingInvokes.
			if (this._asnInvokeMessages != null)
			{
				lock (this._syncroot)
				{
					try
					{
						lock (((ICollection)this._asnInvokeMessages).SyncRoot)
						{
							this._asnInvokeMessages.Clear();
							this._asnInvokeMessages = null;
						}
					}
					catch (Exception exc)
					{
						m_Log.ErrorException("ExeptionError:", exc);
					}
				}
			}
		}

		//________________________________________________________
		// 

		private void StartDispatcherThread()
		{
			int iThreadId = 0;

			try
			{
				lock (this._syncroot)
				{
					iThreadId = 0;
					// An existing thread object is reused and only started if it is not alive, so
					// repeated calls do not create a second dispatcher.
					if (this._thread == null)
					{
						this._thread = new Thread(this.DispatcherThreadFunction);
						iThreadId = this._thread.ManagedThreadId;
						this._thread.Name = String.Format("AsnDispatcherThread_{0}", iThreadId);
						if (m_Log.IsDebugEnabled)
						{ m_Log.Debug("Created new AsnDispatcherThread [ID={0}]", iThreadId); }
					}
					else
					{
						iThreadId = this._thread.ManagedThreadId;
					}

					if (!this._thread.IsAlive)
					{
						if (m_Log.IsDebugEnabled)
						{ m_Log.Debug("Status of AsnDispatcherThread [ID={0}] is [{1}]", iThreadId, this._thread.ThreadState); }
						this._thread.Start();
						if (m_Log.IsDebugEnabled)
						{ m_Log.Debug("Start AsnDispatcherThread [ID={0}]", iThreadId); }
					}

					m_Log.Info("Status of AsnDispatcherThread [ID={0}] is [{1}]", iThreadId, this._thread.ThreadState);

				}
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("Exception whithin StartDispatcherThread:", exc);
			}
		}

		//________________________________________________________
		// insert at end of queue

		internal bool AddInvoke(InvokePDU invokePDU)
		{
			// Returns true once the invoke is handed on, and false when processing has stopped or
			// an exception was caught.
			try
			{
				if (!this._bProcessingAllowed) { return false; }

				if (!this._bUseDispatcherThread)     // synch call into user callback (parallel to incoming thread)
				{
					// Exceptions from the inline call that ProcessInvokeMessage does not handle
					// reach the catch below and yield false.
					ProcessInvokeMessage(invokePDU);
					return true;
				}

				// add invoke to thread queue
				lock (((ICollection)this._asnInvokeMessages).SyncRoot)
				{
					// Enqueue before signalling: the pool work item or the woken thread dequeues,
					// so the item must already be in the queue.
					_asnInvokeMessages.Enqueue(invokePDU);
				}

				if (this._bUseDispatcherPool)    // all invokes dispatched inside threadpool threads
				{
					// One work item per enqueued invoke; each item dequeues at most one invoke,
					// not necessarily the one just added.
					ThreadPool.QueueUserWorkItem(new WaitCallback(ProcessInvokeMessageQueued), this);
				}
				else        // dedicated dispatcher thread
				{
					this._asnMessageAddedToQueue.Set();
				}
				return true;
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("Exception within AddInvoke:", exc);
			}

			return false;
		}

		//________________________________________________________
		// 

		internal void CompleteAllPendingInvokes()
		{
			int iThreadId;
			ThreadState iThreadState;

			try
			{
				// Cleared first so that AddInvoke refuses new invokes and the dispatch loops stop
				// before the queue is dropped below.
				this._bProcessingAllowed = false;

				if (this._asnInvokeMessages != null)
				{
					// Wakes the dispatcher thread out of its 500 ms wait so it sees the cleared
					// flag at once.
					this._asnMessageAddedToQueue.Set();
				}


				if (this._thread != null)
				{
					iThreadId = this._thread.ManagedThreadId;
					iThreadState = this._thread.ThreadState;

					// Join is only attempted on a started thread; an unstarted one goes straight
					// to the alive check.
					if (iThreadState != ThreadState.Unstarted)
					{
						if (m_Log.IsDebugEnabled)
						{ m_Log.Debug("Join AsnDispatcherThread {0} with state {1}", iThreadId, iThreadState); }

						// wait for thread to leave
						bool bResult = this._thread.Join(5000);

						if (bResult)
						{
							if (m_Log.IsDebugEnabled)
							{ m_Log.Debug("Join AsnDispatcherThread {0} succeeded", iThreadId); }
						}
						else
						{
							if (m_Log.IsDebugEnabled)
							{ m_Log.Debug("Join AsnDispatcherThread {0} NOT succeeded - timed out", iThreadId); }
						}
					}

					// abort thread
					if ((this._thread != null) && (this._thread.IsAlive))
					{
						// A thread still alive after the 5 second join is aborted. If it is inside
						// OnInvoke, ProcessInvokeMessage catches the abort, resets it and reports
						// ROSE_ABORTED, and the loop then exits on the cleared flag.
						try
						{
							if (m_Log.IsDebugEnabled)
							{ m_Log.Debug("Abort AsnDispatcherThread {0}", iThreadId); }

							this._thread.Abort();
						}
						catch (ThreadAbortException exc)
						{
							m_Log.DebugException("AsnDispatcherThread-Abort-Exception", exc);
						}
					}

					this._thread = null;
				}


				if (this._asnInvokeMessages != null)
				{
					// dispose & clear stack
					lock (((ICollection)this._asnInvokeMessages).SyncRoot)
					{
						this._asnInvokeMessages.Clear();
					}

					this._asnInvokeMessages = null;
				}

			}
			catch (Exception exc)
			{
				m_Log.ErrorException("Exception within CompleteAllPendingInvokes:", exc);
			}
		}

		//________________________________________________________
		// 

		private bool GetNextInvokeMessage(ref InvokePDU invokePDU)
		{
			// The flag is tested before the queue is used; CompleteAllPendingInvokes clears it
			// before it sets the queue to null.
			if (!this._bProcessingAllowed) { invokePDU = null; return false; }

			lock (((ICollection)this._asnInvokeMessages).SyncRoot)
			{
				if (this._asnInvokeMessages.Count != 0)
				{
					invokePDU = this._asnInvokeMessages.Dequeue();
					return true;
				}
				else
				{
					invokePDU = null;
					return false;
				}
			}
		}

		//________________________________________________________
		// dispatcher function of own dedicated thread

		private void DispatcherThreadFunction()
		{
			// The try encloses the whole loop, so an exception escaping ProcessInvokeMessage is
			// logged and ends the dispatcher thread.
			try
			{
				// The inner loop drains the queue completely, then the thread sleeps until
				// AddInvoke signals or 500 ms pass, so the queue is rechecked at least that often.
				while (this._bProcessingAllowed)
				{
					InvokePDU invokePDU = null;
					while (this._bProcessingAllowed && GetNextInvokeMessage(ref invokePDU))
					{
						ProcessInvokeMessage(invokePDU);
					}

					// wait for adding to queue or timeout
					this._asnMessageAddedToQueue.WaitOne(500);
				}
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("DispatcherThreadFunction has exception", exc);
			}
		}

		//________________________________________________________
		// dispatcher for threadpool is calling

		private static void ProcessInvokeMessageQueued(object item)
		{
			// The state passed by AddInvoke is always the manager itself.
			AsnInvokeMessageManager asnInvokeMessageManager = item as AsnInvokeMessageManager;
			asnInvokeMessageManager.ProcessInvokeMessageQueued();
		}

		//________________________________________________________
		// 

		public void ProcessInvokeMessageQueued()
		{
			try
			{
				InvokePDU invokePDU = null;
				// Dequeues at most one invoke; an empty queue, for example because another work
				// item already took the entry, does nothing.
				if (this._bProcessingAllowed && GetNextInvokeMessage(ref invokePDU))
				{
					ProcessInvokeMessage(invokePDU);
				}
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("ProcessInvokeMessageQueued has exception", exc);
			}
		}

		//________________________________________________________
		// calling overriden ROSEBase user method

		private void ProcessInvokeMessage(InvokePDU invokePDU)
		{
			const long ROSE_NOERROR = 0;
			const long ROSE_ABORTED = 2;
			const long ROSE_UNKNOWNINVOKE = 256;
			const long ROSE_MISTYPEDARGUMENT = 512;
			const long ROSE_INTERNALERROR = 512;
			const long ROSE_REJECT_FUNCTIONMISSING = 768;
			const long ROSE_INVALIDSESSIONID = 1280;
			const long ROSE_NOTSUPPORTED = 1536;

			// Operation value and invoke ID are read up front for the log lines and the reject.
			long lValue = invokePDU.operationValue.mValue;
			InvokeIDType invokeID = invokePDU.invokeID;

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("[Invoke={0}/{1}]: now dispatching", invokeID, lValue);
			}

			long lRoseResult = ROSE_UNKNOWNINVOKE;

			try
			{
                // call overwritten ROSEBase.OnInvoke()
                IDisposable lockObject = null;
                // The lock is taken before OnInvoke and disposed in the finally, so it is released
                // even when OnInvoke throws.
                if (null != this.m_DisposableLockObject)
                {
                    lockObject = this.m_DisposableLockObject.GetLock();
                }

                try
                {
                    lRoseResult = this._protocol.OnInvoke(invokePDU);
                }
                finally
                {
                    if (lockObject != null)
                    {
                        lockObject.Dispose();
                    }
                }
            }
			catch (Asn1Exception exc)
			{
				m_Log.Error("[Invoke={0}/{1}] has Asn1Exception", invokeID, lValue);
				m_Log.ErrorException("Asn1Exception", exc);
				// Same value as ROSE_MISTYPEDARGUMENT, so an Asn1Exception is answered by the
				// mistyped-argument case.
				lRoseResult = ROSE_INTERNALERROR;
			}
			catch (ThreadAbortException exc)
			{
				m_Log.Error("[Invoke={0}/{1}] has ThreadAbortException", invokeID, lValue);
				m_Log.ErrorException("ThreadAbortException", exc);
				lRoseResult = ROSE_ABORTED;
				// ResetAbort cancels the pending abort so the thread survives to log the result
				// and send the reject.
				Thread.ResetAbort();
			} 

			// Only ROSE_NOERROR is accepted without a reject; every other value sends one for the
			// invoke ID. Example: an abort yields 2, which has no case, so the default branch logs
			// it and rejects with InvokeProblem(1). Other exceptions propagate to the caller
			// before this switch, and nothing is sent.
			switch (lRoseResult)
			{
				case ROSE_NOERROR:
					{
						m_Log.Info("[Invoke={0}/{1}]: ROSE_NOERROR", invokeID, lValue);
						break;
					}
				case ROSE_UNKNOWNINVOKE:
					{
						m_Log.Warn("[Invoke={0}/{1}]: ROSE_REJECT_UNKNOWNOPERATION", invokeID, lValue);
						this._protocol.SendRejectInvoke(invokePDU.invokeID, new InvokeProblem(1));
						break;
					}
				case ROSE_MISTYPEDARGUMENT:
					{
						m_Log.Warn("[Invoke={0}/{1}]: ROSE_REJECT_MISTYPEDARGUMENT", invokeID, lValue);
						this._protocol.SendRejectInvoke(invokePDU.invokeID, new InvokeProblem(2));
						break;
					}
				case ROSE_REJECT_FUNCTIONMISSING:
					{
						m_Log.Warn("[Invoke={0}/{1}]: ROSE_REJECT_FUNCTIONMISSING", invokeID, lValue);
						this._protocol.SendRejectInvoke(invokePDU.invokeID, new InvokeProblem(3));
						break;
					}
				case ROSE_INVALIDSESSIONID:
					{
						m_Log.Warn("[Invoke={0}/{1}]: ROSE_REJECT_INVALIDSESSIONID", invokeID, lValue);
						this._protocol.SendRejectInvoke(invokePDU.invokeID, new InvokeProblem(6));
						break;
					}
				case ROSE_NOTSUPPORTED:
					{
						m_Log.Warn("[Invoke={0}/{1}]: ROSE_REJECT_STARTSSLREQUIRED", invokeID, lValue);
						this._protocol.SendRejectInvoke(invokePDU.invokeID, new InvokeProblem(3));
						break;
					}
				default:
					{
						m_Log.Warn("[Invoke={0}/{1}]: [Result={2}]", invokeID, lValue, lRoseResult);
						this._protocol.SendRejectInvoke(invokePDU.invokeID, new InvokeProblem(1));
						break;
					}
			}
		}

	}

}
