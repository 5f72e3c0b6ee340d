/*
 * Checks the BER encoder and decoder of the ASN.1 runtime against fixed byte strings, and checks
 * the PER bit tracer. Encode writes into an Asn1BerEncodeBuffer and takes a copy of the message.
 * Decode builds a fresh instance and reads it from an Asn1BerDecodeBuffer. Most BER tests assert
 * the exact hex bytes and then decode them back, so a change to either direction shows up here.
 * The decode context and open type tests read one buffer step by step, so the order of their calls
 * matters.
 */
using System;
using System.IO;
using System.Text;
using Com.Garlabex.Asn1.Runtime;
using Xunit;

namespace ComGarlabexAsn1Runtime.Tests
{
    public class BerTests
    {
        /// <summary>
        /// Formats bytes as upper-case hex pairs split by single spaces, such as "02 01 00", the
        /// form every expected string in these tests uses.
        /// </summary>
        private static string Hex(byte[] data)
        {
            return BitConverter.ToString(data).Replace("-", " ");
        }

        /// <summary>
        /// The value's Encode return must equal the buffer's MsgLength, so a wrong length count
        /// fails here before any bytes are compared.
        /// </summary>
        private static byte[] Encode(Asn1Type value, bool explicitTagging = true)
        {
            var buffer = new Asn1BerEncodeBuffer();
            int len = value.Encode(buffer, explicitTagging);
            Assert.Equal(buffer.MsgLength, len);
            return buffer.MsgCopy;
        }

        /// <summary>
        /// Needs a parameterless constructor so an empty instance can be filled by Decode; the
        /// outer tag is checked, since Decode is given only the buffer.
        /// </summary>
        private static T Decode<T>(byte[] data) where T : Asn1Type, new()
        {
            var value = new T();
            value.Decode(new Asn1BerDecodeBuffer(data));
            return value;
        }

        [Theory]
        [InlineData(0L, "02 01 00")]
        [InlineData(128L, "02 02 00 80")]
        [InlineData(-128L, "02 01 80")]
        [InlineData(-129L, "02 02 FF 7F")]
        [InlineData(long.MaxValue, "02 08 7F FF FF FF FF FF FF FF")]
        [InlineData(long.MinValue, "02 08 80 00 00 00 00 00 00 00")]
        public void Integer_EncodesShortestTwosComplement_AndRoundTrips(long value, string hex)
        {
            // Shortest form: 128 needs a leading 00 because 80 alone has the sign bit set and
            // reads as -128, while -129 needs FF 7F because 7F alone reads as +127.
            byte[] data = Encode(new Asn1Integer(value));
            Assert.Equal(hex, Hex(data));
            Assert.Equal(value, Decode<Asn1Integer>(data).mValue);
        }

        [Fact]
        public void Integer_IsEqualByValue()
        {
            Assert.Equal(new Asn1Integer(7), new Asn1Integer(7));
            Assert.Equal(new Asn1Integer(7).GetHashCode(), new Asn1Integer(7).GetHashCode());
            Assert.NotEqual(new Asn1Integer(7), new Asn1Integer(8));
            // Equals also accepts a raw long and compares it with the held value.
            Assert.True(new Asn1Integer(7).Equals(7L));
        }

        [Fact]
        public void PrimitiveTypes_RoundTrip()
        {
            Assert.Equal("01 01 FF", Hex(Encode(new Asn1Boolean(true))));
            Assert.True(Decode<Asn1Boolean>(Encode(new Asn1Boolean(true))).mValue);
            Assert.False(Decode<Asn1Boolean>(new byte[] { 0x01, 0x01, 0x00 }).mValue);

            Assert.Equal("0A 01 03", Hex(Encode(new Asn1Enumerated(3))));
            Assert.Equal(3, Decode<Asn1Enumerated>(Encode(new Asn1Enumerated(3))).mValue);

            Assert.Equal("05 00", Hex(Encode(Asn1Null.NULL_VALUE)));
            Decode<Asn1Null>(new byte[] { 0x05, 0x00 });

            byte[] octets = { 0, 1, 0xFE, 0xFF };
            Assert.Equal("04 04 00 01 FE FF", Hex(Encode(new Asn1OctetString(octets))));
            Assert.Equal(octets, Decode<Asn1OctetString>(Encode(new Asn1OctetString(octets))).mValue);

            // UTF-8 gives two bytes per character here (ä is C3 A4, ß is C3 9F), so the length
            // octet is 4 for a two-character string.
            Assert.Equal("0C 04 C3 A4 C3 9F", Hex(Encode(new Asn1UTF8String("äß"))));
            Assert.Equal("äß", Decode<Asn1UTF8String>(Encode(new Asn1UTF8String("äß"))).mValue);

            Assert.Equal("13 05 41 42 20 31 2E", Hex(Encode(new Asn1PrintableString("AB 1."))));
            Assert.Equal("AB 1.", Decode<Asn1PrintableString>(Encode(new Asn1PrintableString("AB 1."))).mValue);
        }

