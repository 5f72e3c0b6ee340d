/*
 * Static helpers shared by the library: conversion between .NET strings and Asn1UTF8String, a
 * guarded conversion from OLE Automation date values, and hex utilities. The hex utilities format
 * byte arrays as dumps and parse hex text back into bytes. The parser and the digit helpers share
 * the hexDigits table, where each character's index is its value.
 */
namespace ENetCLRLib
{
	using Com.Garlabex.Asn1.Runtime;
	using System;
	using System.Text;
	using NLog;

	public class Common
	{
		internal const int ROSELogIndentChars = 3;
		private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();

		/// <summary>
		/// Guarantee an UTF8 string. Just in case someone forgot this essential
		/// point. Also, this can be used to provide default strings where NULL
		/// is not acceptable.
		/// </summary>
		/// <param name="sString"></param>
		/// <returns></returns>
		public static Asn1UTF8String EnsureAsn1String(String sString)
		{
			// Unlike StringToAsn1, never returns null: a null input is mapped to a wrapper around
			// an empty string.
			if (null == sString)
			{
				return Common.StringToAsn1("");
			}
			else
			{
				return Common.StringToAsn1(sString);
			}
		}


		/// <summary>
		/// Converts a UTF8 string to Dot.Net string. If the UTF8 string
		/// is null, null will be returned.
		/// </summary>
		/// <param name="utf8String"></param>
		/// <returns></returns>
		public static String Asn1ToString(Asn1UTF8String utf8String)
		{
			if (null == utf8String)
			{
				return null;
			}
			return (utf8String).mValue;
		}


		/// <summary>
		/// Converts a string to Asn1-UTF8 string. If sValue is null, null is
		/// returned.
		/// </summary>
		/// <param name="sValue"></param>
		/// <returns></returns>
		public static Asn1UTF8String StringToAsn1(String sValue)
		{
			if (null == sValue)
			{
				return null;
			}
			return new Asn1UTF8String(sValue);
		}


		/// <summary>
		/// if the value is of type Date, we got probably problems with timezone
		/// to get around the problem the value will be recalculated
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		public static System.DateTime FromOADate(double value)
		{
			try
			{
				// Values outside this open interval return MinValue without calling the library
				// conversion, and any exception inside also yields MinValue, so callers never see
				// a throw.
				if (value > -657435d && value < 2958466d)
				{
					// A converted value whose year is 1899, for example 0, is treated as no date
					// and gives MinValue.
					System.DateTime dateValue = System.DateTime.FromOADate(value);
					// wenn Datum nicht unbekannt, dann verwenden
					if (dateValue.Year != 1899)
						return dateValue;
				}
				return System.DateTime.MinValue;
			}
			catch (Exception exc)
			{
				if (m_Log.IsDebugEnabled)
				{
					m_Log.DebugException("Error while converting ASN1 Systemdate to DateTime " + value.ToString(), exc);
				}
				return System.DateTime.MinValue;
			}
		}

		#region HEX-helpers

		[Obsolete("wird nirgends verwendet? - oder doch??")]
		internal static String ByteArrayToHexStringClean(byte[] data)
		{
			// Builds only the safe-ASCII column, without hex, in lines of 256 characters. The
			// final partial line is padded with three spaces per missing character and prefixed
			// with a six-digit decimal offset of i*255.
			StringBuilder returnStr = new StringBuilder(data.Length * 5);
			StringBuilder returnLineStr = new StringBuilder(256);
			StringBuilder returnLineCharStr = new StringBuilder(255);
			int iCharCount = 0;
			int i = 0;
			int j = 0;
			foreach (byte b in data)
			{
				j++;
				returnLineCharStr.Append(ToSafeAscii((int)b));
				iCharCount++;
				if (iCharCount > 255)
				{
					i++;
					returnLineStr.Append("  ");
					returnLineStr.Append(returnLineCharStr.ToString());

					returnStr.Append(Environment.NewLine);
					returnStr.Append(returnLineStr.ToString());

					returnLineStr = new StringBuilder(65);
					returnLineCharStr.Remove(0, iCharCount);
					iCharCount = 0;
				}
			}
			if (iCharCount <= 255)
			{
				for (int iCC = iCharCount; iCC < 255; iCC++)
				{ returnLineStr.Append("   "); }
				returnLineStr.Append("  ");
				returnLineStr.Append(returnLineCharStr.ToString());
				returnStr.Append(Environment.NewLine);
				returnStr.Append(Convert.ToString(i * 255).PadLeft(6, '0') + ": ");
				returnStr.Append(returnLineStr.ToString());

			}
			return returnStr.ToString();
		}


