/*
 * Implements the ROSE remote-operations layer over a transport. Outgoing arguments are
 * BER-encoded, wrapped in an InvokePDU inside a RosePDU and sent through ITransportLayer. Incoming
 * bytes arrive through OnData and are decoded and dispatched by OnROSEMessage. A synchronous
 * invoke registers its invoke ID with the pending-operation manager, sends, and then blocks until
 * OnROSEMessage completes that entry with the matching result, error or reject PDU, or until the
 * wait time runs out. Incoming invokes go to the invoke-message manager, and their answers are
 * sent through InvokeParseResult. Outcomes are reported as the long ROSE_* codes, and _syncroot
 * serializes invoke ID allocation, incoming dispatch, StopProcessing and protocol-log setup.
 */
namespace ENetCLRLib
{
    using Com.Garlabex.Asn1.Runtime;
    using Jallavik.Shared.Common;
    using System;
    using System.Diagnostics;
    using NLog;
    using System.Text;
    using System.IO;

    /// <summary>
    /// Base class for one ROSE endpoint. It is the data sink its transport calls with received
    /// bytes, and it sends through the transport held in transportLayer. Subclasses supply OnInvoke
    /// and may override the OnResultMessage, OnErrorMessage and OnRejectMessage hooks.
    /// </summary>
    public abstract class SnaccROSEBase : ITransportLayerDataSink
    {
        /// <summary>
        /// Tells InvokeParseResult which answer to send for an incoming invoke. Only returnResult
        /// and returnError produce a PDU there; returnReject sends nothing and leaves
        /// ROSE_REJECT_FUNCTIONMISSING as the return value.
        /// </summary>
        public enum InvokeResult
        {
            returnResult,
            returnError,
            returnReject
        }

        /// <summary>
        /// Static logger shared by every instance for diagnostics and error traces; per-request
        /// protocol output goes to m_ROSElogger instead.
        /// </summary>
        public static readonly Logger m_Log = LogManager.GetCurrentClassLogger();

        #region AcseProtocol ERRORS
        // ERROR No Protocol errors
        public const long ROSE_NOERROR = 0L;
        // Protocol Base Error;
        public const long ROSE_ERROR = 0x1000;
        //ERROR TRansport Layer Errors	 
        public const long ROSE_TE_TRANSPORTFAILED = 0x0001;
        /// <summary>
        /// Transport codes share one value space with ITransportLayer.Send results, because
        /// SendInvoke, AsnEvent and the send helpers hand a nonzero Send result straight back to
        /// their caller.
        /// </summary>
        public const long ROSE_TE_SHUTDOWN = 0x0002;
        /// <summary>
        /// Produced by SendInvoke when the pending operation is not completed within the wait time.
        /// </summary>
        public const long ROSE_TE_TIMEOUT = 0x0003;
        //ERROR Rosereject error
        public const long ROSE_REJECT_INVALID_ANSWER = 0x0010;
        /// <summary>
        /// Raised locally. INVALID_ANSWER means a completed operation held no answer PDU or an
        /// unexpected choice. DECODE_FAILED means AsnInvoke could not decode the returned result or
        /// error body.
        /// </summary>
        public const long ROSE_REJECT_DECODE_FAILED = 0x0020;
        /// <summary>
        /// UNKNOWNOPERATION, MISTYPEDARGUMENT and FUNCTIONMISSING are mapped from a received reject
        /// in SendInvoke, and any other reject stays ROSE_REJECT_UNKNOWN. MISTYPEDARGUMENT is also
        /// returned locally whenever an argument or PDU fails to encode.
        /// </summary>
        public const long ROSE_REJECT_UNKNOWNOPERATION = 0x0100;
        public const long ROSE_REJECT_MISTYPEDARGUMENT = 0x0200;
        public const long ROSE_REJECT_FUNCTIONMISSING = 0x0300;
        public const long ROSE_REJECT_UNKNOWN = 0x400;
        /// <summary>
        /// INVALIDSESSIONID and STARTSSLREQUIRED are not produced anywhere in this class;
        /// GetErrorString only gives them text.
        /// </summary>
        public const long ROSE_REJECT_INVALIDSESSIONID = 0x0500;
        public const long ROSE_REJECT_STARTSSLREQUIRED = 0x0600;
        #endregion

        /// <summary>
        /// Stays null until ActivateROSEProtocol runs. Both PrintROSELog overloads return early
        /// while it is null, even when the enable flag is set.
        /// </summary>
        private volatile Logger m_ROSElogger = null;
        /// <summary>
        /// Guards the invoke counter, the logging settings set by ActivateROSEProtocol,
        /// StopProcessing and the whole of OnROSEMessage.
        /// </summary>
        private volatile object _syncroot;
        /// <summary>
        /// Read without a null check by every send path; the catch blocks turn the resulting
        /// exception into a return code.
        /// </summary>
        private volatile ITransportLayer	    _Transport;
        /// <summary>
        /// Read and written only inside GetNextInvokeID under _syncroot.
        /// </summary>
        private long	                        m_lInvokeCounter;
        /// <summary>
        /// Wait time that SendInvoke uses when its caller passes -1.
        /// </summary>
        private int	                            m_lMaxInvokeTimeoutMilliSec = Common.AsnROSEProtocolTimeoutMilliSec;
        private bool                            m_bEnableRoseLogOutput;
        /// <summary>
        /// Empty until ActivateROSEProtocol. It is written into the protocol log lines and the
        /// ConnId diagnostics key.
        /// </summary>
        private string                          m_sSrvConnectionId = string.Empty;
        /// <summary>
        /// Tracks outgoing invokes awaiting an answer, keyed by invoke ID. SendInvoke adds and
        /// removes entries; OnROSEMessage completes them.
        /// </summary>
        private readonly AsnPendingOperationManager m_AsnPendingOperationManager;
        /// <summary>
        /// Receives incoming invoke PDUs from OnInvokeMessage and is flushed by StopProcessing.
        /// </summary>
        private readonly AsnInvokeMessageManager m_invokeMessage;

        #region Constructor
        /// <summary>
        /// Leaves the instance without a transport and with protocol logging off. transportLayer
        /// must be assigned before any send, and ActivateROSEProtocol is needed for request
        /// logging.
        /// </summary>
        public SnaccROSEBase()
        {
            _syncroot = new object();

            m_lInvokeCounter = 0;
            m_lMaxInvokeTimeoutMilliSec = Common.AsnROSEProtocolTimeoutMilliSec;

            m_AsnPendingOperationManager = new AsnPendingOperationManager();
            // The manager receives this instance while the base constructor is still running, so
            // subclass constructors have not run yet at that point.
            m_invokeMessage = new AsnInvokeMessageManager(this);
            m_bEnableRoseLogOutput = false;
        }
        #endregion

        #region Abstract methods
        /// <summary>
        /// Subclass handler for an incoming invoke. Nothing in this class calls it directly:
        /// incoming invokes are handed to m_invokeMessage, which was given this instance.
        /// </summary>
        public abstract long OnInvoke(InvokePDU pinvoke);
        #endregion
        
