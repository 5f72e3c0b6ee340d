/*
 * Holds the state of one outgoing invoke awaiting its answer: the invoke ID, the result code, the
 * answer PDU and a manual-reset event. The manager creates it in AddOperation and a caller blocks
 * in WaitForComplete. Another thread calls CompleteOperation to store the outcome and set the
 * event, and Clear releases the event afterwards.
 */
namespace ENetCLRLib
{
	using System;
	using Com.Garlabex.Asn1.Runtime;
	using NLog;
	using System.Threading;

	//________________________________________________________
	// 

	/// <summary>
	/// WaitForCompleteClass of AsnPendingOperation
	/// </summary>

	internal class AsnPendingOperation
	{
		/// <summary>
		/// Manual-reset: once set it stays signalled, so every current and later WaitForComplete
		/// returns true at once.
		/// </summary>
		internal EventWaitHandle _completedEvent;

		private RosePDU _answerMessage;

		private long _lRoseResult;
		private InvokeIDType _lInvokeID;

		private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();	// all instances of this class will share the same m_Log

		//________________________________________________________
		// 

		public long lRoseResult
		{
			get { return this._lRoseResult; }
		}

		//________________________________________________________
		// 

		public RosePDU answerMessage
		{
			get { return this._answerMessage; }
		}

		//________________________________________________________
		// 

		public InvokeIDType InvokeID
		{
			get { return this._lInvokeID; }
		}

		//________________________________________________________
		// 

		internal AsnPendingOperation(InvokeIDType invokeID)
		{
			try
			{
				this._lInvokeID = invokeID;

				// If creation throws, the exception is only logged and the event stays null.
				this._completedEvent = new EventWaitHandle(false, EventResetMode.ManualReset);
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("Error:", exc);
			}
		}

		//________________________________________________________
		// 

		internal void CompleteOperation(long parRoseResult, RosePDU parAnswerMessage)
		{
			try
			{
				this._lRoseResult = parRoseResult;
				// A null answer keeps any earlier one, so an abort does not overwrite a received
				// message.
				if (parAnswerMessage != null)
				{ this._answerMessage = parAnswerMessage; }

				this._completedEvent.Set();
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("Error:", exc);
			}
		}

		//________________________________________________________
		// wait for opposite answerMessage

		internal bool WaitForComplete(int iTimeOutInMilliSec)
		{
			bool bReturn = false;
			try
			{
				if (m_Log.IsDebugEnabled)
				{ m_Log.Debug("WaitForComplete [Invoke={0}] - {1} sec", this.InvokeID, iTimeOutInMilliSec / 1000); }

				// Returns false on timeout and also when the wait throws, for example after Clear
				// has set the event to null. The log shows whole seconds, so 1500 ms appears as 1.
				bReturn = this._completedEvent.WaitOne(iTimeOutInMilliSec, true);
			}
			catch (Exception exc)
			{
				m_Log.ErrorException("Error:", exc);
			}

			return bReturn;
		}

		//________________________________________________________
		// 

		internal void Clear()
		{
			this._answerMessage = null;
			this._completedEvent.Dispose();
			this._completedEvent = null;
		}

	}

}
