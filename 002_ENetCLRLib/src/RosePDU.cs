using System.IO;
using Com.Garlabex.Asn1.Runtime;

namespace ENetCLRLib
{

    /// <summary>
    /// One ROSE message: an invoke [1], a result [2], an error [3] or a reject [4], each
    /// implicitly tagged with its context tag.
    /// </summary>
    public class RosePDU : Asn1Choice
    {
        public const byte _INVOKEPDU = 1;
        public const byte _RETURNRESULTPDU = 2;
        public const byte _RETURNERRORPDU = 3;
        public const byte _REJECTPDU = 4;

        public RosePDU() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public RosePDU(byte choiceId_,
                Asn1Type element_) {
            SetElement(choiceId_, element_);
            SetKey(_SimpleROSEValues._rtkey);
        }

        public override string ElemName {
            get {
                switch (choiceID) {
                    case 1:
                        return "invokePDU";
                    case 2:
                        return "returnResultPDU";
                    case 3:
                        return "returnErrorPDU";
                    case 4:
                        return "rejectPDU";
                    default:
                        return "UNDEFINED";
                }
            }
        }

        public void Set_invokePDU(InvokePDU value) {
            SetElement(_INVOKEPDU, value);
        }

        public void Set_returnResultPDU(ReturnResultPDU value) {
            SetElement(_RETURNRESULTPDU, value);
        }

        public void Set_returnErrorPDU(ReturnErrorPDU value) {
            SetElement(_RETURNERRORPDU, value);
        }

