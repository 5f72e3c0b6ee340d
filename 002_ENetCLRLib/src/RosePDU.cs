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

        public void Set_rejectPDU(RejectPDU value) {
            SetElement(_REJECTPDU, value);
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
    /// The answer to an invoke: its invocation id and, optionally, the operation code with the
    /// result, whose encoding is kept as is.
    /// </summary>
    public class ReturnResultPDU : Asn1Type
    {
        public InvokeIDType invokeID;
        public ReturnResultPDU_aSeq aSeq;

        public ReturnResultPDU() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public ReturnResultPDU(InvokeIDType invokeID_) {
            invokeID = invokeID_;
            SetKey(_SimpleROSEValues._rtkey);
        }

        public ReturnResultPDU(InvokeIDType invokeID_, ReturnResultPDU_aSeq aSeq_) {
            invokeID = invokeID_;
            aSeq = aSeq_;
            SetKey(_SimpleROSEValues._rtkey);
        }

        public void Init() {
            invokeID = null;
            aSeq = null;
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging,
            int implicitLength) {
            int elemLen =
                explicitTagging ?
                    MatchTag(buffer, Asn1Tag.SEQUENCE) :
                    implicitLength;

            Init();
            Asn1BerDecodeContext _context =
                new Asn1BerDecodeContext(buffer, elemLen);
            IntHolder lenHolder = new IntHolder();

            if (_context.MatchElemTag(0, 0, 2, lenHolder, false)) {
                invokeID = new InvokeIDType();
                invokeID.Decode(buffer, true, lenHolder.mValue);
            } else
                throw new Asn1MissingRequiredException(buffer);

            if (_context.MatchElemTag(0, 32, 16, lenHolder, false)) {
                aSeq = new ReturnResultPDU_aSeq();
                aSeq.Decode(buffer, true, lenHolder.mValue);
            }

            if (explicitTagging && elemLen == Asn1BerDecodeBuffer.INDEFLEN)
                MatchTag(buffer, Asn1Tag.EOC);
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            int encodedLength = 0;

            if (null != aSeq)
                encodedLength += aSeq.Encode(buffer, true);

            encodedLength += invokeID.Encode(buffer, true);

            if (explicitTagging) {
                encodedLength +=
                    buffer.EncodeTagAndLength(Asn1Tag.SEQUENCE, encodedLength);
            }

            return encodedLength;
        }

        public override void Print(TextWriter _out, string _varName, int _level) {
            Indent(_out, _level);
            _out.WriteLine(_varName + " {");
            if (invokeID != null)
                invokeID.Print(_out, "invokeID", _level + 1);
            if (aSeq != null)
                aSeq.Print(_out, "aSeq", _level + 1);
            Indent(_out, _level);
            _out.WriteLine("}");
        }
    }

    /// <summary>The operation code and the result of a ReturnResultPDU.</summary>
    public class ReturnResultPDU_aSeq : Asn1Type
    {
        public Asn1Integer operationValue;
        public Asn1OpenType result;

        public ReturnResultPDU_aSeq() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public ReturnResultPDU_aSeq(Asn1Integer operationValue_, Asn1OpenType result_) {
            operationValue = operationValue_;
            result = result_;
            SetKey(_SimpleROSEValues._rtkey);
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging,
            int implicitLength) {
            int elemLen =
                explicitTagging ?
                    MatchTag(buffer, Asn1Tag.SEQUENCE) :
                    implicitLength;

            operationValue = null;
            result = null;
            Asn1BerDecodeContext _context =
                new Asn1BerDecodeContext(buffer, elemLen);
            IntHolder lenHolder = new IntHolder();

            if (_context.MatchElemTag(0, 0, 2, lenHolder, false)) {
                operationValue = new Asn1Integer();
                operationValue.Decode(buffer, true, lenHolder.mValue);
            } else
                throw new Asn1MissingRequiredException(buffer);

            if (false == _context.Expired()) {
                result = new Asn1OpenType();
                result.Decode(buffer, true, 0);
            } else
                throw new Asn1MissingRequiredException(buffer);

            if (explicitTagging && elemLen == Asn1BerDecodeBuffer.INDEFLEN)
                MatchTag(buffer, Asn1Tag.EOC);
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            int encodedLength = result.Encode(buffer, true);
            encodedLength += operationValue.Encode(buffer, true);

            if (explicitTagging) {
                encodedLength +=
                    buffer.EncodeTagAndLength(Asn1Tag.SEQUENCE, encodedLength);
            }

            return encodedLength;
        }

        public override void Print(TextWriter _out, string _varName, int _level) {
            Indent(_out, _level);
            _out.WriteLine(_varName + " {");
            if (operationValue != null)
                operationValue.Print(_out, "operationValue", _level + 1);
            if (result != null)
                result.Print(_out, "result", _level + 1);
            Indent(_out, _level);
            _out.WriteLine("}");
        }
    }

    /// <summary>
    /// An error answer to an invoke: its invocation id, an optional error code [0] and an
    /// optional parameter, whose encoding is kept as is.
    /// </summary>
    public class ReturnErrorPDU : Asn1Type
    {
        public InvokeIDType invokeID;
        public Asn1Integer errorValue;
        public Asn1OpenType parameter;

        public ReturnErrorPDU() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public ReturnErrorPDU(InvokeIDType invokeID_, Asn1Integer errorValue_, Asn1OpenType parameter_) {
            invokeID = invokeID_;
            errorValue = errorValue_;
            parameter = parameter_;
            SetKey(_SimpleROSEValues._rtkey);
        }

        public void Init() {
            invokeID = null;
            errorValue = null;
            parameter = null;
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging,
            int implicitLength) {
            int elemLen =
                explicitTagging ?
                    MatchTag(buffer, Asn1Tag.SEQUENCE) :
                    implicitLength;

            Init();
            Asn1BerDecodeContext _context =
                new Asn1BerDecodeContext(buffer, elemLen);
            IntHolder lenHolder = new IntHolder();

            if (_context.MatchElemTag(0, 0, 2, lenHolder, false)) {
                invokeID = new InvokeIDType();
                invokeID.Decode(buffer, true, lenHolder.mValue);
            } else
                throw new Asn1MissingRequiredException(buffer);

            if (_context.MatchElemTag(128, 0, 0, lenHolder, true)) {
                errorValue = new Asn1Integer();
                errorValue.Decode(buffer, false, lenHolder.mValue);
            }

            if (false == _context.Expired()) {
                parameter = new Asn1OpenType();
                parameter.Decode(buffer, true, 0);
            }

            if (explicitTagging && elemLen == Asn1BerDecodeBuffer.INDEFLEN)
                MatchTag(buffer, Asn1Tag.EOC);
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            int encodedLength = 0, tmpLen;

            if (null != parameter)
                encodedLength += parameter.Encode(buffer, true);

            if (null != errorValue) {
                tmpLen = errorValue.Encode(buffer, false);
                encodedLength += tmpLen;
                encodedLength += buffer.EncodeTagAndLength(128, 0, 0, tmpLen);
            }

            encodedLength += invokeID.Encode(buffer, true);

            if (explicitTagging) {
                encodedLength +=
                    buffer.EncodeTagAndLength(Asn1Tag.SEQUENCE, encodedLength);
            }

            return encodedLength;
        }

        public override void Print(TextWriter _out, string _varName, int _level) {
            Indent(_out, _level);
            _out.WriteLine(_varName + " {");
            if (invokeID != null)
                invokeID.Print(_out, "invokeID", _level + 1);
            if (errorValue != null)
                errorValue.Print(_out, "errorValue", _level + 1);
            if (parameter != null)
                parameter.Print(_out, "parameter", _level + 1);
            Indent(_out, _level);
            _out.WriteLine("}");
        }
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

        public ReturnResultProblem(long value_) : base(value_) {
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

        public ReturnErrorProblem(long value_) : base(value_) {
            SetKey(_SimpleROSEValues._rtkey);
        }
    }
}