        #region ITransportLayerDataSink
        /// Handler used by the Connection Object to pass data to the application.
        /// 
        /// This handler gets called by the connection implementation when new data has
        /// arrived and needs to be processed by the protocol implementation. The
        /// protocol specific implementation needs to override this method.
        /// 
        /// Data as memory image. This method must not destroy the parameter.
        /// 
        /// true if the data has been successfully processed
        public bool OnData(byte[] data)
        {
            // Becomes true only when OnROSEMessage runs and reports the PDU as handled. An
            // exception from decoding or dispatch leaves it false.
            bool bRetVal = false;

			try
			{
				if ( m_Log.IsDebugEnabled  )
				{
					m_Log.Debug( "OnData: ", data ) ;
				}

				// The whole received array is decoded as one RosePDU; bytes after the first PDU
				// are not looked at here.
				Asn1BerDecodeBuffer rosePDUBuffer = new Asn1BerDecodeBuffer(data);
				RosePDU rosePDU = new RosePDU();
				if (DecodeROSEBuffer(ref rosePDU, ref rosePDUBuffer) == false)
				{
                    // skip decode errors code increment 13.07.2015
                    // eg. discard any RORX APDU
                    if(rosePDU.ChoiceID.Equals((byte)ROSEMessageType.invokePDU) == true)
                    {
                        // A decode that failed part way can still have set the choice to
                        // invokePDU. Only that case gets an answer; any other undecodable PDU is
                        // dropped without reply.
                        object invokePDU = rosePDU.GetElement();
                        InvokePDU castedInvokePDU = invokePDU as InvokePDU;
                        if (castedInvokePDU != null)
                        {
                            InvokePDU rejInvoke = castedInvokePDU as InvokePDU;
                            RejectPDU_invokedID reasoninvokedID = null;
                            // The reject carries the failed invoke's ID when it was decoded, so
                            // the sender's waiter completes; otherwise it carries NULL.
                            if (rejInvoke.invokeID != null)
                            {
                                //  invokePDU-InvokeIDType
                                reasoninvokedID = new RejectPDU_invokedID((byte)1, rejInvoke.invokeID);
                            }
                            else
                            {
                                // invokePDU-NULL
                                reasoninvokedID = new RejectPDU_invokedID((byte)2, Asn1Null.NULL_VALUE);
                            }

                            // Problem choice 2 selects an invoke problem, here mistypedArgument.
                            // SendRejectInvoke builds the same layout, and SendInvoke on the
                            // invoking side maps it to ROSE_REJECT_MISTYPEDARGUMENT.
                            RejectPDU_problem reasonproblem = new RejectPDU_problem((byte)2, new InvokeProblem(InvokeProblem.mistypedArgument));

                            RejectPDU rejectPDU = new RejectPDU(reasoninvokedID, reasonproblem);
                            SendReject(rejectPDU);
                        }
                    }
					
					// Undecodable data is reported as processed, whether or not a reject went out,
					// so the caller treats it as consumed.
					return true;
				}

				// true permits incoming invokes; with false, OnROSEMessage would refuse them and
				// return false.
				bRetVal = OnROSEMessage(rosePDU, true);
			}
			catch( Asn1Exception ex )
			{
				// Decoder failures outside DecodeROSEBuffer land here and the method returns
				// false.
				m_Log.ErrorException( "Asn1Exception", ex ) ;
			}
			catch (Exception ex)
			{
				m_Log.ErrorException("Exception", ex);
			}
			finally
			{
				if( m_Log.IsDebugEnabled )
				{
					m_Log.Debug( "OnData FinalReturnResult=" + bRetVal ) ;
				}
			}

            return bRetVal;
        }
        #endregion

        #region Logging ROSE-STOS-INTERFACE (CNInspector)
        /// <summary>
        /// NLog keeps MappedDiagnosticsContext values per thread. This fills StartTime and ConnId
        /// on a logging thread that did not call ActivateROSEProtocol, and leaves keys already
        /// present untouched.
        /// </summary>
        private void InitializeROSELog()
        {
            if (m_bEnableRoseLogOutput == false)
            {
                return;
            }

            if (!NLog.MappedDiagnosticsContext.Contains("StartTime"))
            {
                NLog.MappedDiagnosticsContext.Set("StartTime", System.DateTime.Now.ToString("yyyyMMdd"));
            }

            if (!NLog.MappedDiagnosticsContext.Contains("ConnId"))
            {
                NLog.MappedDiagnosticsContext.Set("ConnId", m_sSrvConnectionId);
            }
        }

        /// <summary>
        /// Writes one outgoing request to m_ROSElogger. For connection X, argument type T, invoke 5
        /// and operation 12, the prefix is a newline, the UTC time, then "Conn=X REQUEST=T",
        /// "InvokeMsg.invokeID=5" and "InvokeMsg.operationID=12", each followed by a newline. The
        /// prefix is passed to Print with 3, and the printed text is trimmed of leading and
        /// trailing whitespace.
        /// </summary>
        private void PrintROSELog(InvokePDU invokePDU, Asn1Type requestArgument)
        {
            if (m_bEnableRoseLogOutput == false)
            {
                return;
            }

            if (m_ROSElogger == null)
            {
                return;
            }

            try
            {
                string sMsgToPrint = String.Empty;

                // T and Z are not format specifiers here, so they appear literally around the UTC
                // time.
                string sTimeString = DateTime.UtcNow.ToString("yyyy/MM/ddTHH:mm:ss.ffffZ");

                string sConnId = String.Format("Conn={0} REQUEST={1}", m_sSrvConnectionId, requestArgument.GetType().Name);
                string transactionIdStr = String.Format("InvokeMsg.invokeID={0}", invokePDU.invokeID);
                string operationIdStr = String.Format("InvokeMsg.operationID={0}", invokePDU.operationValue.mValue);

                string sMessagePrefix = String.Format("{0}{1}{0}{2}{0}{3}{0}{4}{0}",
                    System.Environment.NewLine,
                    sTimeString,
                    sConnId, transactionIdStr, operationIdStr);

                StringBuilder buf = new StringBuilder();
                StringWriter sw = new StringWriter(buf);
                // Throws if requestArgument is null; the catch below logs that instead of letting
                // it reach AsnInvoke or AsnEvent.
                requestArgument.Print(sw, sMessagePrefix, 3);

                sw.Flush();
                sMsgToPrint = buf.ToString();
                sMsgToPrint = sMsgToPrint.Trim();
                sw.Close();

                // Called at write time, not at activation, so the diagnostics keys exist on
                // whichever thread does the logging.
                InitializeROSELog();

                // The connection id goes before the printed body, which already carries it in the
                // Conn= line.
                m_ROSElogger.Info("***ROSERequest***{0}{1}", m_sSrvConnectionId, sMsgToPrint);
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Exception while WriteRoseLogBeforeSend", ex);
            }
        }

