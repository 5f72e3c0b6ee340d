namespace UCServerConnector
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Linq;
    using System.Reflection;
    using System.Security.Cryptography;
    using System.Text;
    using Com.Garlabex.Asn1.Runtime;
    using ENetASNLibV4;

    /// <summary>
    /// Helpers of the connector: the ASN.1 string conversions (those of ENetCLRLib.Common, under
    /// the name the files of this library use), list conversions, presence state parts,
    /// encryption of the log-on secrets and the time-out settings.
    /// </summary>
    public static class Common
    {
        /// <summary>Seconds a ROSE request waits for its answer.</summary>
        public static int Asn1ROSEprotocolInvokeTimeoutSec = 60;
        /// <summary>Writes every ROSE message to the ROSE log when set.</summary>
        public static bool Asn1ROSEoutLoggingActivated = false;
        /// <summary>Seconds an event session and a cached search live without being used.</summary>
        public static int iDefaultClientEventSessionTimeoutSec = 300;
        /// <summary>Seconds a client lock is waited for.</summary>
        public static int iDefaultLockTimeoutSec = 30;

        public static string Asn1ToString(this Asn1UTF8String utf8String)
        {
            return ENetCLRLib.Common.Asn1ToString(utf8String);
        }

        public static Asn1UTF8String EnsureAsn1String(string sString)
        {
            return ENetCLRLib.Common.EnsureAsn1String(sString);
        }

        public static DateTime FromOADate(double value)
        {
            return ENetCLRLib.Common.FromOADate(value);
        }

        internal static UTF8StringList StringListToASN1(List<string> list)
        {
            return new UTF8StringList((list ?? new List<string>()).Select(s => EnsureAsn1String(s)).ToArray());
        }

        internal static List<string> Asn1StringListToArray(UTF8StringList list)
        {
            if (list == null || list.elements == null) return new List<string>();
            return list.elements.Select(s => Asn1ToString(s)).ToList();
        }

        /// <summary>Splits a list of IDs separated by ';'; a single ID gives a list of one.</summary>
        internal static List<string> StringToList(string sValue)
        {
            return (sValue ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).ToList();
        }

        /// <summary>The primary state: the bits below the additional state bits (bit 24 on).</summary>
        public static E_CONTACT_STATE_PRIMARY GetContactPresenceState(long lPresenceState)
        {
            return (E_CONTACT_STATE_PRIMARY)(lPresenceState & 0x00FFFFFF);
        }

        public static E_CONTACT_STATES_ADDITIONAL GetContactPresenceStatesAdditional(long lPresenceState)
        {
            return (E_CONTACT_STATES_ADDITIONAL)(lPresenceState & 0xFF000000);
        }

        public static double ConvertToUnixTimestamp(DateTime date)
        {
            return Math.Floor((date - new DateTime(1970, 1, 1, 0, 0, 0, 0)).TotalSeconds);
        }

        /// <summary>"sip:user@domain" and "user@domain" give "user".</summary>
        internal static string GetUsernameFromSIPAdresss(string sSIPAddress)
        {
            if (string.IsNullOrEmpty(sSIPAddress)) return sSIPAddress;
            string s = sSIPAddress.StartsWith("sip:", StringComparison.OrdinalIgnoreCase) ? sSIPAddress.Substring(4) : sSIPAddress;
            int at = s.IndexOf('@');
            return at < 0 ? s : s.Substring(0, at);
        }

        /// <summary>
        /// Encrypts text with a key (AES-256, key and IV from the SHA-256 of the key) and returns it
        /// in Base64.
        /// </summary>
        internal static string EncryptString(string sText, string sKey)
        {
            byte[] hash;
            using (SHA256 sha = SHA256.Create())
            {
                hash = sha.ComputeHash(Encoding.UTF8.GetBytes(sKey ?? ""));
            }
            using (Aes aes = Aes.Create())
            {
                aes.Key = hash;
                aes.IV = hash.Take(16).ToArray();
                byte[] data = Encoding.UTF8.GetBytes(sText ?? "");
                using (ICryptoTransform enc = aes.CreateEncryptor())
                {
                    return Convert.ToBase64String(enc.TransformFinalBlock(data, 0, data.Length));
                }
            }
        }

        /// <summary>The file version of this library.</summary>
        internal static string GetAssemblyFileVersion()
        {
            return FileVersionInfo.GetVersionInfo(typeof(Common).Assembly.Location).FileVersion ?? "";
        }
    }

    /// <summary>Names and versions of the application that uses this library.</summary>
    internal static class JallavikVersionInformation
    {
        private static Assembly Application
        {
            get { return Assembly.GetEntryAssembly() ?? typeof(JallavikVersionInformation).Assembly; }
        }

        /// <summary>The GUID of the application assembly; without one, a GUID made from its name.</summary>
        internal static Guid GetAssemblyGUID()
        {
            var attribute = (System.Runtime.InteropServices.GuidAttribute)Attribute.GetCustomAttribute(Application, typeof(System.Runtime.InteropServices.GuidAttribute));
            if (attribute != null) return new Guid(attribute.Value);
            using (MD5 md5 = MD5.Create())
            {
                return new Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(Application.GetName().Name)));
            }
        }

        internal static string GetAssemblyFullQualifier()
        {
            return Application.GetName().Name;
        }

        internal static Version GetFileVersionInformation()
        {
            string location = Application.Location;
            FileVersionInfo info = string.IsNullOrEmpty(location) ? null : FileVersionInfo.GetVersionInfo(location);
            return info == null ? Application.GetName().Version : new Version(info.FileMajorPart, info.FileMinorPart, info.FileBuildPart, info.FilePrivatePart);
        }
    }
}
