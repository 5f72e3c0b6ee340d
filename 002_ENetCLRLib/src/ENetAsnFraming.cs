/*
 * Reassembles BER-encoded elements from a byte stream: OnData appends each incoming chunk to a
 * shared buffer, reads the tag-and-length header at its front to learn the size of the first
 * element, and hands every complete element to the data sink as its own array, keeping any partial
 * rest for the next call. Outgoing calls such as Send, TLS setup, ports and error queries go
 * straight to the wrapped transport. Connect, StartProcessing, StopProcessing and Disconnect only
 * move a local status, and input is accepted only while that status is CONNECTED or PROCESSING.
 * Both transportLayer and dataSink must be set before use.
 */
using NLog;
using Com.Garlabex.Asn1.Runtime;
using Jallavik.Shared.Common;
using System;
using System.Collections.Generic;


namespace ENetCLRLib
{
    public class ENetAsnFraming : ITransportLayer, ITransportLayerDataSink, IDisposable
    {
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Guards only the framing status. The byte buffer is locked separately, through
        /// _bufferSync.
        /// </summary>
        volatile Object _syncroot;

        /// <summary>
        /// Lower layer called by every forwarding member, which throw while it is still null.
        /// </summary>
        private ITransportLayer _Transport;
        
        private ITransportLayerDataSink _DataSink;
        /// <summary>
        /// Bytes received but not yet handed on; only whole elements are removed from the front, so
        /// the next header is expected at index 0. Dispose sets it to null, after which OnData
        /// ignores input.
        /// </summary>
        private volatile List<byte> _DataBuffer;
        private readonly Object _bufferSync = new Object();

        /// <summary>
        /// Starts DISCONNECTED, so OnData drops everything until Connect or StartProcessing is
        /// called.
        /// </summary>
        private E_STATUSTYP m_eFramingStatus = E_STATUSTYP.DISCONNECTED;

        public ENetAsnFraming()
        {
            _syncroot = new Object();
            _DataBuffer = new List<byte>(8192);
        }
        
        /// <summary>
        /// Takes _bufferSync, so a running OnData finishes first; the transport and sink are left
        /// untouched.
        /// </summary>
        public void Dispose()
        {
            try
            {
                lock(_bufferSync)
                {
                if(_DataBuffer != null)
                {
                    _DataBuffer.Clear();
                    _DataBuffer = null;
                }
                }
            }
            catch(Exception e)
            {
                m_Log.ErrorException("DisposeError:",e);
            }
        }
        
        #region ENetAsnFraming ITransportLayer Interface Implementaion

        public DateTime GetDateLastCommandSend()
        {
            return _Transport.GetDateLastCommandSend();
        }

        public E_STATUSTYP GetStatus()
        {
            lock(_syncroot)
            {
                return(m_eFramingStatus);
            }
        }
        
        private void SetFramingStatus(E_STATUSTYP newFramingStatus)
        {
            lock(_syncroot)
            {
                m_eFramingStatus = newFramingStatus;
            }

        }
        
        /// <summary>
        /// Like Disconnect and StartProcessing, this only changes the local status and never calls
        /// the transport.
        /// </summary>
        public Int64 Connect()
        {
            SetFramingStatus(E_STATUSTYP.CONNECTED);
            
            return(0);
        }
        
        public Int64 Disconnect()
        {
            SetFramingStatus(E_STATUSTYP.DISCONNECTED);

            return(0);
        }

        public Int64 StartProcessing()
        {
            SetFramingStatus(E_STATUSTYP.PROCESSING);

            return(0);
        }

        /// <summary>
        /// STOPPING is set before waiting for _bufferSync, so an OnData loop holding the lock stops
        /// at its next status check; only then is the buffer cleared and the status set to
        /// DISCONNECTED.
        /// </summary>
        public Int64 StopProcessing()
        {
            SetFramingStatus(E_STATUSTYP.STOPPING);
            
            try
            {
                lock(_bufferSync)
                {
                if(_DataBuffer != null)
                    _DataBuffer.Clear();

                SetFramingStatus(E_STATUSTYP.DISCONNECTED);
                }
            }
            catch(Exception e)
            {
                m_Log.ErrorException("Error:",e);
                SetFramingStatus(E_STATUSTYP.ERROR);
                return -1;
            }

            return (0);
        }