        /// <summary>
        /// Writes one answer to m_ROSElogger with the same prefix layout as the request overload.
        /// The Conn line says RESULT and Success, and the error body is printed only when
        /// bIsSuccess is false and error is not null.
        /// </summary>
        private void PrintROSELog(long invokeId, int operationId, bool bIsSuccess, Asn1Type result, Asn1Type error = null)
        {
            if (m_bEnableRoseLogOutput == false)
            {
                return;
            }

            if (m_ROSElogger == null)
            {
                return;
            }

            try
            {
                string sMsgToPrint = string.Empty;

                string sTimeString = DateTime.UtcNow.ToString("yyyy/MM/ddTHH:mm:ss.ffffZ");

                string sConnId = String.Format("Conn={0} RESULT={1} (Success={2})", m_sSrvConnectionId, result.GetType().Name, bIsSuccess);
                string transactionIdStr = String.Format("InvokeMsg.invokeID={0}", invokeId);
                string operationIdStr = String.Format("InvokeMsg.operationID={0}", operationId);

                string sMessagePrefix = String.Format("{0}{1}{0}{2}{0}{3}{0}{4}{0}",
                    System.Environment.NewLine,
                    sTimeString,
                    sConnId, transactionIdStr, operationIdStr);

                StringBuilder buf = new StringBuilder();
                StringWriter sw = new StringWriter(buf);
                result.Print(sw, sMessagePrefix, 3);
                if (!bIsSuccess && error != null)
                {
                    // The error body gets its own fixed prefix instead of the time and id lines,
                    // so it follows the result text in the same entry.
                    error.Print(sw, "***Error***", 3);
                }

                sw.Flush();
                sMsgToPrint = buf.ToString();
                sMsgToPrint = sMsgToPrint.Trim();
                sw.Close();

                InitializeROSELog();

                // Results use the same ***ROSERequest*** marker as requests; the Conn line's
                // RESULT= tells them apart.
                m_ROSElogger.Info("***ROSERequest***{0}{1}", m_sSrvConnectionId, sMsgToPrint);
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Exception while WriteRoseLogAfterReceived", ex);
            }
        }
        #endregion
        
        #region Static methods
        /// <summary>
        /// Maps a ROSE_* code to display text. For example 0x0200 gives "Reject: mistyped
        /// argument", while an unlisted value such as 0x0700 falls to the default and gives
        /// "Unknown Error: 1792".
        /// </summary>
        public static string GetErrorString(long lErrorValue)
        {
            string szError = string.Empty;
            switch (lErrorValue)
            {
                case ROSE_NOERROR:
                    { szError = "No Error"; } break;
                case ROSE_ERROR:
                    { szError = "Protocol Error"; } break;
                case ROSE_TE_TRANSPORTFAILED:
                    { szError = "Transport Error: Transmission failed"; } break;
                case ROSE_TE_SHUTDOWN:
                    { szError = "Transport Error: Connection closed"; } break;
                case ROSE_TE_TIMEOUT:
                    { szError = "Transport Error: Connection timeout"; } break;
                case ROSE_REJECT_INVALID_ANSWER:
                    { szError = "Protocol Error: Invalid answer"; } break;
                case ROSE_REJECT_DECODE_FAILED:
                    { szError = "Protocol Error: Decoding failed"; } break;
                case ROSE_REJECT_UNKNOWNOPERATION:
                    { szError = "Reject: Operation unknown"; } break;
                case ROSE_REJECT_MISTYPEDARGUMENT:
                    { szError = "Reject: mistyped argument"; } break;
                case ROSE_REJECT_INVALIDSESSIONID:
                    { szError = "Reject: invalid sessionId"; } break;
                case ROSE_REJECT_STARTSSLREQUIRED:
                    { szError = "Reject: StartSSL required"; } break;
                case ROSE_REJECT_FUNCTIONMISSING:
                    { szError = "Reject: function missing"; } break;
                case ROSE_REJECT_UNKNOWN:
                    { szError = "Reject: unknown reason"; } break;
                default:
                    { szError = string.Format("Unknown Error: {0}", lErrorValue); } break;
            }
            return szError;
        }
        #endregion

        #region Public Ahl Methods
        /// <summary>
        /// Passes the object straight to the invoke-message manager; this class does not use it
        /// itself.
        /// </summary>
        public void SetDisposableLockObject(IDisposableLockObject obj)
        {
            m_invokeMessage.SetDisposableLockObject(obj);
        }
        #endregion

        #region Public methods

		// bActivatedProtocol: Control the LogOutput on/off
        public void ActivateROSEProtocol(bool bActivateProtocol, string sSrvConnectionId)
        {
            // The flag, connection id and logger are set together under the lock. The logger is
            // fetched even when the flag is false, and PrintROSELog then returns early on the flag
            // alone. Unlike InitializeROSELog, the two diagnostics keys are overwritten here for
            // the calling thread.
            lock (_syncroot)
            {
                m_bEnableRoseLogOutput = bActivateProtocol;
                m_sSrvConnectionId = sSrvConnectionId;

                m_ROSElogger = NLog.LogManager.GetCurrentClassLogger();

                NLog.MappedDiagnosticsContext.Set("StartTime", System.DateTime.Now.ToString("yyyyMMdd"));
                NLog.MappedDiagnosticsContext.Set("ConnId", m_sSrvConnectionId);
            }
        }
        /// <summary>
        /// Must be assigned before AsnInvoke, AsnEvent, SendReject or InvokeParseResult send
        /// anything.
        /// </summary>
        public ITransportLayer transportLayer
        {
            get { return _Transport; }
            set { _Transport = value; }
        }

        /// <summary>
        /// Only SetMaxInvokeWaitTime writes it from outside the constructor.
        /// </summary>
        public int iMaxInvokeTimeoutMilliSec
        {
            get { return m_lMaxInvokeTimeoutMilliSec; }
            private set { m_lMaxInvokeTimeoutMilliSec = value; }
        }

        // Objektweiter unique Counter
        public long GetNextInvokeID()
        {
            long lRetVal = 0;

            lock (_syncroot)
            {
                // Pre-increment, so the first ID is 1. Each call, including the one in AsnEvent,
                // consumes a value even though events never receive an answer.
                lRetVal = ++m_lInvokeCounter;
            }

            return lRetVal;
        }

        /// Set the maximum time a process should wait for a result.
        /// 	
        /// Set the maximum time a process should wait for a result. If the response
        /// takes longer than the specified time the invoke fails.
        /// 	
        /// Maximum Wait Time in ms
        public void SetMaxInvokeWaitTime(int iMaxTimeInMilliSec)
        {
            // No range check. A value of 0 or less makes callers that pass -1 return right after
            // sending without waiting.
            iMaxInvokeTimeoutMilliSec = iMaxTimeInMilliSec;
        }

