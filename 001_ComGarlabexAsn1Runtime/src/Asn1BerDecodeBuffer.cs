namespace Com.Garlabex.Asn1.Runtime {
    using System;

    /// <summary>
    /// BER decode buffer over one message. Mark/Reset return to a position, PeekTag reads a tag
    /// without moving. An indefinite length is reported as INDEFLEN (-9999).
    /// </summary>
    public class Asn1BerDecodeBuffer {
        public const int INDEFLEN = -9999;

        private readonly byte[] mData;
        private int mOffset;
        private int mMark;

        public Asn1BerDecodeBuffer(byte[] data) {
            if (data == null)
                throw new ArgumentNullException("data");
            mData = data;
        }

        /// <summary>Bytes read so far.</summary>
        public int ByteCount {
            get { return mOffset; }
        }

        /// <summary>Bytes left to read.</summary>
        public int Available {
            get { return mData.Length - mOffset; }
        }

        public void Mark() {
            mMark = mOffset;
        }

        public void Reset() {
            mOffset = mMark;
        }

        public int ReadByte() {
            if (mOffset >= mData.Length)
                throw new Asn1EndOfBufferException(this);
            return mData[mOffset++];
        }

        public byte[] Read(int count) {
            if (count < 0 || count > Available)
                throw new Asn1EndOfBufferException(this);
            byte[] value = new byte[count];
            Array.Copy(mData, mOffset, value, 0, count);
            mOffset += count;
            return value;
        }

        public void Skip(int count) {
            if (count < 0 || count > Available)
                throw new Asn1EndOfBufferException(this);
            mOffset += count;
        }

        /// <summary>Reads the identifier octets into tag.</summary>
        public void DecodeTag(Asn1Tag tag) {
            int b = ReadByte();
            tag.mClass = (short)(b & 0xC0);
            tag.mForm = (short)(b & 0x20);
            int id = b & 0x1F;
            if (id == 31) {
                id = 0;
                int count = 0;
                do {
                    b = ReadByte();
                    id = (id << 7) | (b & 0x7F);
                    if (++count > 4)
                        throw new Asn1Exception("Tag number too large");
                } while ((b & 0x80) != 0);
            }
            tag.mIDCode = id;
        }

        /// <summary>Reads length octets; INDEFLEN for the indefinite form.</summary>
        public int DecodeLength() {
            int b = ReadByte();
            if (b < 0x80) {
                if (b > Available)
                    throw new Asn1InvalidLengthException("Length " + b + " exceeds the message");
                return b;
            }
            if (b == 0x80)
                return INDEFLEN;
            int count = b & 0x7F;
            if (count > 4)
                throw new Asn1InvalidLengthException("Length of " + count + " octets");
            int len = 0;
            for (int i = 0; i < count; i++)
                len = (len << 8) | ReadByte();
            if (len < 0 || len > Available)
                throw new Asn1InvalidLengthException("Length " + len + " exceeds the message");
            return len;
        }

        /// <summary>Reads tag and length; returns the length.</summary>
        public int DecodeTagAndLength(Asn1Tag tag) {
            DecodeTag(tag);
            return DecodeLength();
        }

        /// <summary>The next tag, without moving.</summary>
        public Asn1Tag PeekTag() {
            Asn1Tag tag = new Asn1Tag();
            int offset = mOffset;
            try {
                DecodeTag(tag);
            }
            finally {
                mOffset = offset;
            }
            return tag;
        }

        /// <summary>True at an end-of-contents marker (00 00) or at the end of the message.</summary>
        public bool AtEOC() {
            return Available < 2 ? Available == 0 : (mData[mOffset] == 0 && mData[mOffset + 1] == 0);
        }

        /// <summary>
        /// Reads a whole element (tag, length, contents, nested indefinite forms included) and
        /// returns its encoding.
        /// </summary>
        public byte[] ReadElement() {
            int start = mOffset;
            SkipElement();
            byte[] value = new byte[mOffset - start];
            Array.Copy(mData, start, value, 0, value.Length);
            return value;
        }

        private void SkipElement() {
            Asn1Tag tag = new Asn1Tag();
            int len = DecodeTagAndLength(tag);
            if (len != INDEFLEN) {
                Skip(len);
                return;
            }
            if (!tag.IsConstructed)
                throw new Asn1InvalidLengthException("Indefinite length on a primitive element");
            while (!AtEOC())
                SkipElement();
            Skip(2);
        }

        /// <summary>Hex dump of the message.</summary>
        public override string ToString() {
            return Asn1Util.ToHexString(mData, 0, mData.Length);
        }
    }

    /// <summary>
    /// Tracks the end of one constructed element while its components are decoded.
    /// </summary>
    public class Asn1BerDecodeContext {
        private readonly Asn1BerDecodeBuffer mBuffer;
        private readonly int mStart;
        private readonly int mLength;

        public Asn1BerDecodeContext(Asn1BerDecodeBuffer buffer, int elemLength) {
            mBuffer = buffer;
            mStart = buffer.ByteCount;
            mLength = elemLength;
        }

        /// <summary>True when all contents of the element have been read.</summary>
        public bool Expired() {
            if (mLength == Asn1BerDecodeBuffer.INDEFLEN)
                return mBuffer.AtEOC();
            return mBuffer.ByteCount - mStart >= mLength;
        }

        /// <summary>
        /// True when the next component has the tag given. For an implicit tag, the tag and
        /// length are read and the length goes to elemLen; otherwise nothing is read, so the
        /// component decodes its own tag.
        /// </summary>
        public bool MatchElemTag(short tagClass, short form, int idCode, IntHolder elemLen, bool implicitTag) {
            if (Expired())
                return false;
            mBuffer.Mark();
            Asn1Tag tag = new Asn1Tag();
            int len = mBuffer.DecodeTagAndLength(tag);
            if (!tag.Equals(tagClass, form, idCode)) {
                mBuffer.Reset();
                return false;
            }
            if (elemLen != null)
                elemLen.mValue = len;
            if (!implicitTag)
                mBuffer.Reset();
            return true;
        }
    }
}