        public Int64 StartTLS(Boolean bValidateCert)
        {
            return(_Transport.StartTLS(bValidateCert));
        }
    
        public Int64 PrepareStartTLS(Boolean bEnable)
        {
            return(_Transport.PrepareStartTLS(bEnable));
        }

        /// <summary>
        /// Bytes pass through unchanged; no header is added or checked on the way out.
        /// </summary>
        public Int64 Send(Byte[] data)
        {
            return(_Transport.Send(data));
        }

        public Boolean UseTLS
        {
            get
            {
                return(_Transport.UseTLS);
            }
        }

        public Int32 LocalPort
        {
            get
            {
                return _Transport.LocalPort;
            }
        }
        
        public Int32 RemotePort
        {
            get
            {
                return _Transport.RemotePort;
            }
        }

        /// <summary>
        /// Returns the total size of the first element, header included, or 0 while that cannot be
        /// known; a one-byte tag at index 0 is assumed and the length is read from index 1.
        /// </summary>
        private Int32 getDataElementLength(List<Byte> data)
        {
            try
            {
                lock(((System.Collections.ICollection)data).SyncRoot)
                {
                    Int32 BlockSize = data.Count;

                    if(BlockSize < 2)
                    {
                        if(m_Log.IsDebugEnabled)
                            m_Log.Debug("paket size <2");

                        return(0);
                    }
                    
                    Int32 i = 1;
                    Boolean bBlockIncompleteLength = false;
                    Boolean bBlockInvalidLength = false;
    
                    // Short form (below 0x80) is the content length itself; the long-form cases
                    // replace iBlockSize, and a byte with no case keeps its own value as the
                    // length.
                    Int32 iBlockSize = data[i];
                    Int32 iBlockSizeLength = data[i];
                    i++;
    
                    switch(iBlockSizeLength)
                    {
                        // 0x81 takes one more length byte, e.g. 30 81 C8 gives 200 content bytes,
                        // so at least 3 bytes must be present.
                        case 0x81 :
                            if(BlockSize < 3)
                                bBlockIncompleteLength = true;
                            else
                            {
                                iBlockSize = data[i];
                                i++;
                            }
                            break;
                            
                        case 0x82 :
                            if(BlockSize < 4)
                                bBlockIncompleteLength = true;
                            else
                            {
                                iBlockSize = data[i]*256 + data[i+1];
                                i = i + 2;
                            }
                            break;
                            
                        case 0x83 :
                            if(BlockSize < 5)
                                bBlockIncompleteLength = true;
                            else
                            {
                                iBlockSize = data[i]*65536;
                                iBlockSize += data[i+1]*256;
                                iBlockSize += data[i+2];
                                i = i + 3;
                            }
                            break;
                            
                        case 0x84 :
                            if(BlockSize < 6)
                                bBlockIncompleteLength = true;
                            else
                            {
                                // Computed in Int64 so a top byte of 0x80 or more cannot overflow
                                // before the range check.
                                Int64 lBlockSize = (Int64)data[i]*16777216;
                                lBlockSize += data[i+1]*65536;
                                lBlockSize += data[i+2]*256;
                                lBlockSize += data[i+3];
                                i = i + 4;

                                // Leaves room for adding the header length i, so the total still
                                // fits in Int32.
                                if(lBlockSize > (Int64)Int32.MaxValue - i)
                                    bBlockInvalidLength = true;
                                else
                                    iBlockSize = (Int32)lBlockSize;
                            }
                            break;
                    }

                    // ERROR makes OnData stop at its next status check and drop later chunks.
                    if(bBlockInvalidLength == true)
                    {
                        m_Log.Error("element Length out of range, TCP package data corrupt [BlockSize={0:x8}] [DataSize={1:x8}] [BlockSizeLength={2:x8}]",i,BlockSize,iBlockSizeLength);
                        SetFramingStatus(E_STATUSTYP.ERROR);
                        return(0);
                    }
    
                    // Adds the header: 30 05 gives 5 + 2 = 7, and 30 82 01 00 gives 256 + 4 = 260.
                    iBlockSize = iBlockSize + i;
    
                    // A header not yet fully received returns 0 without changing the status, so
                    // the bytes stay buffered and are measured again on the next call.
                    if(bBlockIncompleteLength == true)
                    {
                        m_Log.Error("can't get element Length, possible TCP package data corrupt or loss [BlockSize={0:x8}] [DataSize={1:x8}] [DataElementLength={2:x8}] [BlockSizeLength={3:x8}]",i,BlockSize,iBlockSize,iBlockSizeLength);
                        return(0);
                    }
                    else
                    {
                        if(m_Log.IsDebugEnabled)
                            m_Log.Debug("got data packet [BlockSize={0:x8}] [DataSize={1:x8}] [DataElementLength={2:x8}] [BlockSizeLength={3:x8}]",i,BlockSize, iBlockSize, iBlockSizeLength);
                    }
    
                    return(iBlockSize);
                }
            }
            catch(Exception e)
            {
                m_Log.ErrorException("Error:",e);
                SetFramingStatus(E_STATUSTYP.ERROR);
            }

            return(0);
        }

