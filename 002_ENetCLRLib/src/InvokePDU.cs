using System.IO;
using Com.Garlabex.Asn1.Runtime;

namespace ENetCLRLib
{

    /// <summary>
    /// A request to run an operation. It carries an invocation id, an optional linked id, an
    /// operation code and an optional argument whose encoding is kept as is.
    /// </summary>
    public class InvokePDU : Asn1Type
    {
        public InvokeIDType invokeID;
        public Asn1Integer linkedID;
        public Asn1Integer operationValue;
         // open type
        public Asn1OpenType argument;

        public InvokePDU() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public InvokePDU(InvokeIDType invokeID_,
             Asn1Integer linkedID_,
             Asn1Integer operationValue_,
             Asn1OpenType argument_) {
            invokeID = invokeID_;
            linkedID = linkedID_;
            operationValue = operationValue_;
            argument = argument_;
            SetKey(_SimpleROSEValues._rtkey);
        }

        public InvokePDU(InvokeIDType invokeID_,
             Asn1Integer operationValue_) {
            invokeID = invokeID_;
            operationValue = operationValue_;
            SetKey(_SimpleROSEValues._rtkey);
        }

        public InvokePDU(long invokeID_,
             long linkedID_,
             long operationValue_,
             Asn1OpenType argument_) {
            invokeID = new InvokeIDType(invokeID_);
            linkedID = new Asn1Integer(linkedID_);
            operationValue = new Asn1Integer(operationValue_);
            argument = argument_;
            SetKey(_SimpleROSEValues._rtkey);
        }

        public InvokePDU(long invokeID_,
             long operationValue_) {
            invokeID = new InvokeIDType(invokeID_);
            operationValue = new Asn1Integer(operationValue_);
            SetKey(_SimpleROSEValues._rtkey);
        }

        public void Init() {
            invokeID = null;
            linkedID = null;
            operationValue = null;
            argument = null;
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging,
            int implicitLength) {
            // With explicit tagging the sequence tag and length are read here. Otherwise the
            // caller has already consumed them.
            int elemLen =
                explicitTagging ?
                    MatchTag(buffer, Asn1Tag.SEQUENCE) :
                    implicitLength;

            // Clears all fields so that a reused object does not keep an optional value from an
            // earlier decode.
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

            // Decode element 'invokeID'
            if (_context.MatchElemTag(0, 0, 2, lenHolder, false)) {
                invokeID = new InvokeIDType();
                invokeID.Decode(buffer, true, lenHolder.mValue);
            } else
                throw new Asn1MissingRequiredException(buffer);

            // Decode element 'linkedID'
            if (_context.MatchElemTag(128, 0, 0, lenHolder, true)) {
                // The optional linked id is recognised by context tag [0] with implicit tagging.
                // Its content is therefore decoded without a universal integer tag.
                linkedID = new Asn1Integer();
                linkedID.Decode(buffer, false, lenHolder.mValue);
            }

            // Decode element 'operationValue'
            if (_context.MatchElemTag(0, 0, 2, lenHolder, false)) {
		operationValue = new Asn1Integer();
                operationValue.Decode(buffer, true, lenHolder.mValue);
            } else
		throw new Asn1MissingRequiredException(buffer);

            // Decode element 'argument'
	    if (false == _context.Expired()) {
		// Anything left in the sequence after the operation code is taken as the argument.
		argument = new Asn1OpenType();
                argument.Decode(buffer, true, 0);
	    }

            // A length of -9999 marks the indefinite-length form, so the closing end-of-contents
            // marker must be read here.
            if (explicitTagging && elemLen == Asn1BerDecodeBuffer.INDEFLEN)
                MatchTag(buffer, Asn1Tag.EOC);
        }

        /// <summary>
        /// Fields are written in reverse order because the buffer fills from the back, so the
        /// output reads invokeID, linkedID, operationValue, argument. invokeID and operationValue
        /// must be set, or encoding throws.
        /// </summary>
        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            int encodedLength = 0, tmpLen;

            // encode each member of sequence, if not null
            if (null != argument) {
                tmpLen = argument.Encode(buffer, true);
                encodedLength += tmpLen;
            }


            tmpLen = operationValue.Encode(buffer, true);
            encodedLength += tmpLen;

            if (null != linkedID) {
                tmpLen = linkedID.Encode(buffer, false); // implicitly tagged
                encodedLength += tmpLen;
                // The context tag [0] takes the place of the integer tag, matching the implicit
                // decode.
                encodedLength += buffer.EncodeTagAndLength(128, 0, 0, tmpLen);
            }

            tmpLen = invokeID.Encode(buffer, true);
            encodedLength += tmpLen;


            // encode the tag and length of the sequence, if necessary
            if (explicitTagging) {
                encodedLength +=
                    buffer.EncodeTagAndLength(Asn1Tag.SEQUENCE, encodedLength);
            }

            return encodedLength;
        }

        /// <summary>
        /// Null fields are skipped, so optional parts that are absent print nothing.
        /// </summary>
        public override void Print(TextWriter _out, string _varName, int _level) {
            Indent(_out, _level);
            _out.WriteLine(_varName + " {");
	    if (invokeID != null)
                invokeID.Print(_out, "invokeID",
                  _level + 1);
	    
	    if (linkedID != null)
                linkedID.Print(_out, "linkedID",
                  _level + 1);

	    if (operationValue != null)
                operationValue.Print(_out, "operationValue",
                  _level + 1);

	    if (argument != null)
                argument.Print(_out, "argument",
                  _level + 1);

            Indent(_out, _level);
            _out.WriteLine("}");
        }
    }

}
