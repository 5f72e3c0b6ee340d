/*
 * BER model of a reject message: a SEQUENCE holding the rejected invocation's identifier, either
 * an INTEGER or NULL, then a problem code under one of four context tags. Decode takes both
 * members in order, peeking at each next tag to confirm it fits before handing the buffer to that
 * member's own Decode, and throws when either is absent or has another tag. Encode writes the
 * members last to first and the sequence header after them, because the encode buffer places each
 * write in front of the previous ones. RejectPDU_invokedID is the choice type for the identifier.
 */
using System.IO;
using Com.Garlabex.Asn1.Runtime;

namespace ENetCLRLib
{

    public class RejectPDU : Asn1Type
    {
        /// <summary>
        /// Encode uses both members without a null check, so they must be set before encoding.
        /// </summary>
        public RejectPDU_invokedID invokedID;
        public RejectPDU_problem problem;

        public RejectPDU() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public RejectPDU(RejectPDU_invokedID invokedID_,
             RejectPDU_problem problem_) {
            invokedID = invokedID_;
            problem = problem_;
            SetKey(_SimpleROSEValues._rtkey);
        }

        /// <summary>
        /// Clears both members so a reused object keeps nothing from an earlier decode.
        /// </summary>
        public void Init() {
            invokedID = null;
            problem = null;
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging,
            int implicitLength) {
            // With explicit tagging the SEQUENCE header is consumed here and its length bounds the
            // context; otherwise the caller supplies the length it already read.
            int elemLen =
                explicitTagging ?
                    MatchTag(buffer, Asn1Tag.SEQUENCE) :
                    implicitLength;

            Init();
            Asn1BerDecodeContext _context =
                new Asn1BerDecodeContext(buffer, elemLen);
            IntHolder lenHolder = new IntHolder();
            
	    // The 'lenHolder' variable is used to set the values of the different element lengths
            // in the choice.
            // Because the explicit lengths are not needed internally by the encoder/decoder,
            // they are not stored in the object structure or exposed to the user.

	    // Decode each component, which is either tagged or a choice type.
	    // Steps for decoding each element:
            // 1. Check tag for optional and choice elements to see if element exists
            // 2. Allocate memory for element
            // 3. Invoke element's decode function

            // Decode element 'invokedID'
            if (false ==  _context.Expired()) {
                // Only peeks, so the tag stays for RejectPDU_invokedID to read: universal tag 2 is
                // INTEGER and 5 is NULL.
                Asn1Tag tag = buffer.PeekTag();
                if (tag.Equals(0, 0, 2) || tag.Equals(0, 0, 5)) {
                    invokedID = new RejectPDU_invokedID();
                    // The choice's Decode reads its own tag and length and does not use the length
                    // passed in.
                    invokedID.Decode(buffer, true, lenHolder.mValue);
                } else
                    throw new Asn1MissingRequiredException(buffer);
            } else
                throw new Asn1MissingRequiredException(buffer);

            // Decode element 'problem'
            if (false ==  _context.Expired()) {
                Asn1Tag tag = buffer.PeekTag();
                // Context-specific tags 0 to 3 mark the four problem kinds of RejectPDU_problem.
                if (tag.Equals(128, 0, 0) || tag.Equals(128, 0, 1) || tag.Equals(128, 0, 2) || tag.Equals(128, 0, 3)) {
                    problem = new RejectPDU_problem();
                    problem.Decode(buffer, true, lenHolder.mValue);
                } else
                    throw new Asn1MissingRequiredException(buffer);
            } else
                throw new Asn1MissingRequiredException(buffer);


            // An indefinite-length sequence ends with an end-of-contents marker, which must be
            // consumed to leave the buffer after this PDU.
            if(explicitTagging && elemLen == Asn1BerDecodeBuffer.INDEFLEN)
                MatchTag(buffer, Asn1Tag.EOC);
        }

        /// <summary>
        /// problem is written before invokedID because each write lands in front of the last; the
        /// result counts every byte written.
        /// </summary>
        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            int encodedLength = 0, tmpLen;

            // encode each member of sequence, if not null

