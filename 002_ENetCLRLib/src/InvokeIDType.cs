/*
 * An ASN.1 INTEGER holding an invoke identifier, with the base integer encoding unchanged.
 */
using Com.Garlabex.Asn1.Runtime;

namespace ENetCLRLib
{
    public class InvokeIDType : Asn1Integer
    {
        public InvokeIDType() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        public InvokeIDType(long value_) : base(value_) {
            SetKey(_SimpleROSEValues._rtkey);
        }
    }

}
