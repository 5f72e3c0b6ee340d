#region DEPENDENCIES ==============================================================================================

#region SYSTEM NAMESPACES
using System;
using System.Linq;
using System.Text;
using System.Security.Cryptography;
#endregion // SYSTEM NAMESPACES

#endregion // DEPENDENCIES

namespace Jallavik.Shared.Common 
{
#region CLASStringManipulation

#region PURPOSE
	/// <summary>
	/// Helper class for string objects.
	/// </summary>
	/// <remarks>
	/// Use this class's extension methods for quick string manipulations e.g. MD5 encoding.
	/// </remarks>
#endregion // PURPOSE
	public static class StringManipulation
	{
        /// <summary>
        /// Base64-Encodes a string.
        /// Uses UTF-8 by default as the encoding base64Encoding parameter if not overwritten by the caller
        /// </summary>
        /// <param name="str">The String to Encode</param>
        /// <param name="base64Encoding">The encoding used to interpret the string (Defaults to UTF-8)</param>
        /// <returns>The Base-64 encoded result</returns>
        public static string EncodeToBase64(this string str, Encoding base64Encoding = null)
        {
            // Null and empty input both return an empty string, so this never throws on null.
            if (String.IsNullOrEmpty(str))
                return String.Empty;

			// The same encoding must be passed to DecodeFromBase64, or non-ASCII text will not
			// round-trip.
			if (base64Encoding == null)
				base64Encoding = Encoding.UTF8;

            byte[] bufferEncode = base64Encoding.GetBytes(str);
            string strBase64Enconde = Convert.ToBase64String(bufferEncode);
            return strBase64Enconde;
        }

        /// <summary>
        /// Base64-Decodes a string
        /// </summary>
        /// <param name="str">The Base64-Encoded string</param>
        /// <param name="base64Encoding">The encoding used to interpret the text (Defaults to UTF8)</param>
        /// <returns>The decoded text</returns>
        public static string DecodeFromBase64(this string str, Encoding base64Encoding = null)
        {
            if (String.IsNullOrEmpty(str))
                return String.Empty;
            
            // Invalid Base64 input throws FormatException here, before any encoding is chosen.
            byte[] bufferDecode = Convert.FromBase64String(str);

			if (base64Encoding == null)
				base64Encoding = Encoding.UTF8;

            string strComplete = base64Encoding.GetString(bufferDecode);
            return strComplete;
        }

		/// <summary>
		/// Convert a string to an ASCII encoded byte array
		/// </summary>
		public static byte[] ToByteArray(this string str)
		{
			// Null or empty input gives a zero-length array. Characters outside ASCII are encoded
			// as '?', so this conversion loses data for such text.
			if (String.IsNullOrEmpty(str))
				return new byte[0];

			ASCIIEncoding ASCII = new ASCIIEncoding();
			return ASCII.GetBytes(str);
		}

		/// <summary>
		/// Converts the byte array to a Ascii encoded 
		/// string
		/// </summary>
		/// <param name="arr">Input byte Array</param>
		public static string ToASCIIEncodedString(this byte[] arr)
		{
			// Bytes above 127 decode as '?'.
			ASCIIEncoding ASCII = new ASCIIEncoding();
			return ASCII.GetString(arr);
		}

        /// <summary>
        /// Computes a MD5 Hash
        /// </summary>
        /// <param name="val">The string to compute the hash for</param>
        /// <returns>The MD5 computed Hash</returns>
        public static string ToMD5Hash(this string val)
        {
			// There is no null check, so a null string throws. The result is 32 lowercase hex
			// digits; for example, bytes 0A 1B become "0a1b" once the dashes are removed.
			UTF8Encoding encoding = new UTF8Encoding();
			byte[] buffer = encoding.GetBytes(val);

			MD5 md5 = new MD5CryptoServiceProvider();
			Byte[] retval = md5.ComputeHash(buffer);
			return BitConverter.ToString(retval).Replace("-", "").ToLower();
        }

        /// <summary>
        /// Computes a MD5 Hash
        /// </summary>
        /// <param name="val">The byte buffer to compute the hash for</param>
        /// <returns>The MD5 computed Hash</returns>
        public static string ToMD5Hash(this byte[] val)
        {
			MD5 md5 = new MD5CryptoServiceProvider();
			Byte[] retval = md5.ComputeHash(val);
			return BitConverter.ToString(retval).Replace("-", "").ToLower();
        }

		/// <summary>
		/// Compute MD5 hash of the given input string
		/// </summary>
		public static string ToMD5HashBinHex(this string val)
		{
			// With ASCII, non-ASCII characters hash as '?', so for such input this result differs
			// from ToMD5Hash, which uses UTF-8. For plain ASCII text both methods return the same
			// string.
			Encoding encoding = new ASCIIEncoding();
			byte[] bytes = new MD5CryptoServiceProvider().ComputeHash(encoding.GetBytes(val));

			// https://msdn.microsoft.com/en-us/library/system.security.cryptography.md5cryptoserviceprovider(v=vs.110).aspx
			// Create a new Stringbuilder to collect the bytes and create a string.
			StringBuilder sb = new StringBuilder();

			// 16 is the MD5 digest length in bytes. "x02" writes two lowercase hex digits per
			// byte, which gives 32 characters.
			for (int i = 0; i < 16; i++)
			{
				// Loop through each byte of the hashed data and format each one as a hexadecimal string.
				sb.Append(bytes[i].ToString("x02"));
			}

			return sb.ToString();
		}