            tmpLen = problem.Encode(buffer, true);
            encodedLength += tmpLen;

            tmpLen = invokedID.Encode(buffer, true);
            encodedLength += tmpLen;


            // encode the tag and length of the sequence, if necessary
            if (explicitTagging) {
                encodedLength +=
                    buffer.EncodeTagAndLength(Asn1Tag.SEQUENCE, encodedLength);
            }

            return encodedLength;
        }

        public override void Print(TextWriter _out, string _varName, int _level) {
            Indent(_out, _level);
            _out.WriteLine(_varName + " {");
	    if (invokedID != null)
                invokedID.Print(_out, "invokedID",
                  _level + 1);
	    
	    if (problem != null)
                problem.Print(_out, "problem",
                  _level + 1);

            Indent(_out, _level);
            _out.WriteLine("}");
        }
    }

}
namespace ENetCLRLib
{
    using System.IO;
    using Com.Garlabex.Asn1.Runtime;

    /// <summary>
    /// Choice between an INTEGER invocation identifier and NULL; choiceID holds _INVOKEIDTYPE or
    /// _ANULL to say which element is set.
    /// </summary>
    public class RejectPDU_invokedID : Asn1Choice
    {
        public const byte _INVOKEIDTYPE = 1;
        public const byte _ANULL = 2;

        public RejectPDU_invokedID() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public RejectPDU_invokedID(byte choiceId_, 
                Asn1Type element_) {
            SetElement(choiceId_, element_);
            SetKey(_SimpleROSEValues._rtkey);
        }

        /// <summary>
        /// Label used by Print; UNDEFINED for any other choiceID.
        /// </summary>
        public override string ElemName {
            get {
                switch (choiceID) {
                    case 1:
                        return "invokeIDType";
                    case 2:
                        return "aNull";
                    default:
                        return "UNDEFINED";
                }
            }
        }

        public void Set_invokeIDType(InvokeIDType value) {
            SetElement(_INVOKEIDTYPE, value);
        }

        public void Set_aNull() {
            SetElement(_ANULL, Asn1Null.NULL_VALUE);
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging,
            int implicitLength) {
            Asn1Tag tag = new Asn1Tag();

            // Mark and Reset let the header be read to pick the option and then read again by the
            // element's own Decode with explicit tagging.
            buffer.Mark();
            int elemLen = buffer.DecodeTagAndLength(tag);

            if (tag.Equals(0, 0, 2)) {
                buffer.Reset();
                SetElement(_INVOKEIDTYPE, new InvokeIDType());
                element.Decode(buffer, true, elemLen);
                return;
            }
            if (tag.Equals(0, 0, 5)) {
                buffer.Reset();
                SetElement(_ANULL, Asn1Null.NULL_VALUE);
                element.Decode(buffer, true, elemLen);
                return;
            }

            // Any other tag is not an option and fails the decode.
            throw new Asn1InvalidChoiceOptionException(buffer, tag);
        }

        /// <summary>
        /// explicitTagging is ignored: each option always writes its universal tag, since the
        /// choice adds none of its own.
        /// </summary>
        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            int encodedLength = 0, tmpLen;
            switch (choiceID) {
                case _INVOKEIDTYPE:
                    InvokeIDType invokeIDTypeValue =
                        (InvokeIDType) GetElement();
                    tmpLen = invokeIDTypeValue.Encode(buffer, true);
                    encodedLength += tmpLen;
                    break;
                case _ANULL:
                    Asn1Null aNullValue =
                        (Asn1Null) GetElement();
                    tmpLen = aNullValue.Encode(buffer, true);
                    encodedLength += tmpLen;
                    break;
                default:
                    // Thrown when choiceID is neither option.
                    throw new Asn1InvalidChoiceOptionException();
            }

            return encodedLength;
        }

        public override void Print(TextWriter _out, string _varName,
                int _level) {
            Indent(_out, _level);
            _out.WriteLine(_varName + " {");

            if (null != element)
                element.Print(_out, ElemName, _level + 1);

            Indent(_out, _level);
            _out.WriteLine("}");
        }
    }

}
