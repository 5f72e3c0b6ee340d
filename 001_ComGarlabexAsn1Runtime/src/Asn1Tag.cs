/*
 * Describes a BER tag and a holder for passing an int back from a call. The class and form
 * constants are the exact bits of the first identifier octet, so encoders OR them with the tag
 * number and decoders mask them out.
 */
namespace Com.Garlabex.Asn1.Runtime {
    using System;

    /// <summary>A BER tag: class, form (primitive/constructed) and tag number.</summary>
    [Serializable()]
    public class Asn1Tag {
        public const short UNIV = 0;
        public const short APPL = 0x40;
        public const short CTXT = 0x80;
        public const short PRIV = 0xC0;
        public const short PRIM = 0;
        public const short CONS = 0x20;

        public static readonly Asn1Tag EOC = new Asn1Tag(UNIV, PRIM, 0);
        public static readonly Asn1Tag SEQUENCE = new Asn1Tag(UNIV, CONS, 16);

        public short mClass;
        public short mForm;
        public int mIDCode;

        public Asn1Tag() {}

        public Asn1Tag(short tagClass, short form, int idCode) {
            mClass = tagClass;
            mForm = form;
            mIDCode = idCode;
        }

        public bool IsConstructed {
            get { return mForm == CONS; }
        }

        public bool Equals(short tagClass, short form, int idCode) {
            return mClass == tagClass && mForm == form && mIDCode == idCode;
        }

        public override bool Equals(object obj) {
            Asn1Tag tag = obj as Asn1Tag;
            return tag != null && Equals(tag.mClass, tag.mForm, tag.mIDCode);
        }

        /// <summary>
        /// Built from the same three fields that Equals compares, so equal tags hash alike.
        /// </summary>
        public override int GetHashCode() {
            return (mClass << 24) ^ (mForm << 16) ^ mIDCode;
        }

        public override string ToString() {
            string cls;
            switch (mClass) {
                case UNIV: cls = "UNIVERSAL "; break;
                case APPL: cls = "APPLICATION "; break;
                case PRIV: cls = "PRIVATE "; break;
                // Context-specific tags get no prefix, so class CTXT, form CONS and number 3 print
                // as "[3] CONS".
                default: cls = ""; break;
            }
            return "[" + cls + mIDCode + "]" + (mForm == CONS ? " CONS" : "");
        }
    }

    /// <summary>Holds an int passed by reference (element lengths while decoding).</summary>
    public class IntHolder {
        /// <summary>
        /// Asn1BerDecodeContext.MatchElemTag writes the length it read here, which may be INDEFLEN.
        /// </summary>
        public int mValue;
    }
}
