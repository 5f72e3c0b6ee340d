namespace Com.Garlabex.Asn1.Runtime {
    using System;
    using System.Text;

    /// <summary>
    /// BER encode buffer. It is filled from the back: an element's contents are written first,
    /// then its length and tag in front of them, so no length has to be known in advance.
    /// </summary>
    public class Asn1BerEncodeBuffer {
        private byte[] mData;
        private int mByteIndex;

        public Asn1BerEncodeBuffer() : this(1024) {}

        public Asn1BerEncodeBuffer(int sizeIncrement) {
            mData = new byte[Math.Max(sizeIncrement, 16)];
            mByteIndex = mData.Length;
        }

        /// <summary>Number of bytes encoded so far.</summary>
        public int MsgLength {
            get { return mData.Length - mByteIndex; }
        }

        /// <summary>A copy of the encoded message.</summary>
        public byte[] MsgCopy {
            get {
                byte[] msg = new byte[MsgLength];
                Array.Copy(mData, mByteIndex, msg, 0, msg.Length);
                return msg;
            }
        }

        /// <summary>Empties the buffer for the next message.</summary>
        public void Reset() {
            mByteIndex = mData.Length;
        }

        private void Reserve(int count) {
            if (mByteIndex >= count)
                return;
            int used = MsgLength;
            int size = Math.Max(mData.Length * 2, used + count + 64);
            byte[] data = new byte[size];
            Array.Copy(mData, mByteIndex, data, size - used, used);
            mData = data;
            mByteIndex = size - used;
        }

        /// <summary>Puts one byte in front of the message.</summary>
        public void Copy(byte value) {
            Reserve(1);
            mData[--mByteIndex] = value;
        }

        /// <summary>Puts the bytes in front of the message.</summary>
        public void Copy(byte[] value) {
            Copy(value, 0, value.Length);
        }

        public void Copy(byte[] value, int offset, int count) {
            Reserve(count);
            mByteIndex -= count;
            Array.Copy(value, offset, mData, mByteIndex, count);
        }

        /// <summary>Writes a length (definite form); returns the bytes used.</summary>
        public int EncodeLength(int len) {
            if (len < 0)
                throw new Asn1InvalidLengthException("Invalid length " + len);
            if (len < 0x80) {
                Copy((byte)len);
                return 1;
            }
            int count = 0;
            while (len > 0) {
                Copy((byte)(len & 0xFF));
                len >>= 8;
                count++;
            }
            Copy((byte)(0x80 | count));
            return count + 1;
        }

        /// <summary>Writes the identifier octets of a tag; returns the bytes used.</summary>
        public int EncodeTag(short tagClass, short form, int idCode) {
            if (idCode < 31) {
                Copy((byte)(tagClass | form | idCode));
                return 1;
            }
            int count = 0;
            byte last = 0;
            do {
                Copy((byte)((idCode & 0x7F) | last));
                last = 0x80;
                idCode >>= 7;
                count++;
            } while (idCode > 0);
            Copy((byte)(tagClass | form | 31));
            return count + 1;
        }

        public int EncodeTag(Asn1Tag tag) {
            return EncodeTag(tag.mClass, tag.mForm, tag.mIDCode);
        }

        /// <summary>Writes tag and length in front of contents of length len.</summary>
        public int EncodeTagAndLength(Asn1Tag tag, int len) {
            return EncodeTagAndLength(tag.mClass, tag.mForm, tag.mIDCode, len);
        }

        public int EncodeTagAndLength(short tagClass, short form, int idCode, int len) {
            int count = EncodeLength(len);
            return count + EncodeTag(tagClass, form, idCode);
        }

        /// <summary>Hex dump of the message.</summary>
        public override string ToString() {
            return Asn1Util.ToHexString(mData, mByteIndex, MsgLength);
        }
    }

    /// <summary>Helpers shared by the buffers.</summary>
    public static class Asn1Util {
        public static string ToHexString(byte[] data, int offset, int count) {
            StringBuilder sb = new StringBuilder(count * 3);
            for (int i = 0; i < count; i++) {
                if (i > 0)
                    sb.Append(i % 16 == 0 ? '\n' : ' ');
                sb.Append(data[offset + i].ToString("X2"));
            }
            return sb.ToString();
        }
    }
}