        [Theory]
        [InlineData(0.0)]
        [InlineData(-2.5)]
        [InlineData(45000.75)]          // an OLE date with time, as the server sends dates
        [InlineData(1e-300)]
        [InlineData(double.PositiveInfinity)]
        [InlineData(double.NegativeInfinity)]
        [InlineData(double.NaN)]
        public void Real_RoundTrips(double value)
        {
            // Equal on doubles treats NaN as equal to NaN, so the NaN case can pass too.
            Assert.Equal(value, Decode<Asn1Real>(Encode(new Asn1Real(value))).mValue);
        }

        [Fact]
        public void Real_BinaryAndDecimalForms()
        {
            // First content octet 80 marks binary form, base 2, with a one-octet exponent:
            // exponent 00 and mantissa 01 give 1.0. Zero has no content octets at all.
            Assert.Equal("09 03 80 00 01", Hex(Encode(new Asn1Real(1.0))));
            Assert.Equal("09 00", Hex(Encode(new Asn1Real(0.0))));
            // base 16, mantissa 1, exponent 1 → 16; decimal NR3 "12.5E1" → 125
            Assert.Equal(16.0, Decode<Asn1Real>(new byte[] { 0x09, 0x03, 0xA0, 0x01, 0x01 }).mValue);
            // "\x0003" is the single character 3, the decimal NR3 form marker, and the text after
            // it is parsed as 12.5 × 10^1.
            byte[] nr3 = Encoding.ASCII.GetBytes("\x0003" + "12.5E1");
            byte[] data = new byte[nr3.Length + 2];
            data[0] = 0x09;
            data[1] = (byte)nr3.Length;
            nr3.CopyTo(data, 2);
            Assert.Equal(125.0, Decode<Asn1Real>(data).mValue);
        }

        [Fact]
        public void EncodeBuffer_FillsFromTheBack_LongLengthsAndHighTagNumbers()
        {
            // Starts with only 16 bytes of room, so encoding 304 bytes forces the buffer to grow
            // while it still fills from the back.
            var buffer = new Asn1BerEncodeBuffer(16);
            int len = new Asn1OctetString(new byte[300]).Encode(buffer, true);
            Assert.Equal(304, len);
            // The outer tag goes in after the content, in front of it. Tag number 40 is above 30,
            // so it takes the high-tag form BF 28. The length 304 (0x130) takes the long form 82
            // 01 30.
            len += buffer.EncodeTagAndLength(Asn1Tag.CTXT, Asn1Tag.CONS, 40, len);
            byte[] msg = buffer.MsgCopy;
            // 26 characters cover the first 9 bytes: the outer tag and length, then the inner 04
            // 82 01 2C, where 300 is 0x12C.
            Assert.Equal("BF 28 82 01 30 04 82 01 2C", Hex(msg).Substring(0, 26));

            var decode = new Asn1BerDecodeBuffer(msg);
            Assert.True(decode.PeekTag().Equals(Asn1Tag.CTXT, Asn1Tag.CONS, 40));
            var tag = new Asn1Tag();
            Assert.Equal(304, decode.DecodeTagAndLength(tag));
            // DecodeTagAndLength leaves the position at the content, so Read(304) takes the whole
            // inner octet string element.
            Assert.Equal(300, Decode<Asn1OctetString>(decode.Read(304)).mValue.Length);
        }

        [Fact]
        public void OpenType_TakesBufferAndReadsWholeElements()
        {
            var buffer = new Asn1BerEncodeBuffer();
            new Asn1UTF8String("x").Encode(buffer, true);
            var open = new Asn1OpenType(buffer);
            // Building the open type takes over the buffer's contents and leaves the buffer empty,
            // so the buffer can be used again for the enclosing element.
            Assert.Equal(0, buffer.MsgLength);
            Assert.Equal("0C 01 78", Hex(open.mValue));

            // an indefinite-length element followed by another one
            byte[] data = { 0x30, 0x80, 0x02, 0x01, 0x05, 0x00, 0x00, 0x01, 0x01, 0xFF };
            var decode = new Asn1BerDecodeBuffer(data);
            var first = new Asn1OpenType();
            // Reads one whole element, including an indefinite length and its 00 00 end marker,
            // and leaves the position at the next element.
            first.Decode(decode, true, 0);
            Assert.Equal("30 80 02 01 05 00 00", Hex(first.mValue));
            Assert.True(Decode<Asn1Boolean>(decode.Read(decode.Available)).mValue);
        }

