/*
 * Defines the base of every value type and the primitive types built on it. Each type decodes by
 * getting its contents length through ContentLength, which reads and checks the tag when explicit,
 * and then reading the contents. It encodes by writing the contents into the back-filled encode
 * buffer and then calling AddTag to put tag and length in front, returning the total bytes
 * written. The base Decode and Encode throw, so a type works only in the directions it overrides.
 */
namespace Com.Garlabex.Asn1.Runtime {
    using System;
    using System.IO;

    /// <summary>
    /// Base of every ASN.1 value: BER decode from an Asn1BerDecodeBuffer, encode into an
    /// Asn1BerEncodeBuffer (from the back) or an Asn1BerOutputStream, and print.
    /// </summary>
    [Serializable()]
    public abstract class Asn1Type {
        /// <summary>
        /// Runtime key hook that the generated classes call with their module's key. It keeps
        /// nothing and checks nothing.
        /// </summary>
        public void SetKey(string key) {
        }

        public virtual void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength) {
            throw new Asn1Exception(GetType().Name + " has no BER decoder");
        }

        /// <summary>Decodes a value with its own tag.</summary>
        public void Decode(Asn1BerDecodeBuffer buffer) {
            // With explicitTagging true the value reads and checks its own tag, so the 0 length
            // goes unused.
            Decode(buffer, true, 0);
        }