        /// <summary>
        /// Compute SHA1 hash of the given input string
        /// </summary>
        /// <param name="val">The value to hash</param>
        /// <param name="encoding">The encoding used to convert the Text into bytes (if not specified Encoding.UTF8 is used)</param>
        /// <returns>The SHA1 Hash</returns>
        public static string ToSHA1Hash(this string val, Encoding encoding = null)
        {
            // UTF8Encoding.GetBytes emits no byte order mark, so only the text itself is hashed.
            if (encoding == null)
                encoding = new UTF8Encoding(); 
            
            byte[] buffer = encoding.GetBytes(val);
            return ToSHA1Hash(buffer); 
        }

        /// <summary>
        /// Compute SHA1 hash of the given input string
        /// </summary>
        /// <param name="val">The value to hash</param>
        /// <returns>The SHA1 Hash</returns>
        public static string ToSHA1Hash(this byte[] val)
        {
            // A SHA1 digest is 20 bytes, so the result is 40 lowercase hex characters.
            SHA1 Sha1 = new SHA1CryptoServiceProvider();
            Byte[] retval = Sha1.ComputeHash(val);
            return BitConverter.ToString(retval).Replace("-", "").ToLower();
        }

		/// <summary>
		/// Compute SHA1 hash of the given input string
		/// </summary>
		public static string ToSHA1HashBinHex(this string val, Encoding encoding = null)
		{
            // The default here is ASCII, not the UTF-8 used by ToSHA1Hash, so non-ASCII input
            // hashes differently between the two methods.
            if (encoding == null)
                encoding = new ASCIIEncoding();  

			byte[] bytes = new SHA1CryptoServiceProvider().ComputeHash(encoding.GetBytes(val));

			// https://msdn.microsoft.com/en-us/library/system.security.cryptography.md5cryptoserviceprovider(v=vs.110).aspx
			// Create a new Stringbuilder to collect the bytes and create a string.
			StringBuilder sb = new StringBuilder();

			for (int i = 0; i < bytes.Length; i++)
			{
				// Loop through each byte of the hashed data and format each one as a hexadecimal string.
				sb.Append(bytes[i].ToString("x02"));
			}

			return sb.ToString();
		}


		/// <summary>
		/// Returns all letters of the input string in uppercase, after calling the trim function
		/// </summary>
		/// <param name="s">The input string to modify</param>
		/// <returns>the modified string</returns>
		public static string ToUpperTrimmedString(this object s, bool bReturnNullIfEmpty = false)
		{
			// Only null honours bReturnNullIfEmpty; a non-null empty or whitespace value still
			// returns an empty string. ToUpper uses the current culture.
			if (s == null)
				return (bReturnNullIfEmpty) ? null : string.Empty;
			else
				return s.ToString().Trim().ToUpper();
		}

		/// <summary>
		/// Returns all letters of the input string in lowercase, after calling the trim function
		/// </summary>
		/// <param name="s">The input string to modify</param>
		/// <returns>the modified string</returns>
		public static string ToLowerTrimmedString(this object s, bool bReturnNullIfEmpty = false)
		{
			if (s == null)
				return (bReturnNullIfEmpty) ? null : string.Empty;
			else
				return s.ToString().Trim().ToLower();
		}

        /// <summary>
        /// Reverses a string
        /// </summary>
        /// <param name="s">The string</param>
        public static string Reverse(this string s)
        {
            // Null and whitespace input are returned unchanged. Reversal works on UTF-16 code
            // units, so surrogate pairs are split apart.
            if (string.IsNullOrWhiteSpace(s))
                return s;

            char[] charArray = s.ToCharArray();
            Array.Reverse(charArray);
            return new string(charArray);
        }

		/// <summary>
		/// transforms a string with ROT13 which is a Caesar Cipher
		/// </summary>
		/// <param name="value">The string</param>
		public static string TransformROT13(this string value)
		{
			// A null value throws here.
			char[] messageAsCharArray = value.ToCharArray();

			for (int i = 0; i < messageAsCharArray.Length; i++)
			{
				// Get the character value as an integer so we can do some larger then 
				// and less then checks against it 
				int charValue = messageAsCharArray[i];

				// Only ASCII letters change; 'n' (110) and above move back 13 ('n' becomes 'a'),
				// the rest move forward ('a' becomes 'n'). Applying the method twice restores the
				// input.
				if (charValue >= 97 && charValue <= 122) // character is a LOWERCASE letter 
				{
					if (charValue > 109)
						charValue -= 13;
					else charValue += 13;
				}
				else if (charValue >= 65 && charValue <= 90) // character is an UPPERCASE letter 
				{
					if (charValue > 77)
						charValue -= 13;
					else charValue += 13;
				}

				// Set the modifed char 
				messageAsCharArray[i] = (char)charValue;
			}
			// convert back to a string and return 
			return new string(messageAsCharArray);
		}