        /// Stop all pending operations
        /// 	
        /// Stop all pending operations and release them with the error
        /// EServiceReturnValue.eServiceFinalized status.
        public void StopProcessing()
        {
			// Outgoing waiters are released before incoming invokes are flushed. Both run under
			// _syncroot, so no OnROSEMessage dispatch runs in between, and any exception is logged
			// and swallowed.
			try
			{
				lock( _syncroot )
				{
				 	if( m_Log.IsDebugEnabled )
				 	{
						m_Log.Debug( "StopProcessing/CompleteAllPendingOperations" ) ;
				 	}
					CompleteAllPendingOperations() ;

				 	if( m_Log.IsDebugEnabled )
				 	{
						m_Log.Debug( "StopProcessing/CompleteAllPendingInvokes" ) ;
				 	}
					CompleteAllPendingInvokes() ;
				}
			}
			catch( Exception ex )
			{
				m_Log.ErrorException( "Error:", ex ) ;
			}
			finally
			{
				if( m_Log.IsDebugEnabled )
				{
					m_Log.Debug( "StopProcessing/Finished" ) ;
				}
			}
        }

        /// Invoke an operation at the remote host.
        /// 	
        /// Invoke an operation at the remote host and wait for the results.
        /// 	
        /// 		
        /// 			Byte stream input with ASN.1 data
        /// 		
        /// 		
        /// 			returns byte stream with ASN.1 data
        /// 		
        /// 
        /// 
        /// 
        /// 
        /// 		
        /// Returns one of the Acse Errors defined in
        /// #el_ENetCLRLib.AcseProtocol#
        public Int64 AsnInvoke(Asn1Type argument,
                                Asn1Type result,
                                    Asn1Type error,int iTimeout, int iOperationID)
        {
            // Synchronous call. It encodes the argument, builds and encodes the invoke, sends it
            // and waits through SendInvoke, then decodes the answer body into the caller's result
            // or error object. The return value is ROSE_NOERROR, ROSE_ERROR with error filled, or
            // a transport or reject code.
            Int64 lRetVal = 0;
            Int64 lInvokeID = 0;
            // Both times start equal, so a call that fails before the send logs Time=0 in the
            // finally block.
            DateTime startTime = DateTime.UtcNow;
            DateTime endTime = DateTime.UtcNow;

            try
            {
                Asn1BerEncodeBuffer encodeBuffer = new Asn1BerEncodeBuffer();
                Asn1BerDecodeBuffer resultBuffer = null;
                Asn1BerDecodeBuffer errorBuffer = null;

                // The argument is encoded before an invoke ID is taken, so an argument that fails
                // to encode consumes no ID.
                if (!EncodeASN1Buffer(ref argument, ref encodeBuffer, true))
                {
                    return lRetVal = ROSE_REJECT_MISTYPEDARGUMENT;
                }

                // The encoded argument becomes the open-type body of the InvokePDU; the same
                // encode buffer then receives the outer RosePDU encoding below.
                Asn1OpenType invokeBuffer = new Asn1OpenType(encodeBuffer);

                Asn1Integer operationId = new Asn1Integer(iOperationID);

                lInvokeID = GetNextInvokeID();
                InvokeIDType invokeID = new InvokeIDType(lInvokeID);

                // The second InvokePDU field is left null; only the ID, operation code and
                // argument body are filled.
                InvokePDU invokePDU = new InvokePDU(invokeID, null, operationId, invokeBuffer);

                RosePDU rosePDU = new RosePDU();

                rosePDU.Set_invokePDU(invokePDU);

                if (!EncodeROSEBuffer(ref rosePDU, ref encodeBuffer, true))
                {
                    return lRetVal = ROSE_REJECT_MISTYPEDARGUMENT;
                }

                if (m_bEnableRoseLogOutput)
                {
                    PrintROSELog(invokePDU, argument);
                }

                // With iTimeout -1 the default wait applies. With 0 or less after that, SendInvoke
                // returns ROSE_NOERROR without waiting and both buffers stay null, so the decode
                // below sees a null buffer, reports success and leaves result untouched.
                lRetVal = SendInvoke(invokeID, encodeBuffer, ref resultBuffer, ref errorBuffer, iTimeout);

                endTime = DateTime.UtcNow;

                bool bIsSuccess = false;
                // Reject, timeout and transport codes pass through unchanged, with bIsSuccess
                // false.
                switch (lRetVal)
                {
                    case ROSE_NOERROR:
                        {
                            bIsSuccess = true;
                            // Decodes in place into the object the caller supplied, so the caller
                            // reads the answer from its own result instance.
                            if (!DecodeASN1Buffer(ref result, ref resultBuffer))
                            {
                                lRetVal = ROSE_REJECT_DECODE_FAILED;
                            }
                        }
                        break;
                    case ROSE_ERROR:
                        {
                            bIsSuccess = false;
                            // The error body is decoded into the caller's error object. ROSE_ERROR
                            // stays the return value only if that decode succeeds.
                            if (!DecodeASN1Buffer(ref error, ref errorBuffer))
                            {
                                lRetVal = ROSE_REJECT_DECODE_FAILED;
                            }
                        }
                        break;
                }

                if (m_bEnableRoseLogOutput)
                {
                    PrintROSELog(invokeID.mValue, iOperationID, bIsSuccess, result, error);
                }
            }
            catch (Asn1Exception ex)
            {
                m_Log.ErrorException("Asn1Exception:", ex);
                // ASN.1 failures map to ROSE_REJECT_UNKNOWN, while any other exception counts as a
                // transport failure.
                lRetVal = ROSE_REJECT_UNKNOWN;
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error:", ex);
                lRetVal = ROSE_TE_TRANSPORTFAILED;

            }
            finally
            {
                {
                    // Runs on every exit, including the early returns. The code is logged both as
                    // a number and cast to E_PROTOCOLERROR.
                    TimeSpan ts = (TimeSpan)(endTime - startTime);
                    if( m_Log.IsInfoEnabled )
                    {
                        m_Log.Info( "AsnInvoke/SendInvoke [Invoke={0}/{1}] [Arg={2}] [Result={3}/{4}] [Time={5}ms]",
                                lInvokeID, iOperationID, argument.GetType().Name, lRetVal, (E_PROTOCOLERROR)lRetVal, ts.TotalMilliseconds
                                ) ;
                    }
                }
            }
            return lRetVal;
        }

