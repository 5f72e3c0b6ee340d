/*
 * Carries the outcome of a failed request as two codes, a text and a source, built from plain
 * values, ASN.1 error fields or a protocol error enum. The result code (lResult) and the
 * interpreted detail (lError) are kept apart: depending on the case, a protocol constructor
 * copies, resets or replaces the detail. The shown code never changes an instance after
 * construction. GetError4Log, ToString and IsRoseProtocolTimeout only read the stored fields.
 */
using System;
using Com.Garlabex.Asn1.Runtime;
using ENetASNLibV4;
using ENetCLRLib;
using Jallavik.Shared.Common;

namespace UCServerConnector
{
    /// <summary>
    /// Class which helps to pass back error information
    /// </summary>
    public class ErrorInfo
    {
        #region Members
        /// <summary>
        /// These defaults stay in place when a constructor does not assign a field, for example
        /// when an ASN.1 detail is null: -1 for both codes, an empty text and an unknown source.
        /// </summary>
        private long m_lError = (long)-1;
        private long m_lErrorDetail = (long)-1;
        private string m_sError = "";
        private E_ERRORSOURCE m_eErrorSource = E_ERRORSOURCE.ERRORSOURCE_UNKNOWN;
        /// <summary>
        /// Only the constructor that takes an E_PROTOCOL_ERROR_TYP sets this field; every other
        /// instance reports PROTOCOL_ERROR_TYP_NONE.
        /// </summary>
        private E_PROTOCOL_ERROR_TYP m_eProtocolErrorType = E_PROTOCOL_ERROR_TYP.PROTOCOL_ERROR_TYP_NONE;
        #endregion

        /// <summary>
        /// When no source is given, the error is attributed to PUBLIC, and the protocol error type
        /// keeps its default.
        /// </summary>
        public ErrorInfo(long lResult,
            long lErrorCode,
            string sError,
            E_ERRORSOURCE eErrorSource = E_ERRORSOURCE.PUBLIC)
        {
            this.m_lError = lResult;
            this.m_lErrorDetail = lErrorCode;
            this.m_sError = sError;
            this.m_eErrorSource = eErrorSource;
        }

        internal ErrorInfo(long lResult,
            long lErrorCode,
            string sError,
            E_PROTOCOL_ERROR_TYP eProtocolErrorType)
        {
            this.m_lError = lResult;
            this.m_lErrorDetail = lErrorCode;
            this.m_sError = sError;

            // This overload always sets the source to protocol, because it is the one that carries
            // a protocol error type.
            this.m_eErrorSource = E_ERRORSOURCE.ERRORSOURCE_PROTOCOL;
            this.m_eProtocolErrorType = eProtocolErrorType;
        }

        #region Helper Constructors
        internal ErrorInfo(long lResult,
            Asn1Integer asn1Error,
            Asn1UTF8String sError)
        {
            this.m_lError = lResult;
            // A null ASN.1 integer leaves the detail at -1, but the text is still converted
            // through Common.Asn1ToString.
            if (asn1Error != null)
            {
                m_lErrorDetail = asn1Error.mValue;
            }
            m_sError = Common.Asn1ToString(sError);
            this.m_eErrorSource = E_ERRORSOURCE.ERRORSOURCE_PROTOCOL;
        }
        /// <summary>
        /// Works like the Asn1Integer overload, but reads the detail from an ASN.1 enumerated
        /// value.
        /// </summary>
        internal ErrorInfo(long lResult, Asn1Enumerated asn1Error, Asn1UTF8String sError)
        {
            this.m_lError = lResult;
            if (asn1Error != null)
            {
                m_lErrorDetail = asn1Error.mValue;
            }
            m_sError = Common.Asn1ToString(sError);
            this.m_eErrorSource = E_ERRORSOURCE.ERRORSOURCE_PROTOCOL;
        }
        /// <summary>
        /// The raw result code is reinterpreted as an E_PROTOCOLERROR, so a result equal to the
        /// NONE value makes the chained constructor throw.
        /// </summary>
        internal ErrorInfo(long lResult, AsnRequestError asn1Error)
            : this((E_PROTOCOLERROR)lResult, asn1Error)
        {
        }

