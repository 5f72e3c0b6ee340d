namespace Com.Garlabex.Asn1.Runtime {
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Text;

    /// <summary>One traced PER field: its name and where its bits lie in the message.</summary>
    public class Asn1PerBitField {
        public string mName;
        public int mBitOffset;
        public int mBitCount;

        public Asn1PerBitField(string name, int bitOffset, int bitCount) {
            mName = name;
            mBitOffset = bitOffset;
            mBitCount = bitCount;
        }
    }

    /// <summary>The fields traced while a PER message was encoded, in order.</summary>
    public class Asn1PerBitFieldList : List<Asn1PerBitField> {
        public void Reset() {
            Clear();
        }
    }

    /// <summary>
    /// PER bit buffer: packs bit fields most significant bit first and hands each finished
    /// octet on. When a trace handler is enabled, it records each named field.
    /// </summary>
    public class Asn1PerEncodeBuffer {
        private int mCurrentByte;
        private int mBitsUsed;
        private int mBitCount;

        internal Asn1PerTraceHandler mTraceHandler;

        /// <summary>Called with each finished octet.</summary>
        public event Action<byte> OctetCompleted;

        /// <summary>Number of complete octets so far.</summary>
        public int ByteCount {
            get { return mBitCount / 8; }
        }

        /// <summary>
        /// Index of the next free bit in the current octet, counted from 7 down to 0 (the form
        /// Asn1PerUtil.GetMsgBitCnt takes).
        /// </summary>
        public int BitOffset {
            get { return 7 - mBitsUsed; }
        }

        /// <summary>Writes the low nbits of value; records them under name when tracing.</summary>
        public void EncodeBits(long value, int nbits, string name) {
            if (name != null && mTraceHandler != null && mTraceHandler.mBitFieldList != null)
                mTraceHandler.mBitFieldList.Add(new Asn1PerBitField(name, mBitCount, nbits));
            for (int i = nbits - 1; i >= 0; i--)
                EncodeBit(((value >> i) & 1) != 0);
        }

        private void EncodeBit(bool bit) {
            mCurrentByte = (mCurrentByte << 1) | (bit ? 1 : 0);
            mBitsUsed++;
            mBitCount++;
            if (mBitsUsed == 8)
                EmitOctet();
        }

        /// <summary>Pads the current octet with zero bits (octet alignment).</summary>
        public void ByteAlign() {
            while (mBitsUsed != 0)
                EncodeBit(false);
        }

        private void EmitOctet() {
            byte octet = (byte)mCurrentByte;
            mCurrentByte = 0;
            mBitsUsed = 0;
            Action<byte> handler = OctetCompleted;
            if (handler != null)
                handler(octet);
        }
    }

    /// <summary>
    /// Writes a PER message onto a stream. Each finished octet also goes to every capture
    /// buffer added (for tracing).
    /// </summary>
    public class Asn1PerOutputStream {
        public readonly Asn1PerEncodeBuffer mBuffer = new Asn1PerEncodeBuffer();
        private readonly Stream mStream;
        private readonly List<Stream> mCaptureBuffers = new List<Stream>();

        public Asn1PerOutputStream(Stream stream) {
            mStream = stream;
            mBuffer.OctetCompleted += WriteOctet;
        }

        public void AddCaptureBuffer(MemoryStream buffer) {
            mCaptureBuffers.Add(buffer);
        }

        public void EncodeBits(long value, int nbits, string name) {
            mBuffer.EncodeBits(value, nbits, name);
        }

        /// <summary>Pads the last octet and flushes the stream.</summary>
        public void Flush() {
            mBuffer.ByteAlign();
            mStream.Flush();
        }

        private void WriteOctet(byte octet) {
            mStream.WriteByte(octet);
            foreach (Stream capture in mCaptureBuffers)
                capture.WriteByte(octet);
        }
    }

    /// <summary>
    /// Base of a PER trace: attaches to an encode buffer, which records the traced fields in
    /// mBitFieldList once Enable has created it.
    /// </summary>
    public abstract class Asn1PerTraceHandler {
        public Asn1PerBitFieldList mBitFieldList;
        protected Asn1PerEncodeBuffer mBuffer;

        protected Asn1PerTraceHandler(Asn1PerEncodeBuffer buffer) {
            mBuffer = buffer;
            buffer.mTraceHandler = this;
        }

        public abstract void Enable();
        public abstract void Print(StreamWriter outs, string varName);
        public abstract void Reset();
    }

    /// <summary>
    /// Prints the captured bytes of a PER message field by field: name, bit offset, bit count
    /// and the field's bits.
    /// </summary>
    public class Asn1PerBitFieldPrinter {
        private readonly Asn1PerEncodeBuffer mBuffer;
        private readonly byte[] mData;

        public Asn1PerBitFieldPrinter(Asn1PerEncodeBuffer buffer, Stream stream) {
            mBuffer = buffer;
            MemoryStream ms = new MemoryStream();
            stream.CopyTo(ms);
            mData = ms.ToArray();
        }

        public void Print(StreamWriter outs, string varName) {
            Asn1PerBitFieldList fields = mBuffer.mTraceHandler == null ? null : mBuffer.mTraceHandler.mBitFieldList;
            outs.WriteLine(varName + " (" + Asn1PerUtil.GetMsgBitCnt(mBuffer.ByteCount, mBuffer.BitOffset) + " bits)");
            if (fields != null) {
                foreach (Asn1PerBitField field in fields) {
                    StringBuilder bits = new StringBuilder(field.mBitCount);
                    for (int i = 0; i < field.mBitCount; i++) {
                        int pos = field.mBitOffset + i;
                        bits.Append(pos / 8 < mData.Length && ((mData[pos / 8] >> (7 - pos % 8)) & 1) != 0 ? '1' : pos / 8 < mData.Length ? '0' : '.');
                    }
                    outs.WriteLine("   {0,-20} {1,6} {2,4}  {3}", field.mName, field.mBitOffset, field.mBitCount, bits);
                }
            }
            outs.Flush();
        }
    }
}