        /// Wait for the response to an invoke.
        /// 	
        /// Wait for the response to an asynchronous invoke previously made which
        /// returned a valid AsnInvokeID. This function returns after the result
        /// for the PENDING_INVOKE has been received or the timeout given has
        /// expired.
        /// 	
        /// A valid ASN Invoke ID received by calling AsnInvoke.
        /// 		
        /// maximum time until the result must be received in milliseconds.
        /// 		
        /// 			Result of the asynchronous invocation if the return is other than
        /// 			ROSE_ERROR.
        /// 		
        /// 		
        /// 			Error message if the return value is ROSE_ERROR.
        /// 		
        /// 		
        protected Int64 SendInvoke(
            InvokeIDType invokeID,
            Asn1BerEncodeBuffer invoke,
            ref Asn1BerDecodeBuffer result,
            ref Asn1BerDecodeBuffer error,
            int iTimeout) // milliseconds
        {
            // Stays ROSE_NOERROR through a send with no wait; each branch below replaces it with
            // the outcome.
            Int64 lReturn = ROSE_NOERROR;

            try
            {
                // The entry is registered before the bytes go out, so a reply handled by
                // OnROSEMessage right after Send already finds it to complete.
                AsnPendingOperation pendingOperation = m_AsnPendingOperationManager.AddOperation(invokeID);

                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("SendInvoke [InvokeID={0}]", invokeID.ToString());
                }

                // Any nonzero Send result is returned as is, without waiting.
                lReturn = _Transport.Send(invoke.MsgCopy);
                if (lReturn != ROSE_NOERROR)
                {
                    m_Log.Warn("SendInvoke [InvokeID={0}] [Result={1}]", invokeID.ToString(), lReturn);
                    return lReturn;
                }

                // -1 is the marker for the configured default wait time.
                if (iTimeout == -1)
                {
                    iTimeout = iMaxInvokeTimeoutMilliSec;
                }

                // A non-positive wait means send only: ROSE_NOERROR is returned and the result and
                // error buffers are not assigned.
                if ((lReturn == ROSE_NOERROR) && (iTimeout <= 0))
                {
                    lReturn = ROSE_NOERROR;
                    return lReturn;
                }
                
                if (iTimeout > 0)
                {
                    // false here means the wait elapsed without OnROSEMessage or StopProcessing
                    // completing the entry.
                    if (pendingOperation.WaitForComplete(iTimeout))
                    {
                        lReturn = pendingOperation.lRoseResult;

                        RosePDU answer = pendingOperation.answerMessage;
                        // A completion without an answer PDU counts as an invalid answer.
                        if (answer == null)
                        {
                            lReturn = SnaccROSEBase.ROSE_REJECT_INVALID_ANSWER;
                            return lReturn;
                        }

                        // The answer's choice decides the code: result gives NOERROR, error gives
                        // ROSE_ERROR, reject gives a mapped reject code, and anything else gives
                        // INVALID_ANSWER.
                        switch (answer.ChoiceID)
                        {
                            case (int)ROSEMessageType.returnResultPDU: // RESULTPDU
                                {
                                    lReturn = ROSE_NOERROR;

                                    ReturnResultPDU resultPDU = (ReturnResultPDU)pendingOperation.answerMessage.GetElement();

                                    if( resultPDU != null )
                                    {
                                        // The decode buffer is built over the raw bytes of the
                                        // result open type; AsnInvoke decodes them into the
                                        // caller's result object.
                                        result = new Asn1BerDecodeBuffer(resultPDU.aSeq.result.mValue);

                                        if (m_Log.IsDebugEnabled)
                                        {
                                            m_Log.Debug("SendInvoke [InvokeID={0}] [Operation={1}] resultPDU {2}", invokeID, pendingOperation.answerMessage.ChoiceID, result.ToString());
                                        }
                                    }
                                }
                                break;

                            case (int)ROSEMessageType.returnErrorPDU: // ERRORPDU
                                {
                                    lReturn = ROSE_ERROR;

                                    ReturnErrorPDU errorPDU = (ReturnErrorPDU)pendingOperation.answerMessage.GetElement();

                                    if( errorPDU != null )
                                    {
                                        // The error parameter bytes are handed back for AsnInvoke
                                        // to decode into the caller's error object.
                                        error = new Asn1BerDecodeBuffer(errorPDU.parameter.mValue);

                                        m_Log.Warn("SendInvoke [InvokeID={0}] [Operation={1}] errorPDU {2}", invokeID , pendingOperation.answerMessage.ChoiceID, error.ToString());
                                    }
                                }
                                break;
                            case (int)ROSEMessageType.rejectPDU: // REJECTPDU
                                {
                                    // Stays ROSE_REJECT_UNKNOWN unless the reject carries an
                                    // invoke problem with one of the three reasons checked below.
                                    long reasonError = ROSE_REJECT_UNKNOWN;

                                    RejectPDU rejectPDU = (RejectPDU)pendingOperation.answerMessage.GetElement();

                                    // invokePDU 2, errorPDU 3, CPDU 5, SrvStoppedPDU 6
                                    // 1 GeneralProblem, 2 InvokeProlbem, 3 ReturnResultProblem 4 returnErrorProblem
                                    if( rejectPDU != null && rejectPDU.problem.ChoiceID.Equals(2) )
                                    {
                                        // Only problem choice 2, an invoke problem, is examined.
                                        // Other problem kinds, unchecked reasons and a null reject
                                        // all yield ROSE_REJECT_UNKNOWN.
                                        InvokeProblem invokeProblem = (InvokeProblem)rejectPDU.problem.GetElement();

                                        if (invokeProblem.Equals((Int64)E_INVOKEREJECTREASON.UNRECOGNIZED_OPERATION))
                                        {
                                            reasonError = ROSE_REJECT_UNKNOWNOPERATION;
                                        }
                                        else if (invokeProblem.Equals((Int64)E_INVOKEREJECTREASON.MISTYPED_ARGUMENT))
                                        {
                                            reasonError = ROSE_REJECT_MISTYPEDARGUMENT;
                                        }
                                        else if (invokeProblem.Equals((Int64)E_INVOKEREJECTREASON.RESOURCE_LIMITATION))
                                        {
                                            reasonError = ROSE_REJECT_FUNCTIONMISSING;
                                        }
                                        m_Log.Warn("SendInvoke [InvokeID={0}] [Operation={1}] rejectPDU {2}", invokeID , pendingOperation.answerMessage.ChoiceID, reasonError);
                                    }
                                    else
                                    {
                                        m_Log.Warn("SendInvoke [InvokeID={0}] [Operation={1}] rejectPDU/unknown {2}", invokeID , pendingOperation.answerMessage.ChoiceID, reasonError);
                                    }
                                    lReturn = reasonError;
                                }
                                break;

                            default:
                                lReturn = ROSE_REJECT_INVALID_ANSWER;
                                m_Log.Warn("SendInvoke [InvokeID={0}] [Operation={1}] InvalidAnswer {2}", invokeID , pendingOperation.answerMessage.ChoiceID, lReturn);
                                break;
                        }
                    }
                    else
                    {
                        // The operation entry is still removed in the finally block, even though
                        // no answer arrived.
                        lReturn = SnaccROSEBase.ROSE_TE_TIMEOUT;
                    }
                }
                return lReturn;
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("SendInvoke Exception: " + invokeID, ex);
                // Any exception, including one from a null transport, is reported as a transport
                // failure.
                lReturn = ROSE_TE_TRANSPORTFAILED;
            }
            finally
            {
                // Runs on every exit path, including the early returns after a failed send, after
                // a send with no wait and after a timeout.
                m_AsnPendingOperationManager.RemoveOperation(invokeID);

                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("SendInvoke completed [InvokeID={0}] [Result={1}]", invokeID, lReturn);
                }
            }