        /// <summary>
        /// Always returns true, even after errors, which show only through the status; chunks are
        /// handled one at a time under _bufferSync.
        /// </summary>
        public Boolean OnData(Byte[] data)
        {
            try
            {
                if(data == null)
                {
                    m_Log.Warn("incoming data size 0! bytes");
                    return true;
                }

                if(m_Log.IsDebugEnabled)
                    m_Log.Debug("incoming data size {0} bytes",data.Length);

                lock(_bufferSync)
                {
                if(_DataBuffer == null)
                {
                    m_Log.Warn("_DataBuffer is null!");
                    return true;
                }

                // Checked before appending, so a chunk arriving in any other state is dropped, not
                // kept for later.
                E_STATUSTYP _status = GetStatus();

                if(_status != E_STATUSTYP.PROCESSING &&  _status != E_STATUSTYP.CONNECTED)
                {
                    if(m_Log.IsDebugEnabled)
                        m_Log.Debug("Status = {0}",_status);

                    return true;
                }
                
                _DataBuffer.AddRange(data);
                
				Byte[] oElementData;
				Int32 DataElementLength;

                // Example: with 30 03 02 01 05 30 02 buffered, the first pass hands on 5 bytes and
                // the second finds 30 02 needs 4 but has 2, so it stops and keeps them.
                while(_DataBuffer.Count != 0)
                {
                    DataElementLength = getDataElementLength(_DataBuffer);
    
                    // Re-read because getDataElementLength may have set ERROR or StopProcessing
                    // may have set STOPPING.
                    _status = GetStatus();

                    if(_status != E_STATUSTYP.PROCESSING &&  _status != E_STATUSTYP.CONNECTED)
                    {
                        if(m_Log.IsDebugEnabled)
                            m_Log.Debug("Status = {0}",_status);

                        break;
                    }
                    
                    if((DataElementLength > 0) && (DataElementLength <= _DataBuffer.Count))
                    {
                        oElementData = new Byte[DataElementLength];
                        
                        _DataBuffer.CopyTo(0,oElementData,0,DataElementLength);
                        _DataBuffer.RemoveRange(0,DataElementLength);

                        // The sink runs while _bufferSync is held, so other threads' OnData,
                        // StopProcessing and Dispose wait until it returns.
                        _DataSink.OnData(oElementData);
                    }
                    else if(DataElementLength > _DataBuffer.Count)
                    {
                        break;
                    }
                    
                    // 0 means too little data or an error, so the loop ends instead of spinning.
                    if(DataElementLength <= 0)
                    {
                        break;
                    }
                }
                }
            }
            catch (Exception e)
            {
                m_Log.ErrorException("Error:",e);
                // An exception, including one thrown by the sink, sets ERROR, and later chunks are
                // then dropped.
                SetFramingStatus(E_STATUSTYP.ERROR);
            }

            return true;
        }

        public ITransportLayerDataSink dataSink
        {
            get
            {
                return(_DataSink);
            }
            set
            {
                _DataSink = value;
            }
        }

        public ITransportLayer transportLayer
        {
            get
            {
                return(_Transport);
            }
            set
            {
                _Transport = value;
            }
        }

        public String GetLastErrorString()
        {
            return(_Transport.GetLastErrorString());
        }

        public E_ERRORSOURCE GetErrorSource()
        {
            return(_Transport.GetErrorSource());
        }

        #endregion

    }
}