        /// <summary>Encodes into the buffer; returns the number of bytes written.</summary>
        public virtual int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            throw new Asn1Exception(GetType().Name + " has no BER encoder");
        }

        public virtual void Encode(Asn1BerOutputStream outs, bool explicitTagging) {
            // The tag needs the contents length before it, so the value is first encoded whole
            // into a back-filled buffer and the finished bytes then go to the stream.
            Asn1BerEncodeBuffer buffer = new Asn1BerEncodeBuffer();
            Encode(buffer, explicitTagging);
            outs.Write(buffer.MsgCopy);
        }

        public virtual void Print(TextWriter outs, string varName, int level) {
            Indent(outs, level);
            outs.WriteLine(varName + " = " + ToString());
        }

        public static void Indent(TextWriter outs, int level) {
            outs.Write(new string(' ', level * 3));
        }

        /// <summary>Reads a tag and length, checks the tag and returns the length.</summary>
        public int MatchTag(Asn1BerDecodeBuffer buffer, Asn1Tag tag) {
            // Tag and length are consumed even when the tag does not match, so the buffer has
            // already moved past them when the exception is thrown.
            Asn1Tag parsed = new Asn1Tag();
            int len = buffer.DecodeTagAndLength(parsed);
            if (!parsed.Equals(tag.mClass, tag.mForm, tag.mIDCode))
                throw new Asn1TagMatchFailedException(buffer, tag, parsed);
            return len;
        }

        /// <summary>Length of the contents: read from the tag when explicit, else as given.</summary>
        protected int ContentLength(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength, Asn1Tag tag) {
            // Any negative length is refused, which covers INDEFLEN (-9999), so these primitive
            // types need a definite length.
            int len = explicitTagging ? MatchTag(buffer, tag) : implicitLength;
            if (len < 0)
                throw new Asn1InvalidLengthException("Primitive " + GetType().Name + " with indefinite length");
            return len;
        }

        /// <summary>Adds the tag in front of contents of length len when explicit.</summary>
        protected static int AddTag(Asn1BerEncodeBuffer buffer, bool explicitTagging, Asn1Tag tag, int len) {
            // Returns the contents length plus the tag and length bytes; for example, 2 contents
            // bytes under a one-byte tag make 4.
            return explicitTagging ? len + buffer.EncodeTagAndLength(tag, len) : len;
        }
    }

    /// <summary>INTEGER. Two values are equal when their numbers are.</summary>
    [Serializable()]
    public class Asn1Integer : Asn1Type {
        public static readonly Asn1Tag _TAG = new Asn1Tag(Asn1Tag.UNIV, Asn1Tag.PRIM, 2);

        public long mValue;

        public Asn1Integer() {}

        public Asn1Integer(long value) {
            mValue = value;
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength) {
            mValue = DecodeValue(buffer, ContentLength(buffer, explicitTagging, implicitLength, _TAG));
        }

        /// <summary>
        /// Reads len octets as a signed big-endian number; Asn1Enumerated and Asn1Real share this
        /// contents form.
        /// </summary>
        internal static long DecodeValue(Asn1BerDecodeBuffer buffer, int len) {
            if (len < 1 || len > 8)
                throw new Asn1InvalidLengthException("Integer of " + len + " octets");
            byte[] data = buffer.Read(len);
            // The first octet is sign-extended through sbyte and the rest are shifted in, so FF 7F
            // gives -129 and 00 80 gives 128. More than 8 octets would not fit a long, and zero
            // octets are refused.
            long value = (sbyte)data[0];
            for (int i = 1; i < len; i++)
                value = (value << 8) | data[i];
            return value;
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            return AddTag(buffer, explicitTagging, _TAG, EncodeValue(buffer, mValue));
        }

        /// <summary>Writes the shortest two's complement form; returns its length.</summary>
        internal static int EncodeValue(Asn1BerEncodeBuffer buffer, long value) {
            int len = 0;
            while (true) {
                byte b = (byte)(value & 0xFF);
                buffer.Copy(b);
                len++;
                value >>= 8;
                // Stops once the remaining bits are only sign extension of the last octet written.
                // 128 writes 80, sees the top bit set with 0 left and writes 00, giving 00 80.
                // -129 writes 7F and then FF. Zero writes a single 00.
                if ((value == 0 && (b & 0x80) == 0) || (value == -1 && (b & 0x80) != 0))
                    return len;
            }
        }

        public bool Equals(long value) {
            return mValue == value;
        }

        public override bool Equals(object obj) {
            Asn1Integer other = obj as Asn1Integer;
            return other != null && other.mValue == mValue;
        }

        public override int GetHashCode() {
            return mValue.GetHashCode();
        }

        public override string ToString() {
            return mValue.ToString();
        }
    }

    /// <summary>ENUMERATED.</summary>
    [Serializable()]
    public class Asn1Enumerated : Asn1Type {
        public static readonly Asn1Tag _TAG = new Asn1Tag(Asn1Tag.UNIV, Asn1Tag.PRIM, 10);

        public int mValue;

        public Asn1Enumerated() {}

        public Asn1Enumerated(int value) {
            mValue = value;
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength) {
            // Reads the same two's complement contents as INTEGER, then narrows the long to an
            // int.
            mValue = (int)Asn1Integer.DecodeValue(buffer, ContentLength(buffer, explicitTagging, implicitLength, _TAG));
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            return AddTag(buffer, explicitTagging, _TAG, Asn1Integer.EncodeValue(buffer, mValue));
        }

        public bool Equals(int value) {
            return mValue == value;
        }

        public override bool Equals(object obj) {
            Asn1Enumerated other = obj as Asn1Enumerated;
            return other != null && other.mValue == mValue;
        }

        public override int GetHashCode() {
            return mValue;
        }

        public override string ToString() {
            return mValue.ToString();
        }
    }

    /// <summary>BOOLEAN.</summary>
    [Serializable()]
    public class Asn1Boolean : Asn1Type {
        public static readonly Asn1Tag _TAG = new Asn1Tag(Asn1Tag.UNIV, Asn1Tag.PRIM, 1);

        public bool mValue;

        public Asn1Boolean() {}

        public Asn1Boolean(bool value) {
            mValue = value;
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength) {
            int len = ContentLength(buffer, explicitTagging, implicitLength, _TAG);
            if (len != 1)
                throw new Asn1InvalidLengthException("Boolean of " + len + " octets");
            // Any non-zero octet reads as true; encoding writes FF for true and 00 for false.
            mValue = buffer.ReadByte() != 0;
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            buffer.Copy(mValue ? (byte)0xFF : (byte)0);
            return AddTag(buffer, explicitTagging, _TAG, 1);
        }

        public override bool Equals(object obj) {
            Asn1Boolean other = obj as Asn1Boolean;
            return other != null && other.mValue == mValue;
        }

        public override int GetHashCode() {
            return mValue.GetHashCode();
        }

        public override string ToString() {
            return mValue ? "TRUE" : "FALSE";
        }
    }

    /// <summary>NULL.</summary>
    [Serializable()]
    public class Asn1Null : Asn1Type {
        public static readonly Asn1Tag _TAG = new Asn1Tag(Asn1Tag.UNIV, Asn1Tag.PRIM, 5);
        public static readonly Asn1Null NULL_VALUE = new Asn1Null();

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength) {
            int len = ContentLength(buffer, explicitTagging, implicitLength, _TAG);
            // NULL must have empty contents, and there is no value to store.
            if (len != 0)
                throw new Asn1InvalidLengthException("Null of " + len + " octets");
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            return AddTag(buffer, explicitTagging, _TAG, 0);
        }

        public override string ToString() {
            return "NULL";
        }
    }

    /// <summary>OCTET STRING.</summary>
    [Serializable()]
    public class Asn1OctetString : Asn1Type {
        public static readonly Asn1Tag _TAG = new Asn1Tag(Asn1Tag.UNIV, Asn1Tag.PRIM, 4);

        public byte[] mValue;

        public Asn1OctetString() {
            mValue = new byte[0];
        }

        public Asn1OctetString(byte[] value) {
            mValue = value;
        }

        /// <summary>The octets of the string in UTF-8.</summary>
        public Asn1OctetString(string value) {
            // Text becomes its UTF-8 octets; a null string gives an empty value.
            mValue = System.Text.Encoding.UTF8.GetBytes(value ?? "");
        }

        public int Length {
            get { return mValue == null ? 0 : mValue.Length; }
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength) {
            mValue = buffer.Read(ContentLength(buffer, explicitTagging, implicitLength, _TAG));
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            // A null value encodes as empty contents.
            byte[] value = mValue ?? new byte[0];
            buffer.Copy(value);
            return AddTag(buffer, explicitTagging, _TAG, value.Length);
        }

        public override bool Equals(object obj) {
            Asn1OctetString other = obj as Asn1OctetString;
            // Compares runtime types, so an Asn1OpenType never equals an Asn1OctetString with the
            // same bytes. Null and empty values count as equal.
            if (other == null || other.GetType() != GetType())
                return false;
            byte[] a = mValue ?? new byte[0], b = other.mValue ?? new byte[0];
            if (a.Length != b.Length)
                return false;
            for (int i = 0; i < a.Length; i++)
                if (a[i] != b[i])
                    return false;
            return true;
        }

        public override int GetHashCode() {
            // Hashes only the length, which keeps equal values hashing alike because equal values
            // have equal lengths.
            return Length;
        }

        public override string ToString() {
            // Hex digits in pairs, with the dump's line breaks every 16 octets turned into spaces.
            return mValue == null ? "" : Asn1Util.ToHexString(mValue, 0, mValue.Length).Replace('\n', ' ');
        }
    }

    /// <summary>
    /// An open type: a whole encoded element (tag, length, contents) kept as it is.
    /// </summary>
    [Serializable()]
    public class Asn1OpenType : Asn1OctetString {
        public Asn1OpenType() {}

        /// <summary>
        /// Takes the message encoded in the buffer and empties the buffer, so it can encode the
        /// enclosing message next.
        /// </summary>
        public Asn1OpenType(Asn1BerEncodeBuffer buffer) : base(buffer.MsgCopy) {
            // MsgCopy has already taken the bytes, so the buffer is emptied for reuse.
            buffer.Reset();
        }

        /// <summary>
        /// Reads the next whole element; implicitly (explicitTagging false) the given number of
        /// bytes.
        /// </summary>
        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength) {
            // Explicit reading takes a whole element, including its tag, its length and any nested
            // indefinite forms. Implicit reading takes implicitLength raw octets, and a negative
            // value such as INDEFLEN makes Read throw.
            mValue = explicitTagging ? buffer.ReadElement() : buffer.Read(implicitLength);
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            byte[] value = mValue ?? new byte[0];
            buffer.Copy(value);
            // The stored bytes already carry their own tag and length, so nothing is added
            // whatever explicitTagging says, and the count returned is just their length.
            return value.Length;
        }
    }
}
