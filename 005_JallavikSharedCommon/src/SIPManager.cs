using System;
using System.Text.RegularExpressions;

namespace Jallavik.Shared.Common
{
    public static class SIPManager
    {
        public static string GetSIPAddressFromString(string sSipAddress)
        {
            // empty string is no sipuri
            if (String.IsNullOrWhiteSpace(sSipAddress))
            {
                return string.Empty;
            }
            // Check for SIPURI - if result is false exit
            if (!IsSIPAddress(sSipAddress.Trim()))
            {
                return string.Empty;
            }
            // we want to have all lowercase
            var sSIPAddress = sSipAddress.Trim().ToLower();
            // Check if thr string contains a protocol - if not prepend it.
            if (sSIPAddress.IndexOf("sip:", StringComparison.InvariantCultureIgnoreCase) < 0 && 
                sSIPAddress.IndexOf("sips:", StringComparison.InvariantCultureIgnoreCase) < 0 && 
                sSIPAddress.IndexOf("xmpp:", StringComparison.InvariantCultureIgnoreCase) < 0)
            {
                sSIPAddress = "sip:" + sSIPAddress;
            }
            // return sip uri
            return sSIPAddress;
        }

        public static bool IsSIPAddress(String str)
        {

            switch (CheckSIPUri(str))
            {
                case E_CHECK_SIPURI_RESULT.NO_PROTOCOL:
                    return true;
                case E_CHECK_SIPURI_RESULT.COMPLETE:
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Checks if the given uri is a sipuri and contains a protocol.
        /// </summary>
        /// <param name="sSIPAddress"></param>
        /// <returns></returns>
        internal static E_CHECK_SIPURI_RESULT CheckSIPUri(string sSIPAddress)
        {
            if (String.IsNullOrWhiteSpace(sSIPAddress))
            {
                return E_CHECK_SIPURI_RESULT.NO_URI;
            }

            Regex regex = new Regex(@"^[A-Za-z0-9-\/_.!~*'()&=+$,;:?@]+$");

            if (regex.IsMatch(sSIPAddress))
            {
                // teste ob ein @ enthalten ist
                if (sSIPAddress.IndexOf("@") == -1)
                {
                    return E_CHECK_SIPURI_RESULT.NO_URI;
                }
                // teste ob sip:" Protokoll enthalten ist
                if (sSIPAddress.IndexOf("sip:") != 0 && sSIPAddress.IndexOf("sips:") != 0)
                {
                    return E_CHECK_SIPURI_RESULT.NO_PROTOCOL;
                }

                return E_CHECK_SIPURI_RESULT.COMPLETE;
            }

            return E_CHECK_SIPURI_RESULT.NO_URI;
        }
    }
}
