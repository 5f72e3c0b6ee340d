namespace Com.Garlabex.Asn1.Runtime {
    using System;
    using System.IO;
    using System.Text;

    /// <summary>
    /// Writes BER encodings front to back onto a stream (definite lengths).
    /// </summary>
    public class Asn1BerOutputStream {
        private readonly Stream mStream;

        public Asn1BerOutputStream(Stream stream) {
            mStream = stream;
        }

        public void Write(byte[] data) {
            mStream.Write(data, 0, data.Length);
        }

        public void EncodeTagAndLength(Asn1Tag tag, int len) {
            Asn1BerEncodeBuffer buffer = new Asn1BerEncodeBuffer(16);
            buffer.EncodeTagAndLength(tag, len);
            Write(buffer.MsgCopy);
        }

        /// <summary>Writes a string of one octet a character, with its tag when explicit.</summary>
        public void EncodeCharString(string value, bool explicitTagging, Asn1Tag tag) {
            byte[] data = Encoding.GetEncoding(28591).GetBytes(value ?? "");
            if (explicitTagging)
                EncodeTagAndLength(tag, data.Length);
            Write(data);
        }
    }
}
