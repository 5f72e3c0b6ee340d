namespace Com.Garlabex.Asn1.Runtime {
 
    /// <summary>PER message coding utility methods.
    /// </summary>
    public class Asn1PerUtil {
		
        /// <summary>Calculates the number of bits in the message.
        /// </summary>
        /// <param name="byteCount">encoded byte count.
        /// </param>
        /// <param name="bitOffset">"spare" bit offset from previous encoded octet.
        /// </param>
        /// <returns>number of encoded bits in message.
        /// </returns>
        public static int GetMsgBitCnt(int byteCount, int bitOffset)
        {
            // A negative offset counts the current octet as fully used, e.g. 3 bytes give 32 bits.
            if (bitOffset < 0)
                return ((byteCount+1) * 8);
            else {
                // Bits still unused in the last octet, e.g. 3 bytes with offset 2 give 24 + 5 =
                // 29.
                int numSpareBits = (7 - bitOffset);
                return ((byteCount * 8) + numSpareBits);
            }
        } // GetMsgBitCnt()

    }

} // Com.Garlabex.Asn1.Runtime
