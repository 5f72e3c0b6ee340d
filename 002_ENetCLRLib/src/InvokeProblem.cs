/*
 * ASN.1 INTEGER carrying the problem code of a rejected invoke, with named constants for the eight
 * values 0 to 7. It decodes like a plain integer, and Encode writes the body untagged first,
 * adding the inherited tag and length only when explicit tagging is requested.
 */
using Com.Garlabex.Asn1.Runtime;

namespace ENetCLRLib
{
    public class InvokeProblem : Asn1Integer
    {
        public const int duplicateInvocation = 0;
        public const int unrecognisedOperation = 1;
        public const int mistypedArgument = 2;
        public const int resourceLimitation = 3;
        public const int initiatorReleasing = 4;
        public const int unrecognisedLinkedID = 5;
        public const int linkResponseUnexpected = 6;
        public const int unexpectedChildOperation = 7;

        public InvokeProblem() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public InvokeProblem(long value_) : base(value_) {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging,
            int implicitLength) {
            base.Decode(buffer, explicitTagging, implicitLength);
        }

        /// <summary>
        /// RejectPDU_problem calls this with false and puts its own context tag in front.
        /// </summary>
        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            int encodedLength = base.Encode(buffer, false);
            if (explicitTagging) {
                encodedLength +=
            buffer.EncodeTagAndLength(_TAG, encodedLength);
            }

            return encodedLength;
        }
    }

}
