/*
 * Handles the ASN.1 PrintableString type on top of the 8-bit character string base, with universal
 * type code 19.
 */
namespace Com.Garlabex.Asn1.Runtime {
    using System;

    [Serializable()]
    public class Asn1PrintableString:Asn18BitCharString {

        /// <summary>
        /// Each BER override here passes this universal primitive tag 19 to the shared coding code.
        /// </summary>
        public static readonly Asn1Tag _TAG = 
            new Asn1Tag(Asn1Tag.UNIV, Asn1Tag.PRIM, 19);

        public Asn1PrintableString () : base ((short) 19)
        {}

        public Asn1PrintableString (String data) : base(data, (short) 19)
        {}

        public override void Decode (Asn1BerDecodeBuffer buffer,
                            bool explicitTagging, int implicitLength)
        {
            // This decode call passes _TAG to the base overload, and that overload does the work.
            Decode (buffer, explicitTagging, implicitLength, _TAG);
        }

        public override int Encode (Asn1BerEncodeBuffer buffer,
                                    bool explicitTagging)
        {
            return Encode (buffer, explicitTagging, _TAG);
        }

        public override void Encode (Asn1BerOutputStream outs,
                                     bool explicitTagging)
        {
            // Stream encoding sends mValue straight to the output stream with _TAG.
            outs.EncodeCharString (mValue, explicitTagging, _TAG);
        }

    } // Asn1PrintableString

}
