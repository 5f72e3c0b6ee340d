/*
 * Wraps a choice holding one optional parameter value. Setters replace whatever choice was stored
 * before, GetElement unwraps it into a plain .NET value, and GetElementAsAsnObject decodes binary
 * data as BER into a given ASN.1 object. GetAsnObject hands out the wrapped choice itself, and
 * Clone rebuilds a separate one through the setters.
 */
namespace UCServerConnector.Model
{
    using System;
    using Com.Garlabex.Asn1.Runtime;
    using ENetASNLibV4;
    using Jallavik.Shared.Common;

    /// <summary>
    /// The value of one optional parameter: an integer, binary data or a string, as ChoiceID tells.
    /// </summary>
    public class OptionalParamValue : ICloneable
    {
        /// <summary>
        /// This field is never null, because the decoding constructor only replaces it when a
        /// non-null value is passed in.
        /// </summary>
        private AsnOptionalParamChoice m_value = new AsnOptionalParamChoice();

        public OptionalParamValue()
        {
        }

        internal OptionalParamValue(AsnOptionalParamChoice asnValue)
        {
            if (asnValue != null)
            {
                m_value = asnValue;
            }
        }

        public E_OPTIONALPARAMVALUE_TYPE ChoiceID
        {
            // This casts the wrapped choice's numeric id to the enum. It is meaningful only after
            // a value has been set or decoded.
            get { return (E_OPTIONALPARAMVALUE_TYPE)m_value.ChoiceID; }
        }

        /// <summary>The value as long, byte[] or string; null when none is set.</summary>
        public object GetElement()
        {
            // The Asn1 wrapper is unwrapped by its runtime type, giving a long for Asn1Integer,
            // byte[] for Asn1OctetString and string for Asn1UTF8String. Any other type, or no
            // element, gives null.
            Asn1Type element = m_value.GetElement();
            if (element is Asn1Integer) return ((Asn1Integer)element).mValue;
            if (element is Asn1OctetString) return ((Asn1OctetString)element).mValue;
            if (element is Asn1UTF8String) return ((Asn1UTF8String)element).mValue;
            return null;
        }

        /// <summary>
        /// Decodes the binary value (BER) into asnObject. False, with error4User, when the value
        /// is not binary or does not decode.
        /// </summary>
        public bool GetElementAsAsnObject(ref Asn1Type asnObject, out ErrorInfo error4User)
        {
            error4User = null;
            // A value that is not binary, such as an integer or string choice, fails here with the
            // error code -1.
            byte[] data = GetElement() as byte[];
            if (data == null)
            {
                error4User = new ErrorInfo(-1, -1, "The optional parameter holds no binary data", E_ERRORSOURCE.PUBLIC);
                return false;
            }
            try
            {
                // Any decoding exception is turned into a false result, with its message in
                // error4User, rather than being thrown.
                asnObject.Decode(new Asn1BerDecodeBuffer(data));
                return true;
            }
            catch (Exception ex)
            {
                error4User = new ErrorInfo(-1, -1, ex.Message, E_ERRORSOURCE.PUBLIC);
                return false;
            }
        }

        public void SetIntegerData(long lValue)
        {
            // SetElement replaces the current choice. For example, SetIntegerData(5) followed by
            // SetStringData("x") leaves only the string.
            m_value.SetElement((int)E_OPTIONALPARAMVALUE_TYPE.INTEGERDATA, new Asn1Integer(lValue));
        }

        public void SetBinaryData(byte[] byteValue)
        {
            m_value.SetElement((int)E_OPTIONALPARAMVALUE_TYPE.BINARYDATA, new Asn1OctetString(byteValue));
        }

        public void SetStringData(string sValue)
        {
            m_value.SetElement((int)E_OPTIONALPARAMVALUE_TYPE.STRINGDATA, ENetCLRLib.Common.EnsureAsn1String(sValue));
        }

        /// <summary>
        /// This returns m_value itself, not a copy, so a later Set call also changes the object
        /// already handed out.
        /// </summary>
        internal AsnOptionalParamChoice GetAsnObject()
        {
            return m_value;
        }

        /// <summary>
        /// The copy is built through the setters, so it never shares m_value. A binary array is
        /// copied, while strings are immutable and are reused.
        /// </summary>
        public object Clone()
        {
            OptionalParamValue ret = new OptionalParamValue();
            object element = GetElement();
            switch (ChoiceID)
            {
                case E_OPTIONALPARAMVALUE_TYPE.INTEGERDATA: ret.SetIntegerData((long)element); break;
                case E_OPTIONALPARAMVALUE_TYPE.BINARYDATA: ret.SetBinaryData(element == null ? null : (byte[])((byte[])element).Clone()); break;
                case E_OPTIONALPARAMVALUE_TYPE.STRINGDATA: ret.SetStringData((string)element); break;
            }
            return ret;
        }
    }
}
