/*
 * Holds character string values and converts them between text and BER contents octets. Each
 * concrete type picks the text encoding through CharEncoding and its universal tag number through
 * the constructor. Decoding gets the contents length (from the tag when explicit), reads that many
 * octets and turns them into text. Encoding writes the octets first and then puts the tag in
 * front, because the encode buffer fills from the back.
 */
namespace Com.Garlabex.Asn1.Runtime {
    using System;
    using System.Text;

    /// <summary>Base of the character string types: a string value under a universal tag.</summary>
    [Serializable()]
    public abstract class Asn1CharString : Asn1Type {
        public string mValue;

        /// <summary>Universal tag number of the string type.</summary>
        protected short mStringType;

        protected Asn1CharString(short stringType) {
            mStringType = stringType;
            mValue = "";
        }

        protected Asn1CharString(string data, short stringType) {
            mStringType = stringType;
            mValue = data;
        }

        /// <summary>
        /// Counts characters, not octets: an Asn1UTF8String holding "é" has Length 1 but encodes to
        /// two octets.
        /// </summary>
        public int Length {
            get { return mValue == null ? 0 : mValue.Length; }
        }

        /// <summary>How characters are stored in the contents octets.</summary>
        protected abstract Encoding CharEncoding { get; }

        /// <summary>
        /// The tag overload lets a caller match a tag other than the universal one. With
        /// explicitTagging false the tag is ignored and implicitLength gives the octet count.
        /// </summary>
        public void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength, Asn1Tag tag) {
            mValue = CharEncoding.GetString(buffer.Read(ContentLength(buffer, explicitTagging, implicitLength, tag)));
        }

        public int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging, Asn1Tag tag) {
            // A null value encodes as empty contents; AddTag then puts tag and length in front
            // only when explicitTagging is true.
            byte[] data = CharEncoding.GetBytes(mValue ?? "");
            buffer.Copy(data);
            return AddTag(buffer, explicitTagging, tag, data.Length);
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength) {
            Decode(buffer, explicitTagging, implicitLength, new Asn1Tag(Asn1Tag.UNIV, Asn1Tag.PRIM, mStringType));
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            return Encode(buffer, explicitTagging, new Asn1Tag(Asn1Tag.UNIV, Asn1Tag.PRIM, mStringType));
        }

        public override bool Equals(object obj) {
            Asn1CharString other = obj as Asn1CharString;
            // The runtime types must match, so two different string types holding the same text
            // are not equal.
            return other != null && other.GetType() == GetType() && other.mValue == mValue;
        }

        public override int GetHashCode() {
            return mValue == null ? 0 : mValue.GetHashCode();
        }

        public override string ToString() {
            return mValue;
        }
    }

    /// <summary>A string type with one octet a character (PrintableString, IA5String, ...).</summary>
    [Serializable()]
    public abstract class Asn18BitCharString : Asn1CharString {
        /// <summary>
        /// Created once and shared by every 8-bit string type.
        /// </summary>
        private static readonly Encoding Latin1 = Encoding.GetEncoding(28591);

        protected Asn18BitCharString(short stringType) : base(stringType) {}

        protected Asn18BitCharString(string data, short stringType) : base(data, stringType) {}

        protected override Encoding CharEncoding {
            get { return Latin1; }
        }
    }

    /// <summary>UTF8String.</summary>
    [Serializable()]
    public class Asn1UTF8String : Asn1CharString {
        public static readonly Asn1Tag _TAG = new Asn1Tag(Asn1Tag.UNIV, Asn1Tag.PRIM, 12);
        /// <summary>
        /// Invalid UTF-8 octets decode to replacement characters rather than throwing, since this
        /// encoding is built without error checking.
        /// </summary>
        private static readonly Encoding Utf8 = new UTF8Encoding(false);

        public Asn1UTF8String() : base(12) {}

        public Asn1UTF8String(string data) : base(data, 12) {}

        protected override Encoding CharEncoding {
            get { return Utf8; }
        }
    }
}