        /// <summary>
        /// The option is set before its contents are decoded, so ChoiceID tells which kind of
        /// message failed to decode.
        /// </summary>
        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging,
            int implicitLength) {
            Asn1Tag tag = new Asn1Tag();
            int elemLen = buffer.DecodeTagAndLength(tag);

            if (tag.Equals(128, 32, 1))
                SetElement(_INVOKEPDU, new InvokePDU());
            else if (tag.Equals(128, 32, 2))
                SetElement(_RETURNRESULTPDU, new ReturnResultPDU());
            else if (tag.Equals(128, 32, 3))
                SetElement(_RETURNERRORPDU, new ReturnErrorPDU());
            else if (tag.Equals(128, 32, 4))
                SetElement(_REJECTPDU, new RejectPDU());
            else
                throw new Asn1InvalidChoiceOptionException(buffer, tag);

            element.Decode(buffer, false, elemLen);

            if (elemLen == Asn1BerDecodeBuffer.INDEFLEN)
                MatchTag(buffer, Asn1Tag.EOC);
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            if (choiceID < _INVOKEPDU || choiceID > _REJECTPDU || element == null)
                throw new Asn1InvalidChoiceOptionException();

            int encodedLength = element.Encode(buffer, false);
            encodedLength += buffer.EncodeTagAndLength((short) 128, 32, choiceID, encodedLength);
            return encodedLength;
        }
    }

    /// <summary>
    /// A SEQUENCE of SimpleROSE: its own tag and length when explicitly tagged, the end-of-contents
    /// marker of the indefinite form, and printing, around the elements each subclass holds.
    /// </summary>
    public abstract class RoseSequence : Asn1Type
    {
        /// <summary>Clears all fields, so that a reused object keeps no value from an earlier decode.</summary>
        public abstract void Init();

        protected abstract void DecodeElements(Asn1BerDecodeBuffer buffer, Asn1BerDecodeContext _context, IntHolder lenHolder);

        /// <summary>Encodes the elements last to first, as the buffer fills from the back.</summary>
        protected abstract int EncodeElements(Asn1BerEncodeBuffer buffer);

        /// <summary>The elements in order, by name; null ones print nothing.</summary>
        protected abstract (string, Asn1Type)[] Elements { get; }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging,
            int implicitLength) {
            int elemLen =
                explicitTagging ?
                    MatchTag(buffer, Asn1Tag.SEQUENCE) :
                    implicitLength;

            Init();
            DecodeElements(buffer, new Asn1BerDecodeContext(buffer, elemLen), new IntHolder());

            if (explicitTagging && elemLen == Asn1BerDecodeBuffer.INDEFLEN)
                MatchTag(buffer, Asn1Tag.EOC);
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            return AddTag(buffer, explicitTagging, Asn1Tag.SEQUENCE, EncodeElements(buffer));
        }

        public override void Print(TextWriter _out, string _varName, int _level) {
            Indent(_out, _level);
            _out.WriteLine(_varName + " {");
            foreach (var (name, value) in Elements)
                if (value != null)
                    value.Print(_out, name, _level + 1);
            Indent(_out, _level);
            _out.WriteLine("}");
        }

        /// <summary>Decodes a required INTEGER element, or throws when it is missing.</summary>
        protected static T DecodeInteger<T>(Asn1BerDecodeBuffer buffer, Asn1BerDecodeContext _context,
            IntHolder lenHolder) where T : Asn1Integer, new() {
            if (!_context.MatchElemTag(0, 0, 2, lenHolder, false))
                throw new Asn1MissingRequiredException(buffer);
            T value = new T();
            value.Decode(buffer, true, lenHolder.mValue);
            return value;
        }
    }

    /// <summary>
    /// The answer to an invoke: its invocation id and, optionally, the operation code with the
    /// result, whose encoding is kept as is.
    /// </summary>
    public class ReturnResultPDU : RoseSequence
    {
        public InvokeIDType invokeID;
        public ReturnResultPDU_aSeq aSeq;

        public ReturnResultPDU() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public ReturnResultPDU(InvokeIDType invokeID_) : this() {
            invokeID = invokeID_;
        }

        public ReturnResultPDU(InvokeIDType invokeID_, ReturnResultPDU_aSeq aSeq_) : this(invokeID_) {
            aSeq = aSeq_;
        }

        public override void Init() {
            invokeID = null;
            aSeq = null;
        }

        protected override void DecodeElements(Asn1BerDecodeBuffer buffer, Asn1BerDecodeContext _context, IntHolder lenHolder) {
            invokeID = DecodeInteger<InvokeIDType>(buffer, _context, lenHolder);

            if (_context.MatchElemTag(0, 32, 16, lenHolder, false)) {
                aSeq = new ReturnResultPDU_aSeq();
                aSeq.Decode(buffer, true, lenHolder.mValue);
            }
        }

        protected override int EncodeElements(Asn1BerEncodeBuffer buffer) {
            int encodedLength = 0;

            if (null != aSeq)
                encodedLength += aSeq.Encode(buffer, true);

            return encodedLength + invokeID.Encode(buffer, true);
        }

        protected override (string, Asn1Type)[] Elements => new (string, Asn1Type)[] {
            ("invokeID", invokeID), ("aSeq", aSeq) };
    }

    /// <summary>The operation code and the result of a ReturnResultPDU.</summary>
    public class ReturnResultPDU_aSeq : RoseSequence
    {
        public Asn1Integer operationValue;
        public Asn1OpenType result;

        public ReturnResultPDU_aSeq() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public ReturnResultPDU_aSeq(Asn1Integer operationValue_, Asn1OpenType result_) : this() {
            operationValue = operationValue_;
            result = result_;
        }

        public override void Init() {
            operationValue = null;
            result = null;
        }

        protected override void DecodeElements(Asn1BerDecodeBuffer buffer, Asn1BerDecodeContext _context, IntHolder lenHolder) {
            operationValue = DecodeInteger<Asn1Integer>(buffer, _context, lenHolder);

            if (false == _context.Expired()) {
                result = new Asn1OpenType();
                result.Decode(buffer, true, 0);
            } else
                throw new Asn1MissingRequiredException(buffer);
        }

        protected override int EncodeElements(Asn1BerEncodeBuffer buffer) {
            return result.Encode(buffer, true) + operationValue.Encode(buffer, true);
        }

        protected override (string, Asn1Type)[] Elements => new (string, Asn1Type)[] {
            ("operationValue", operationValue), ("result", result) };
    }

    /// <summary>
    /// An error answer to an invoke: its invocation id, an optional error code [0] and an
    /// optional parameter, whose encoding is kept as is.
    /// </summary>
    public class ReturnErrorPDU : RoseSequence
    {
        public InvokeIDType invokeID;
        public Asn1Integer errorValue;
        public Asn1OpenType parameter;

        public ReturnErrorPDU() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public override void Init() {
            invokeID = null;
            errorValue = null;
            parameter = null;
        }

        protected override void DecodeElements(Asn1BerDecodeBuffer buffer, Asn1BerDecodeContext _context, IntHolder lenHolder) {
            invokeID = DecodeInteger<InvokeIDType>(buffer, _context, lenHolder);

            if (_context.MatchElemTag(128, 0, 0, lenHolder, true)) {
                errorValue = new Asn1Integer();
                errorValue.Decode(buffer, false, lenHolder.mValue);
            }

            if (false == _context.Expired()) {
                parameter = new Asn1OpenType();
                parameter.Decode(buffer, true, 0);
            }
        }

        protected override int EncodeElements(Asn1BerEncodeBuffer buffer) {
            int encodedLength = 0, tmpLen;

            if (null != parameter)
                encodedLength += parameter.Encode(buffer, true);

            if (null != errorValue) {
                tmpLen = errorValue.Encode(buffer, false);
                encodedLength += tmpLen;
                encodedLength += buffer.EncodeTagAndLength(128, 0, 0, tmpLen);
            }

            return encodedLength + invokeID.Encode(buffer, true);
        }

        protected override (string, Asn1Type)[] Elements => new (string, Asn1Type)[] {
            ("invokeID", invokeID), ("errorValue", errorValue), ("parameter", parameter) };
    }

    /// <summary>
    /// An integer code for why a result was rejected. The valid values are the constants below.
    /// </summary>
    public class ReturnResultProblem : Asn1Integer
    {
        public const int unrecognisedInvocation = 0;
        public const int resultResponseUnexpected = 1;
        public const int mistypedResult = 2;

        public ReturnResultProblem() {
            SetKey(_SimpleROSEValues._rtkey);
        }
    }

    /// <summary>
    /// An integer code for why an error answer was rejected. The valid values are the constants
    /// below.
    /// </summary>
    public class ReturnErrorProblem : Asn1Integer
    {
        public const int unrecognisedInvocation = 0;
        public const int errorResponseUnexpected = 1;
        public const int unrecognisedError = 2;
        public const int unexpectedError = 3;
        public const int mistypedParameter = 4;

        public ReturnErrorProblem() {
            SetKey(_SimpleROSEValues._rtkey);
        }
    }
}