		public static String ByteArrayToHexString(byte[] data)
		{
			// Produces a dump of 16 bytes per line: uppercase two-digit hex, two spaces, then the
			// ToSafeAscii characters, each line after a newline and a six-digit decimal offset.
			// Example with 20 bytes: a line starting 000000: with 16 hex pairs, then a line
			// starting 000016: with 4 pairs, 12 three-space fillers and 4 characters.
			StringBuilder returnStr = new StringBuilder(data.Length * 5);
			StringBuilder returnLineStr = new StringBuilder(65);
			StringBuilder returnLineCharStr = new StringBuilder(16);

			int iCharCount = 0;
			int i = 0;
			int j = 0;
			foreach (byte b in data)
			{
				j++;
				// For example byte 10 becomes a, is padded to 0a plus a trailing space, then
				// upper-cased to 0A.
				returnLineStr.Append(Convert.ToString(b, 16).PadLeft(2, '0').PadRight(3, ' ').ToUpper());
				returnLineCharStr.Append(ToSafeAscii((int)b));
				iCharCount++;
				if (iCharCount > 15)
				{
					i++;
					returnLineStr.Append("  ");
					returnLineStr.Append(returnLineCharStr.ToString());

					returnStr.Append(Environment.NewLine);
					// An offset is written only if more bytes follow, so the last full line gets
					// none when the data length is a multiple of 16.
					if (data.Length > j)
					{
						returnStr.Append(Convert.ToString((i - 1) * 16).PadLeft(6, '0') + ": ");
					}
					returnStr.Append(returnLineStr.ToString());

					returnLineStr = new StringBuilder(65);

					returnLineCharStr.Remove(0, iCharCount);
					iCharCount = 0;
				}
			}
			// iCharCount is reset after each full line, so this block always runs and emits the
			// remaining bytes, or an empty padded line.
			if (iCharCount <= 16)
			{
				// leerzeichen auffüllen:
				for (int iCC = iCharCount; iCC < 16; iCC++)
				{ returnLineStr.Append("   "); }
				returnLineStr.Append("  ");
				returnLineStr.Append(returnLineCharStr.ToString());
				returnStr.Append(Environment.NewLine);
				returnStr.Append(Convert.ToString(i * 16).PadLeft(6, '0') + ": ");
				returnStr.Append(returnLineStr.ToString());
			}
			return returnStr.ToString();
		}


		public static char ToSafeAscii(int b)
		{
			// Printable ASCII from space to tilde is kept; every other value, including those
			// above 126, becomes a dot.
			if (b >= 32 && b <= 126)
			{
				return (char)b;
			}

			return '.';
		}


		public static byte[] ConvertHexStrToBytes(string hexStr)
		{
			// Spaces and line breaks are removed and letters upper-cased, so text like 0a 1F
			// parses to the bytes 0x0A and 0x1F.
			hexStr = hexStr.Replace(" ", "");
			hexStr = hexStr.Replace("\r", "");
			hexStr = hexStr.Replace("\n", "");
			hexStr = hexStr.ToUpper();

			// All validation happens before any byte is written, so bad input throws without
			// returning a partial array.
			if (hexStr.Length % 2 != 0)
				throw new Exception("Invalid Hex string: odd length.");

			for (int i = 0; i < hexStr.Length; i++)
				if (!IsValidHexDigits(hexStr[i]))
					throw new Exception("Invalid Hex string: included invalid character [" + hexStr[i] + "]");

			int byteLen = hexStr.Length / 2;
			byte[] byteBuf = new byte[byteLen];

			for (int i = 0; i < byteLen; i++)
			{
				int iHigh = GetHexDigitsVal(hexStr[i * 2]);
				int iLow = GetHexDigitsVal(hexStr[i * 2 + 1]);
				// The first digit of each pair is the high nibble: for 1F, 1 shifted left by 4 or
				// F gives 31.
				int num = (iHigh << 4) | iLow;
				byteBuf[i] = (byte)num;
			}

			return byteBuf;
		}


		public static bool IsValidHexDigits(char ch)
		{
			bool ret = false;

			for (int i = 0; i < hexDigits.Length; i++)
				if (hexDigits[i] == ch)
				{
					ret = true;
					break;
				}

			return ret;
		}


		public static byte GetHexDigitsVal(char ch)
		{
			// Returns 0 for a character not in the table, such as a lowercase letter;
			// ConvertHexStrToBytes upper-cases and validates before calling this.
			byte ret = 0;

			for (int i = 0; i < hexDigits.Length; i++)
				if (hexDigits[i] == ch)
				{
					ret = (byte)i;
					break;
				}

			return ret;
		}

		#endregion

		#region CONST and SEMI-CONST


		private static char[] hexDigits = { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9', 'A', 'B', 'C', 'D', 'E', 'F' };

		public const int AsnROSEProtocolTimeoutMilliSec = 60000;

		#endregion
	}
}