            return lReturn;
        }

        /// Invoke an operation at the remote host.
        /// 	
        /// Invoke an operation at the remote host and do not wait for results (event).
        /// 	
        /// 		
        /// 			Byte stream input with ASN.1 data
        /// 		
        /// 		
        /// 			returns byte stream with ASN.1 data
        /// 		
        /// 
        /// 
        /// 
        /// 
        /// 		
        /// Returns one of the Acse Errors defined in
        /// #el_ENetCLRLib.AcseProtocol#
        public Int64 AsnEvent(Asn1Type argument, int iOperationID)
        {
            // One-way send. It uses the same argument and invoke encoding as AsnInvoke, but
            // registers no pending operation and waits for nothing. Every exception, ASN.1
            // failures included, is reported as ROSE_TE_TRANSPORTFAILED.
            Int64 lRetVal = 0;
            Int64 lInvokeID = 0;
            DateTime startTime = DateTime.UtcNow;
            DateTime endTime = DateTime.UtcNow;

            try
            {
                Asn1BerEncodeBuffer encodeBuffer = new Asn1BerEncodeBuffer();

                if (!EncodeASN1Buffer(ref argument, ref encodeBuffer, true))
                {
                    return lRetVal = ROSE_REJECT_MISTYPEDARGUMENT;
                }

                Asn1OpenType invokeBuffer = new Asn1OpenType(encodeBuffer);

                Asn1Integer operationId = new Asn1Integer(iOperationID);

                // The invoke still carries a fresh ID, although no answer is correlated with it.
                lInvokeID = GetNextInvokeID();
                InvokeIDType invokeID = new InvokeIDType(lInvokeID);

                InvokePDU invokePDU = new InvokePDU(invokeID, null, operationId, invokeBuffer);

                RosePDU rosePDU = new RosePDU();

                rosePDU.Set_invokePDU(invokePDU);

                if (!EncodeROSEBuffer(ref rosePDU, ref encodeBuffer, true))
                {
                    return lRetVal = ROSE_REJECT_MISTYPEDARGUMENT;
                }

                if (m_bEnableRoseLogOutput)
                {
                    PrintROSELog(invokePDU, argument);
                }

                // The Send result is the return value; no answer is decoded.
                lRetVal = _Transport.Send(encodeBuffer.MsgCopy);
                endTime = DateTime.UtcNow;

            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error:", ex);
                lRetVal = ROSE_TE_TRANSPORTFAILED;
            }
            finally
            {
                {
                    TimeSpan ts = (TimeSpan)(endTime - startTime);
                    if( m_Log.IsInfoEnabled )
                    {
                        m_Log.Info( "AsnEvent/SendInvoke [Invoke={0}/{1}] [Arg={2}] [Result={3}/{4}] [Time={5}ms]",
                                lInvokeID, iOperationID, argument.GetType().Name, lRetVal, (E_PROTOCOLERROR)lRetVal, ts.TotalMilliseconds
                                ) ;
                    }
                }
            }
            return lRetVal;
        }

        /// Send a reject PDU.
        /// 	
        /// Send a ROSE reject PDU to the other side.
        /// 	
        /// 		
        /// 			ROSE Reject PDU that must be send by SNACC.
        /// 		
        /// 
        protected Int64 SendReject(RejectPDU reject)
        {
            // Starts at ROSE_NOERROR and is replaced by the encode failure code, the Send result
            // or the transport-failure code.
            Int64 lRetVal = ROSE_NOERROR;

            try
            {
                // The reject is placed directly under the rejectPDU choice instead of through a
                // setter.
                RosePDU rosePDU = new RosePDU((byte)(ROSEMessageType.rejectPDU), reject);

                Asn1BerEncodeBuffer rejectBuffer = new Asn1BerEncodeBuffer();
                // Encoded with explicit tagging off, while the invoke, result and error paths pass
                // true.
                if (!EncodeROSEBuffer(ref rosePDU, ref rejectBuffer, false))
                {
                    return lRetVal = ROSE_REJECT_MISTYPEDARGUMENT;
                }

                if (m_Log.IsInfoEnabled)
                {
                    m_Log.Info( "SendReject [InvokeId={0}] {1}", reject.invokedID, rejectBuffer ) ;
                }

                // No answer is expected to a reject, so nothing is registered or awaited.
                lRetVal = _Transport.Send(rejectBuffer.MsgCopy);

                if (m_Log.IsInfoEnabled)
                {
                    m_Log.Info("SendReject [InvokeId={0}] [Result={1}]", reject.invokedID, (E_PROTOCOLERROR)lRetVal);
                }
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error:", ex);
                lRetVal = ROSE_TE_TRANSPORTFAILED;
            }
            finally
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("SendReject FinalReturnResult={0}", lRetVal);
                }
            }

            return lRetVal;
        }

        /// <summary>
        /// Builds a reject for a known invoke: invokedID choice 1 carries the ID and problem choice
        /// 2 carries the invoke problem, then SendReject encodes and sends it.
        /// </summary>
        public Int64 SendRejectInvoke(InvokeIDType invokeID, InvokeProblem problem)
        {
            Int64 lRetVal = ROSE_NOERROR;
            RejectPDU rejectPDU = new RejectPDU();

            try
            {
                // With the ID variant set, the invoking side's OnROSEMessage can complete its
                // pending operation from this reject.
                rejectPDU.invokedID = new RejectPDU_invokedID((byte)1, invokeID);
                rejectPDU.problem = new RejectPDU_problem((byte)2, problem);
                lRetVal = SendReject(rejectPDU);

            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error:", ex);
                lRetVal = ROSE_TE_TRANSPORTFAILED;
            }
            finally
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("SendRejectInvoke FinalReturnResult={0}", lRetVal);
                }
            }


            return lRetVal;
        }
        #endregion

        #region Done internally

        /// <summary>
        /// Decodes into the caller's RosePDU. A null buffer returns true without decoding. Any
        /// exception is logged and returns false, and the ref parameters are never reassigned.
        /// </summary>
        private bool DecodeROSEBuffer(ref RosePDU rosePDU, ref Asn1BerDecodeBuffer decodeBuffer)
        {
            try
            {
                if (decodeBuffer != null)
                {
                    rosePDU.Decode(decodeBuffer);
                }

                return true;
            }
            catch(Asn1Exception ex)
            {
                m_Log.ErrorException("Asn1Exception while decoding rosePDU", ex);
                return false;
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Exception while decoding rosePDU", ex);
                return false;
            }
        }

        /// <summary>
        /// Encodes into the caller's buffer. A null buffer counts as success with nothing written,
        /// and exceptions become false after logging.
        /// </summary>
        private bool EncodeROSEBuffer(ref RosePDU rosePDU,
                                            ref Asn1BerEncodeBuffer encodeBuffer,
                                            bool bExplicitTagging = true)
        {
            try
            {
                if (encodeBuffer != null)
                {
                    rosePDU.Encode(encodeBuffer, bExplicitTagging);
                }

                return true;
            }
            catch (Asn1Exception ex)
            {
                m_Log.ErrorException("Asn1Exception while encoding rosePDU", ex);
                return false;
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Exception while encoding rosePDU", ex);
                return false;
            }
        }
        
        /// <summary>
        /// Decodes in place into the supplied object. A null buffer returns true and leaves it
        /// untouched, which is what AsnInvoke relies on after a send with no wait.
        /// </summary>
        private bool DecodeASN1Buffer(ref Asn1Type asn1Type, ref Asn1BerDecodeBuffer decodeBuffer)
        {
            try
            {
                if (decodeBuffer != null)
                {
                    asn1Type.Decode(decodeBuffer);
                }

                return true;
            }
            catch (Asn1Exception ex)
            {
                m_Log.ErrorException("Asn1Exception while decoding ASNbuffer", ex);
                return false;
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Exception while decoding ASNbuffer", ex);
                return false;
            }
        }

        /// <summary>
        /// Same contract as EncodeROSEBuffer, applied to an argument, result or error value.
        /// </summary>
        private bool EncodeASN1Buffer(ref Asn1Type asn1Type,
                                            ref Asn1BerEncodeBuffer encodeBuffer,
                                            bool bExplicitTagging = true)
        {
            try
            {
                if (encodeBuffer != null)
                {
                    asn1Type.Encode(encodeBuffer, bExplicitTagging);
                }

                return true;
            }
            catch (Asn1Exception ex)
            {
                m_Log.ErrorException("Asn1Exception while encoding ASNbuffer", ex);
                return false;
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Exception while encoding ASNbuffer", ex);
                return false;
            }
        }

        /// <summary>
        /// Sends an already encoded buffer with no exception handling of its own. Its callers
        /// SendResult and SendError catch around it.
        /// </summary>
        private Int64 SendResult(Asn1BerEncodeBuffer resultBuffer)
        {
            return _Transport.Send(resultBuffer.MsgCopy);
        }

        /// <summary>
        /// Answers an incoming invoke with a ReturnResultPDU that holds the invoke ID and an aSeq
        /// of the operation code plus the encoded value.
        /// </summary>
        private Int64 SendResult(InvokeIDType invokeID, int iOperationID, Asn1Type value)
        {
            // Stays ROSE_ERROR if an exception occurs, since the catch below only logs.
            Int64 lRetVal = ROSE_ERROR;

            try
            {
                Asn1BerEncodeBuffer resultBuffer = new Asn1BerEncodeBuffer();
                if (!EncodeASN1Buffer(ref value, ref resultBuffer, true))
                {
                    return lRetVal = ROSE_REJECT_MISTYPEDARGUMENT;
                }

                // The encoded value is taken out of resultBuffer as the result, together with
                // the operation code.
                ReturnResultPDU returnResultPDU = new ReturnResultPDU(invokeID);
                // On the invoking side SendInvoke reads the body back from aSeq.result.
                returnResultPDU.aSeq = new ReturnResultPDU_aSeq(new Asn1Integer(iOperationID), new Asn1OpenType(resultBuffer));

                RosePDU resultPDU = new RosePDU();

                resultPDU.Set_returnResultPDU(returnResultPDU);

                // The outer PDU encoding goes into the same buffer the value was encoded into.
                if (!EncodeROSEBuffer(ref resultPDU, ref resultBuffer, true))
                {
                    return lRetVal = ROSE_REJECT_MISTYPEDARGUMENT;
                }

                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("SendResult [Invoke={0}/{1}] [Arg={2}]",
                            invokeID, iOperationID, value.GetType().Name);
                }

                lRetVal = SendResult(resultBuffer);
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error:", ex);
            }
            finally
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("SendResult FinalReturnResult=" + lRetVal);
                }
            }

            return lRetVal;
        }

        /// <summary>
        /// Sends the answer for an incoming invoke. returnResult sends result through SendResult,
        /// and returnError sends error through SendError when it is not null. The answer is logged
        /// first when protocol output is on.
        /// </summary>
        public Int64 InvokeParseResult(
            InvokeResult invokeResult,
            int iOperationID,
            InvokeIDType iPinvokeID,
            Asn1Type result,
            Asn1Type error = null
            )
        {
            // Returned unchanged for returnReject, for returnError without an error value, or when
            // an exception occurs before a send result is assigned.
            Int64 lRetVal = (Int64)ROSE_REJECT_FUNCTIONMISSING;

            try
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("InvokeParseResult [Invoke={0}/{1}] [Arg={2}]",
                            iPinvokeID.mValue, iOperationID, result.GetType().Name);
                }

                if (m_bEnableRoseLogOutput)
                {
                    // Success is logged as true only for returnResult.
                    PrintROSELog(iPinvokeID.mValue, iOperationID, invokeResult == InvokeResult.returnResult, result, error);
                }

                switch (invokeResult)
                {
                    case InvokeResult.returnResult:
                        lRetVal = SendResult(iPinvokeID, iOperationID, result);
                        break;
                    case InvokeResult.returnError:
                        if (error != null)
                        {
                            lRetVal = SendError(iPinvokeID, iOperationID, error);
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error:", ex);
            }
            finally
            {
                if (m_Log.IsInfoEnabled)
                {
                    m_Log.Info("InvokeParseResult [Invoke={0}/{1}] [FinalReturnResult={2}]",
                            iPinvokeID.mValue, iOperationID, lRetVal);
                }
            }

            return lRetVal;
        }

        /// <summary>
        /// Sends an already encoded buffer as is; nothing in this class calls this overload.
        /// </summary>
        protected Int64 SendError(Asn1BerEncodeBuffer eventBuffer)
        {
            return _Transport.Send(eventBuffer.MsgCopy);
        }

        /// <summary>
        /// Answers an incoming invoke with a ReturnErrorPDU that holds the invoke ID and the
        /// encoded value as its parameter. Encode failures return ROSE_REJECT_MISTYPEDARGUMENT, and
        /// exceptions return ROSE_TE_TRANSPORTFAILED.
        /// </summary>
        protected Int64 SendError(InvokeIDType invokeID, int iOperationID, Asn1Type value)
        {
            Int64 lRetVal = ROSE_ERROR;

            try
            {
                Asn1BerEncodeBuffer resultBuffer = new Asn1BerEncodeBuffer();
                if (!EncodeASN1Buffer(ref value, ref resultBuffer, true))
                {
                    return lRetVal = ROSE_REJECT_MISTYPEDARGUMENT;
                }

                // The encoded value becomes the error parameter; SendInvoke on the invoking side
                // reads it back from parameter.
                Asn1OpenType invokeBuffer = new Asn1OpenType(resultBuffer);

                Asn1Integer operationId = new Asn1Integer(iOperationID);

                ReturnErrorPDU errorPDU = new ReturnErrorPDU();
                errorPDU.invokeID = invokeID;
                errorPDU.parameter = invokeBuffer;

                RosePDU rosePDU = new RosePDU();

                rosePDU.Set_returnErrorPDU(errorPDU);

                // As in SendResult, the outer RosePDU is encoded into the same buffer that holds
                // the value.
                if (!EncodeROSEBuffer(ref rosePDU, ref resultBuffer, true))
                {
                    return lRetVal = ROSE_REJECT_MISTYPEDARGUMENT;
                }

                // Transmission goes through the SendResult(buffer) helper, which sends the
                // buffer's message copy.
                lRetVal = SendResult(resultBuffer);
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error:", ex);
                lRetVal = ROSE_TE_TRANSPORTFAILED;
            }
            finally
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("SendError FinalReturnResult=" + lRetVal);
                }
            }

            return lRetVal;
        }
        #endregion

        #region Fetch incoming ROSE message
        /// 	
        /// 			The ROSE message shall be decoded and handed over to the application
        /// 			for processing (invoke or result or error of invoke or reject).  
        /// 	
        protected bool OnROSEMessage(RosePDU message, bool bAllowInvokes)
        {
            // Returns true only when the PDU's element has the type its choice promises; an
            // unknown choice returns false.
            bool bProcessed = false;

            try
            {
                // Everything below, the overridable hooks and AddInvoke included, runs while
                // _syncroot is held. It is therefore serialized against StopProcessing,
                // ActivateROSEProtocol and GetNextInvokeID.
                lock (_syncroot)
                {
                    switch (message.ChoiceID)
                    {
                        case (int)ROSEMessageType.invokePDU:
                            {
                                // Invokes are refused when the caller does not allow them.
                                if (bAllowInvokes == false)
                                {
                                    return bProcessed = false;
                                }

                                InvokePDU invokePDU = message.GetElement() as InvokePDU;
                                if (invokePDU != null)
                                {
                                    if (m_Log.IsDebugEnabled)
                                    {
                                        m_Log.Debug("OnROSEMessage invokePDU [InvokeID={0}]",
                                            invokePDU.invokeID);
                                    }

                                    OnInvokeMessage(invokePDU);

                                    bProcessed = true;
                                }
                            }
                            break;

                        case (int)ROSEMessageType.returnResultPDU:
                            {
                                ReturnResultPDU resultPDU = message.GetElement() as ReturnResultPDU;
                                if (resultPDU != null)
                                {
                                    if (m_Log.IsDebugEnabled)
                                    {
                                        m_Log.Debug("OnROSEMessage returnResultPDU [InvokeID={0}]",
                                            resultPDU.invokeID);
                                    }

                                    // The waiting SendInvoke is completed before the hook runs, so
                                    // the hook sees the result after the waiter may already be
                                    // released.
                                    m_AsnPendingOperationManager.CompleteOperation(resultPDU.invokeID, message);

                                    OnResultMessage(resultPDU);

                                    bProcessed = true;
                                }
                            }
                            break;
                        case (int)ROSEMessageType.returnErrorPDU:
                            {
                                ReturnErrorPDU returnErrorPDU = message.GetElement() as ReturnErrorPDU;
                                if (returnErrorPDU != null)
                                {
                                    if (m_Log.IsDebugEnabled)
                                    {
                                        m_Log.Debug("OnROSEMessage returnErrorPDU [InvokeID={0}]",
                                            returnErrorPDU.invokeID);
                                    }

                                    // Error answers complete the waiter the same way as results;
                                    // SendInvoke then tells them apart by the choice.
                                    m_AsnPendingOperationManager.CompleteOperation(returnErrorPDU.invokeID, message);

                                    OnErrorMessage(returnErrorPDU);

                                    bProcessed = true;
                                }
                            }
                            break;
                        case (int)ROSEMessageType.rejectPDU:
                            {
                                RejectPDU rejectPDU = message.GetElement() as RejectPDU;
                                if (rejectPDU != null)
                                {
                                    if (m_Log.IsDebugEnabled)
                                    {
                                        m_Log.Debug("OnROSEMessage rejectPDU [InvokeID={0}]",
                                            rejectPDU.invokedID);
                                    }

                                    // Only a reject carrying an InvokeIDType completes a waiter. A
                                    // reject with a NULL ID, as OnData sends when no ID was
                                    // decoded, reaches only the hook, so the waiter ends by
                                    // timeout or StopProcessing.
                                    if (rejectPDU.invokedID.ChoiceID == (Int32)E_INVOKEPROBLEM.INVOKEIDTYPE)
                                    {
                                        InvokeIDType rejectInvokeID = (InvokeIDType)rejectPDU.invokedID.GetElement();
                                        m_AsnPendingOperationManager.CompleteOperation(rejectInvokeID, message);
                                    }

                                    OnRejectMessage(rejectPDU);

                                    bProcessed = true;
                                }
                            }
                            break;


                        // Unknown choices are only logged, and bProcessed stays false.
                        default:
                            if (m_Log.IsDebugEnabled)
                            {
                                m_Log.Debug("OnROSEMessage [message.ChoiceID={0}]",
                                    message.ChoiceID);
                            }
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                // Exceptions from the hooks or the managers are logged here and leave the result
                // false, unless it was already set true.
                m_Log.ErrorException("OnROSEMessage Exception", ex);
            }
            finally
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("OnROSEMessage bProcessed={0}", bProcessed);
                }
            }

            return bProcessed;
        }
        #endregion

        #region Fetch incoming operations
        /// Hand an incoming invoke PDU over to the invoke message manager.
        public void OnInvokeMessage(InvokePDU pinvoke)
        {
            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("OnInvokeMessage [InvokeID={0}]", pinvoke.invokeID);
            }

            // Called from OnROSEMessage with _syncroot held. The invoke goes to the manager, and
            // StopProcessing later flushes it through CompleteAllPendingInvokes.
            m_invokeMessage.AddInvoke(pinvoke);
        }

        /// <summary>
        /// Empty by default. It runs under _syncroot after the matching pending operation has been
        /// completed.
        /// </summary>
        public virtual void OnResultMessage(ReturnResultPDU presult)
        {
        }

        /// <summary>
        /// Empty by default. It runs under _syncroot after the waiter for this error has been
        /// completed.
        /// </summary>
        public virtual void OnErrorMessage(ReturnErrorPDU error)
        {
        }

        /// <summary>
        /// Empty by default. It runs for every reject, including ones with a NULL invoke ID that
        /// complete no waiter.
        /// </summary>
        public virtual void OnRejectMessage(RejectPDU reject)
        {
        }
        #endregion

        #region Local Helper functions

        private void CompleteAllPendingOperations()
        {
            // Releases every outgoing invoke still waiting in SendInvoke; called by StopProcessing
            // under _syncroot.
            m_AsnPendingOperationManager.CompleteAllPendingOperations();
        }

        private void CompleteAllPendingInvokes()
        {
            // Completes the incoming invokes the manager still holds; called by StopProcessing
            // after the outgoing ones.
            m_invokeMessage.CompleteAllPendingInvokes();
        }
        #endregion

    }
}
