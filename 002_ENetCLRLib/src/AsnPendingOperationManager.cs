/*
 * Tracks outgoing invokes still awaiting an answer, keyed by invoke ID. AddOperation registers an
 * AsnPendingOperation that the caller waits on. CompleteOperation, called with an arriving answer,
 * fills it with a success result, signals it and removes it, while CompleteAllPendingOperations
 * releases every waiter with an aborted result. All map access locks the dictionary's
 * ICollection.SyncRoot, and the PendingOperations property also takes _syncroot while it fetches
 * or lazily recreates the dictionary.
 */
namespace ENetCLRLib
{
	using Com.Garlabex.Asn1.Runtime;
	using NLog;
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Diagnostics;
	using System.Threading;

	//________________________________________________________
	// 

	/// <summary>
	/// Class of AsnPendingOperationManager
	/// </summary>

	internal class AsnPendingOperationManager : IDisposable
	{
		private volatile object _syncroot;
		private Dictionary<InvokeIDType, AsnPendingOperation> m_AsnPendingOperations;
		/// <summary>
		/// Recreates an empty dictionary if Dispose has set the field to null, so later calls work
		/// on a fresh map instead of failing.
		/// </summary>
		private Dictionary<InvokeIDType, AsnPendingOperation> PendingOperations
		{
			get
			{
				bool lockTaken = false;
				try
				{
					System.Threading.Monitor.Enter(_syncroot, ref lockTaken);
					if (null == m_AsnPendingOperations)
					{
						m_AsnPendingOperations = new Dictionary<InvokeIDType, AsnPendingOperation>();
					}
					return m_AsnPendingOperations;
				}
				finally
				{
					if (lockTaken)
					{
						System.Threading.Monitor.Exit(_syncroot);
					}
				}
			}
		}


		private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();
		//________________________________________________________
		// 

		internal AsnPendingOperationManager()
		{
			this._syncroot = new Object();
			this.m_AsnPendingOperations = new Dictionary<InvokeIDType, AsnPendingOperation>();
		}

		//________________________________________________________
		// 

		public void Dispose()
		{
			// The map's SyncRoot is taken before _syncroot, in the order of the other methods.
			lock (((ICollection)PendingOperations).SyncRoot)
			{
				if (this.m_AsnPendingOperations != null)
				{
					try
					{
						lock (this._syncroot)
						{
							PendingOperations.Clear();
							this.m_AsnPendingOperations = null;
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

		internal AsnPendingOperation AddOperation(InvokeIDType invokeID)
		{
			AsnPendingOperation asnPendingOperation = null;
			try
			{
				if (m_Log.IsDebugEnabled)
				{ m_Log.Debug("AddOperation [ID={0}]", invokeID); }

				lock (((ICollection)PendingOperations).SyncRoot)
				{
					asnPendingOperation = new AsnPendingOperation(invokeID);
					// Dictionary.Add throws on a duplicate invoke ID; the catch then logs and
					// returns null, and the earlier operation stays registered.
					PendingOperations.Add(asnPendingOperation.InvokeID, asnPendingOperation);
					m_Log.Info("AddOperation [ID={0}] PendingOperations has {1} elements", invokeID, this.PendingOperations.Count);
				}
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("AddOperation [ID=" + invokeID + "] ExceptionError:", exc);
				asnPendingOperation = null;
			}

			return asnPendingOperation;
		}

		//________________________________________________________
		// 

		public void RemoveOperation(InvokeIDType invokeID)
		{
			try
			{
				if (m_Log.IsDebugEnabled)
				{ m_Log.Debug("RemoveOperation [ID={0}]", invokeID); }
				lock (((ICollection)PendingOperations).SyncRoot)
				{
					// Removing an unknown ID is not an error; it is only logged.
					if (this.PendingOperations.ContainsKey(invokeID))
					{
						this.PendingOperations.Remove(invokeID);
					}
					else
					{
						if (m_Log.IsDebugEnabled)
						{ m_Log.Debug("operation NOT Found: [{0}]", invokeID); }
					}
					m_Log.Info("RemoveOperation [ID={0}] PendingOperations has {1} elements", invokeID, this.PendingOperations.Count);
				}
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("RemoveOperation ID(" + invokeID + ") ExeptionError:", exc);
			}
		}

		//________________________________________________________
		// 

		public bool CompleteOperation(InvokeIDType invokeID, RosePDU message)
		{
			const long ROSE_NOERROR = 0;

			bool bReturn = false;
			try
			{
				if (m_Log.IsDebugEnabled)
				{ m_Log.Debug("CompleteOperation [ID={0}]", invokeID); }

				lock (((ICollection)PendingOperations).SyncRoot)
				{
					AsnPendingOperation asnPendingOperation;
					// Returns false when the ID is not pending, for example because it was already
					// completed, removed or aborted.
					if (PendingOperations.TryGetValue(invokeID, out asnPendingOperation))
					{
						if (m_Log.IsDebugEnabled)
						{ m_Log.Debug("operation Found: [ID={0}]", invokeID); }
						// Signals the waiter before removing the entry, both under the map lock,
						// so one answer completes an operation once.
						asnPendingOperation.CompleteOperation(ROSE_NOERROR, message);
						PendingOperations.Remove(invokeID);
						bReturn = true;
					}
					else
					{
						if (m_Log.IsDebugEnabled)
						{ m_Log.Debug("operation NOT Found: [{0}]", invokeID); }
					}
					m_Log.Info("CompleteOperation [ID={0}] PendingOperations has {1} elements", invokeID, this.PendingOperations.Count);
				}
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("CompleteOperation ID(" + invokeID + ") ExeptionError:", exc);
			}

			return bReturn;
		}

		//________________________________________________________
		// 

		public bool CompleteAllPendingOperations()
		{
			const long ROSE_ABORTED = 2;

			if (m_Log.IsDebugEnabled)
			{ m_Log.Debug("CompleteAllPendingOperations"); }

			try
			{
				lock (((ICollection)PendingOperations).SyncRoot)
				{
					List<InvokeIDType> removeIDs = new List<InvokeIDType>();
					foreach (KeyValuePair<InvokeIDType, AsnPendingOperation> asnPendingOperationEntry in PendingOperations)
					{
						if (m_Log.IsDebugEnabled)
						{ m_Log.Debug("operation ID [ID={0}] found for completing", asnPendingOperationEntry.Key); }
						// Each waiter is released with ROSE_ABORTED and no answer. Clear then
						// disposes the event and drops any earlier answer, so answerMessage is
						// null once it has run.
						asnPendingOperationEntry.Value.CompleteOperation(ROSE_ABORTED, null);
						asnPendingOperationEntry.Value._completedEvent.Set();

						// IDs are collected and removed after the loop because a Dictionary cannot
						// be changed while it is being enumerated.
						removeIDs.Add(asnPendingOperationEntry.Key);
						asnPendingOperationEntry.Value.Clear();
					}
					foreach(InvokeIDType id in removeIDs)
					{
						PendingOperations.Remove(id);
					}
					PendingOperations.Clear();
				}
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("CompleteAllPendingOperations ExeptionError:", exc);
			}

			// Returns true even when an exception was caught and logged.
			return true;
		}
	}
}