		/// <summary>
		/// Checks a string to be a valid email
		/// </summary>
		/// <param name="value">The email to be checked</param>
		/// <returns>true if the string is an emailaddress and false if it is not an emailaddress</returns>
		public static bool IsEMailAddress(this string value)
		{
			// This is only a shape check: no comma and exactly one '@'. So "a@b" and even "@"
			// pass.
			if (value.Contains(","))
				return false;

			if (!value.Contains("@"))
				return false;
			if (value.IndexOf("@") != value.LastIndexOf("@"))
				return false;

			return true;
		}
		
        
        /// <summary>
        /// Checks the phonenumber is dialable.
        /// </summary>
        /// <param name="value">The phonenumber.</param>
        public static bool IsDialablePhonenumber(this string value)
        {
            // A null value throws here. Text from the first '^' onward is ignored only when '^' is
            // not the first character: "123^45" checks "123", while "^12" keeps the caret and
            // fails.
            string copy = string.Copy(value).Trim();
            int keyPadUntilIndex = copy.IndexOf("^");
            if (keyPadUntilIndex > 0)
            {
                copy = copy.Substring(0,keyPadUntilIndex);
            }
            
            bool bHasPlus = false;
            bool bHasMinus = false;
            bool bHasWhitespace = false;
            bool bHasHash = false;
            bool bHasNumbers = false;
            bool bHasCBracket = false;
            bool bHasCBracket2 = false;
            bool bHasSlash = false;
            bool bHasPeriod = false;


            bool bIsDialable = true;

            // An invalid character clears bIsDialable, but the loop keeps going and the flag is
            // never set back to true.
            foreach (char c in copy)
            {
                switch (c)
                {
                    case '0':  
                    case '1': 
                    case '2': 
                    case '3': 
                    case '4':
                    case '5': 
                    case '6': 
                    case '7': 
                    case '8': 
                    case '9':
                        bHasNumbers = true;
                        // Resetting after a digit allows single periods between digit groups:
                        // "1.2.3" passes, "1..2" and ".1" fail.
                        bHasPeriod = false;
                        break;
                    case '#':
                    case '*':
                        bHasHash = true;
                        break;
                    case '!':
                        bHasWhitespace = true;
                        break;
                    case '/':
                    case '\\':
                        bHasSlash = true;
                        break;
                    case '+':
                        // '+' is accepted once and only before the first digit: "+49 1" passes,
                        // "1+2" and "++1" fail.
                        if (bHasNumbers)
                        {
                            bIsDialable = false;
                            break;
                        }
                        if (bHasPlus)
                        {
                            bIsDialable = false;
                            break;
                        }
                        bHasPlus = true;
                        break;
                    case '-':
                    // Soft hyphen, the dash variants, the minus sign and the combining strokes are
                    // all treated like '-'.
                    case '\u00AD':
                    case '\u2012':
                    case '\u2013':
                    case '\u2014':
                    case '\u2015':
                    case '\u2212':
                    case '\u0335':
                    case '\u0336':
                        bHasMinus = true;
                        break;
                    case '.':
                        if (!bHasNumbers)
                        {
                            bIsDialable = false;
                            break;
                        }
                        if (bHasPeriod)
                        {
                            bIsDialable = false;
                            break; 
                        }
                        bHasPeriod = true; 
                        break;
                    // At most one opening and one closing bracket are allowed, and the closing one
                    // must come after an opening one. '(' and '[' count as the same kind, so "(1]"
                    // passes and a lone "(1" passes too.
                    case '(':
                    case '[':
                        if (bHasCBracket)
                        {
                            bIsDialable = false;
                            break;
                        }
                        bHasCBracket = true;
                        break;
                    case ')':
                    case ']':
                        if (!bHasCBracket)
                        {
                            bIsDialable = false;
                            break;
                        }
                        if (bHasCBracket2)
                        {
                            bIsDialable = false;
                            break;
                        }
                        bHasCBracket2 = true;
                        break;
                    // Spaces, apostrophes and underscores are separators and are ignored.
                    case ' ':
                    case '\'':
                    case '_':
                        break;
                    default:
                        bIsDialable = false;
                        break;
                }
                
            }

            
            
            if (bHasCBracket && !bHasNumbers)
            {
                return false;
            }
            if (bHasHash && !bHasNumbers)
            {
                return false;
            }
            if (bHasWhitespace && !bHasNumbers)
            {
                return false;
            }
            if (bHasSlash && !bHasNumbers)
            {
                return false;
            }
            if (bHasMinus && !bHasNumbers)
            {
                return false;
            }
            // Input with no digit is always rejected, for example "+" or "()".
            if (!bHasNumbers)
            {
                return false;
            }
            
            return bIsDialable;

            
        }
	}
#endregion // CLASStringManipulation
}