        [Fact]
        public void DecodeContext_MatchesExplicitAndImplicitElements()
        {
            // SEQUENCE { INTEGER 1, [0] IMPLICIT INTEGER 2 }
            byte[] data = { 0x30, 0x06, 0x02, 0x01, 0x01, 0x80, 0x01, 0x02 };
            var buffer = new Asn1BerDecodeBuffer(data);
            var seq = new Asn1Integer();
            // Any Asn1Type can call MatchTag. It consumes the SEQUENCE tag and length and returns
            // the content length, 6.
            int len = seq.MatchTag(buffer, Asn1Tag.SEQUENCE);
            // The context limits element matching to those 6 content bytes.
            var context = new Asn1BerDecodeContext(buffer, len);
            var elemLen = new IntHolder();

            // The next element is a universal INTEGER, so a [0] match fails and nothing is
            // consumed.
            Assert.False(context.MatchElemTag(Asn1Tag.CTXT, Asn1Tag.PRIM, 0, elemLen, true));
            // With false, a match leaves the tag in place, so the full 3-byte TLV can still be
            // read.
            Assert.True(context.MatchElemTag(Asn1Tag.UNIV, Asn1Tag.PRIM, 2, elemLen, false));
            Assert.Equal(1, Decode<Asn1Integer>(buffer.Read(3)).mValue);
            // With true, a match consumes the tag and length and puts the content length into
            // elemLen, so the element is decoded implicitly on the next line.
            Assert.True(context.MatchElemTag(Asn1Tag.CTXT, Asn1Tag.PRIM, 0, elemLen, true));
            var second = new Asn1Integer();
            second.Decode(buffer, false, elemLen.mValue);
            Assert.Equal(2, second.mValue);
            // All 6 bytes of the sequence content are consumed, so the context reports that it has
            // run out.
            Assert.True(context.Expired());
        }

        [Fact]
        public void Decode_Errors()
        {
            // In order: the tag is BOOLEAN where INTEGER is wanted, the length of 5 is more than
            // the 1 byte present, the length octet is missing, and a BOOLEAN has length 2.
            Assert.Throws<Asn1TagMatchFailedException>(() => Decode<Asn1Integer>(new byte[] { 0x01, 0x01, 0xFF }));
            Assert.Throws<Asn1InvalidLengthException>(() => Decode<Asn1Integer>(new byte[] { 0x02, 0x05, 0x01 }));
            Assert.Throws<Asn1EndOfBufferException>(() => Decode<Asn1Integer>(new byte[] { 0x02 }));
            Assert.Throws<Asn1InvalidLengthException>(() => Decode<Asn1Boolean>(new byte[] { 0x01, 0x02, 0x00, 0x00 }));
        }

        [Fact]
        public void BerOutputStream_WritesPrintableString()
        {
            var stream = new MemoryStream();
            new Asn1PrintableString("Hi").Encode(new Asn1BerOutputStream(stream), true);
            Assert.Equal("13 02 48 69", Hex(stream.ToArray()));
        }
    }

    public class PerTests
    {
        [Theory]
        [InlineData(3, -1, 32)]
        [InlineData(3, 2, 29)]
        public void GetMsgBitCnt(int byteCount, int bitOffset, int bits)
        {
            // Both cases fit byteCount × 8 + 7 − bitOffset: 24 + 8 = 32 and 24 + 5 = 29.
            Assert.Equal(bits, Asn1PerUtil.GetMsgBitCnt(byteCount, bitOffset));
        }

        [Fact]
        public void TraceHandler_PrintsCapturedBitFields()
        {
            var message = new MemoryStream();
            var outs = new Asn1PerOutputStream(message);
            // The handler records each field passed to EncodeBits, with its name, bit offset,
            // width and bits, once Enable is called.
            var trace = new Asn1PerOutputStreamTraceHandler(outs);
            trace.Enable();

            outs.EncodeBits(1, 1, "extension");
            outs.EncodeBits(5, 3, "choice");
            outs.EncodeBits(0xABC, 12, "value");
            outs.EncodeBits(3, 4, "tail");
            // Flush pads the last byte with zeros: 1 | 101 | 101010111100 | 0011 plus four zero
            // bits gives DA BC 30.
            outs.Flush();

            Assert.Equal(new byte[] { 0xDA, 0xBC, 0x30 }, message.ToArray());

            var text = new MemoryStream();
            var writer = new StreamWriter(text);
            trace.Print(writer, "msg");
            string[] lines = Encoding.UTF8.GetString(text.ToArray()).Trim().Split('\n');
            Assert.Equal("msg (24 bits)", lines[0].Trim());
            // Each trace line holds the name, the starting bit offset, the width and the bits; the
            // offsets 0, 1, 4 and 16 add up the widths before each field.
            Assert.Equal(new[] { "extension", "0", "1", "1" }, lines[1].Split((char[])null, StringSplitOptions.RemoveEmptyEntries));
            Assert.Equal(new[] { "choice", "1", "3", "101" }, lines[2].Split((char[])null, StringSplitOptions.RemoveEmptyEntries));
            Assert.Equal(new[] { "value", "4", "12", "101010111100" }, lines[3].Split((char[])null, StringSplitOptions.RemoveEmptyEntries));
            Assert.Equal(new[] { "tail", "16", "4", "0011" }, lines[4].Split((char[])null, StringSplitOptions.RemoveEmptyEntries));

            // After ResetTrace, Print writes only the header line.
            trace.ResetTrace();
            var empty = new MemoryStream();
            writer = new StreamWriter(empty);
            trace.Print(writer, "msg");
            Assert.Single(Encoding.UTF8.GetString(empty.ToArray()).Trim().Split('\n'));
        }
    }
}