        internal ErrorInfo(E_PROTOCOLERROR protocolError, AsnRequestError asn1Error)
        {
            // A protocol error of NONE is rejected with an exception, so this constructor always
            // describes a real protocol error.
            if (protocolError == E_PROTOCOLERROR.E_PROTOCOLERROR_NONE)
            {
                throw new Exception("No Protocol Error given!");
            }

            m_lError = (long)protocolError;
            // The detail is reset to 0 here. A timeout sets it to -1, which IsRoseProtocolTimeout
            // expects; otherwise only a caller-supplied detail or the default branch can make it
            // non-zero.
            m_lErrorDetail = (long)0;
            m_eErrorSource = E_ERRORSOURCE.ERRORSOURCE_PROTOCOL;

            switch (protocolError)
            {
                case E_PROTOCOLERROR.E_PROTOCOLERROR_TIMEOUT:
                    m_lErrorDetail = (long)-1;
                    m_sError = "Protocol Time out";
                    break;
                case E_PROTOCOLERROR.E_PROTOCOLERROR_USER_SHUTDOWN:
                    m_sError = "Protocol Shutdown";
                    break;
                case E_PROTOCOLERROR.E_PROTOCOLERROR_TRANSPORT_FAILED:
                    m_sError = "Protocol Transport Failed";
                    break;
                case E_PROTOCOLERROR.E_PROTOCOLERROR_REQUEST_ERROR:
                    {
                        if (asn1Error == null)
                        {
                            m_sError = "General Protocol Error";
                        }
                        else
                        {
                            // A request error without a detail keeps the detail at 0.
                            if (asn1Error.iErrorDetail != null)
                            {
                                m_lErrorDetail = asn1Error.iErrorDetail.mValue;
                            }
                            m_sError = Common.Asn1ToString(asn1Error.u8sErrorString);
                        }
                        break;
                    }
                default:
                    {
                        // For any other protocol error, the detail starts as a copy of the code
                        // itself. For example, code 7 with no ASN.1 error gives detail 7 and the
                        // text SnaccROSEBase.GetErrorString(7). A given ASN.1 error replaces the
                        // text, and also the detail when it carries one.
                        m_lErrorDetail = m_lError;
                        if (asn1Error != null)
                        {
                            if (asn1Error.iErrorDetail != null)
                            {
                                m_lErrorDetail = asn1Error.iErrorDetail.mValue;
                            }
                            m_sError = Common.Asn1ToString(asn1Error.u8sErrorString);
                        }
                        else
                        {
                            m_sError = SnaccROSEBase.GetErrorString(m_lErrorDetail);
                        }
                        m_eErrorSource = E_ERRORSOURCE.ERRORSOURCE_PROTOCOL;
                        break;
                    }
            }
        }
        /// <summary>
        /// Only an AsnRequestError supplies a detail and a text. Any other Asn1Type, or null,
        /// leaves the detail at -1 and the text empty, and the given source is still recorded.
        /// </summary>
        internal ErrorInfo(long lResult, Asn1Type asn1Error, E_ERRORSOURCE eErrorSource)
        {
            this.m_lError = lResult;
            AsnRequestError oRequestError = asn1Error as AsnRequestError;
            if (oRequestError != null)
            {
                if (oRequestError.iErrorDetail != null)
                {
                    m_lErrorDetail = oRequestError.iErrorDetail.mValue;
                }
                m_sError = Common.Asn1ToString(oRequestError.u8sErrorString);
            }

            this.m_eErrorSource = eErrorSource;
        }
        #endregion

        /// <summary>
        /// Error code from lower level request.
        /// </summary>
        public long lResult
        {
            get
            {
                return m_lError;
            }
        }

        /// <summary>
        /// Interpretted error based on Error Source.
        /// </summary>
        public long lError
        {
            // This is -1 when no detail was available, 0 when a protocol constructor reset it, or
            // the value taken from the code or the ASN.1 payload.
            get { return m_lErrorDetail; }
            private set { m_lErrorDetail = value; }
        }
        /// <summary>
        /// LongDescription of the Error
        /// </summary>
        public string sError
        {
            get { return m_sError; }
            private set { m_sError = value; }
        }

        /// <summary>
        /// ErrorSource
        /// </summary>
        public E_ERRORSOURCE iErrorSource
        {
            // Returns the same field as eErrorSource.
            get { return m_eErrorSource; }
        }

        /// <summary>
        /// ErrorSource
        /// </summary>
        public E_ERRORSOURCE eErrorSource
        {
            get { return m_eErrorSource; }
        }
        public E_PROTOCOL_ERROR_TYP eProtocolErrorType
        {
            get { return m_eProtocolErrorType; }
        }

        public string GetError4Log()
        {
            // Formats result, detail, text and source. A result of 5, detail 7, text "x" and
            // source PUBLIC gives "ErrorCode: [5/7]: [x] at [PUBLIC]". ToString builds the
            // identical string.
            string str = String.Format("ErrorCode: [{0}/{1}]: [{2}] at [{3}]",
                m_lError.ToString(),
                m_lErrorDetail.ToString(),
                m_sError,
                m_eErrorSource.ToString());


            return str;
        }
        public override string ToString()
        {
            string str = String.Format("ErrorCode: [{0}/{1}]: [{2}] at [{3}]",
                m_lError.ToString(),
                m_lErrorDetail.ToString(),
                m_sError,
                m_eErrorSource.ToString());


            return str;
        }

        /// <summary>
        /// Determines the ErrorInfo is equivalent to "Request Timeout"
        /// </summary>
        /// <returns>True, when ErrorInfo is "Request Timeout"otherwise False.</returns>
        public bool IsRoseProtocolTimeout()
        {
            // All three checks must pass: a protocol source, a result equal to the timeout code,
            // and a detail of -1. The E_PROTOCOLERROR constructor produces exactly this for a
            // timeout. An Asn1Integer-based instance with the timeout code and a null integer also
            // matches.
            if (this.eErrorSource != E_ERRORSOURCE.ERRORSOURCE_PROTOCOL) return false;
            if (this.lResult != (long)E_PROTOCOLERROR.E_PROTOCOLERROR_TIMEOUT) return false;
            if (this.lError != -1) return false;
            return true;
        }
    } // ErrorInfo
}
