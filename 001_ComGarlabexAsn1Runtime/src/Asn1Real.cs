/*
 * Converts REAL values between a double and BER contents octets. Encoding writes each special
 * value as one octet and positive zero as empty contents. Every other number is written in a
 * base-2 binary form whose mantissa is odd. Decoding also accepts bases 8 and 16 and decimal text.
 */
namespace Com.Garlabex.Asn1.Runtime {
    using System;
    using System.Globalization;
    using System.Text;

    /// <summary>
    /// REAL. Encoded in the binary form (base 2); decoded from the binary forms (base 2, 8, 16)
    /// and the decimal forms (ISO 6093 NR1 to NR3).
    /// </summary>
    [Serializable()]
    public class Asn1Real : Asn1Type {
        public static readonly Asn1Tag _TAG = new Asn1Tag(Asn1Tag.UNIV, Asn1Tag.PRIM, 9);

        public double mValue;

        public Asn1Real() {}

        public Asn1Real(double value) {
            mValue = value;
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength) {
            int len = ContentLength(buffer, explicitTagging, implicitLength, _TAG);
            if (len == 0) {
                mValue = 0.0;
                return;
            }
            byte[] data = buffer.Read(len);
            int first = data[0];
            if ((first & 0x80) != 0) {
                // Bits 5-4 of the first octet give the exponent bits per step: 0 gives 1 (base 2),
                // 1 gives 3 (base 8), higher values give 4. Bits 3-2 are a scale F applied as 2^F.
                // Bits 1-0 hold the exponent length minus one, where 3 means the next octet holds
                // the length.
                int baseBits = ((first >> 4) & 0x03) == 0 ? 1 : ((first >> 4) & 0x03) == 1 ? 3 : 4;
                int scale = (first >> 2) & 0x03;
                int expLen = (first & 0x03) + 1;
                int pos = 1;
                if (expLen == 4)
                    expLen = data[pos++];
                if (pos + expLen > len)
                    throw new Asn1InvalidLengthException("Real exponent exceeds contents");
                // The exponent is two's complement, with its first octet sign-extended. Example:
                // contents 80 FF 03 give exponent -1 and mantissa 3, so the value is 1.5.
                long exponent = (sbyte)data[pos];
                for (int i = 1; i < expLen; i++)
                    exponent = (exponent << 8) | data[pos + i];
                pos += expLen;
                double mantissa = 0;
                for (; pos < len; pos++)
                    mantissa = mantissa * 256 + data[pos];
                double value = mantissa * Math.Pow(2, scale) * Math.Pow(2, exponent * baseBits);
                mValue = (first & 0x40) != 0 ? -value : value;
            }
            else if ((first & 0x40) != 0) {
                switch (first) {
                    case 0x40: mValue = double.PositiveInfinity; break;
                    case 0x41: mValue = double.NegativeInfinity; break;
                    case 0x42: mValue = double.NaN; break;
                    case 0x43: mValue = -0.0; break;
                    default: throw new Asn1Exception("Invalid special real value " + first);
                }
            }
            else {
                // In the decimal forms the octets after the first are ASCII text. Commas become
                // points and the text is parsed with the invariant culture, so "1,5" reads as 1.5;
                // unparsable text throws from double.Parse.
                string text = Encoding.ASCII.GetString(data, 1, len - 1).Trim().Replace(',', '.');
                mValue = double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture);
            }
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            int len;
            double value = mValue;
            if (double.IsPositiveInfinity(value)) {
                buffer.Copy((byte)0x40);
                len = 1;
            }
            else if (double.IsNegativeInfinity(value)) {
                buffer.Copy((byte)0x41);
                len = 1;
            }
            else if (double.IsNaN(value)) {
                buffer.Copy((byte)0x42);
                len = 1;
            }
            else if (value == 0.0) {
                // -0.0 compares equal to 0.0, so the sign bit tells them apart.
                if (BitConverter.DoubleToInt64Bits(value) < 0) {
                    buffer.Copy((byte)0x43);
                    len = 1;
                }
                else
                    len = 0;
            }
            else {
                long bits = BitConverter.DoubleToInt64Bits(value);
                bool negative = bits < 0;
                int exponent = (int)((bits >> 52) & 0x7FF);
                long mantissa = bits & 0xFFFFFFFFFFFFFL;
                // Splits the value into its IEEE 754 fields, so that value = mantissa *
                // 2^(exponent - 1075), where 1075 is the bias 1023 plus the 52 fraction bits. A
                // normal number gets the hidden bit 52; a subnormal uses exponent 1 without it.
                if (exponent == 0)
                    exponent = 1;          // subnormal
                else
                    mantissa |= 1L << 52;
                exponent -= 1075;
                // Trailing zero bits move into the exponent until the mantissa is odd; the loop
                // ends because the value is not zero. For 1.5, the mantissa 3·2^51 with exponent
                // -52 becomes 3 with exponent -1.
                while ((mantissa & 1) == 0) {
                    mantissa >>= 1;
                    exponent++;
                }
                len = 0;
                while (mantissa != 0) {
                    // The mantissa goes in first, lowest octet first, so that the exponent and
                    // then the first octet land in front of it.
                    buffer.Copy((byte)(mantissa & 0xFF));
                    mantissa >>= 8;
                    len++;
                }
                int expLen = Asn1Integer.EncodeValue(buffer, exponent);
                len += expLen;
                // The exponent here stays within two octets, so expLen - 1 fits in the low two
                // bits; 0x40 marks a negative value.
                buffer.Copy((byte)(0x80 | (negative ? 0x40 : 0) | (expLen - 1)));
                len++;
            }
            return AddTag(buffer, explicitTagging, _TAG, len);
        }

        public override bool Equals(object obj) {
            Asn1Real other = obj as Asn1Real;
            return other != null && other.mValue.Equals(mValue);
        }

        public override int GetHashCode() {
            return mValue.GetHashCode();
        }

        public override string ToString() {
            return mValue.ToString(CultureInfo.InvariantCulture);
        }
    }
}
