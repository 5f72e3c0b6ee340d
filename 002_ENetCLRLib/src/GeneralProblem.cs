/*
 * ASN.1 INTEGER carrying a general problem code, with named constants for its three values; Decode
 * defers to the base integer, while Encode writes the integer body untagged and adds the inherited
 * _TAG and length only when explicit tagging is asked for.
 */
using Com.Garlabex.Asn1.Runtime;

namespace ENetCLRLib
{
    public class GeneralProblem : Asn1Integer
    {
        public const int unrecognisedAPDU = 0;
        public const int mistypedAPDU = 1;
        public const int badlyStructuredAPDU = 2;

        public GeneralProblem() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public GeneralProblem(long value_) : base(value_) {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging,
            int implicitLength) {
            base.Decode(buffer, explicitTagging, implicitLength);
        }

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
