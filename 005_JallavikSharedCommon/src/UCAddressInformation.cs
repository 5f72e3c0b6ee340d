#region DEPENDENCIES ==============================================================================================

#region SYSTEM NAMESPACES
using System;
using System.Linq;
using System.Net.Sockets;
using System.Text.RegularExpressions;
#endregion // SYSTEM NAMESPACES

#endregion // DEPENDENCIES

namespace Jallavik.Shared.Common
{
    /// <summary>
    /// Encapsulates the address format for uc cti
    /// </summary>
    public struct UCAddressInformation

    {
        /// <summary>
        /// This is a struct, so assignment copies it and changes made through a copy are not seen
        /// by the original.
        /// </summary>
        public string sIPAddress;
        public string sHostName;
        public int iPort;
        public string sPresenceDomain;
        public AddressFamily eAddressFamily;
        public bool bIsInStorage;

        public bool bIsValid;
        public bool bHasError;
        public string sLastError;


        public Guid GConnectionID;

        /// <summary>
        /// Initializes a new instance of the <see cref="UCAddressInformation"/> struct.
        /// </summary>
        /// <param name="sIPAddressIN">The ip address.</param>
        /// <param name="sPresenceDomainIN">The presence domain.</param>
        /// <param name="sHostNameIN">Name of the host.</param>
        /// <param name="iPortIN">The port.</param>
        /// <param name="eAddressFamilyIN">The address family.</param>
        public UCAddressInformation(string sIPAddressIN, string sPresenceDomainIN, string sHostNameIN, int iPortIN, AddressFamily eAddressFamilyIN)
        {
            // Every constructor creates a new GConnectionID, so even a copy gets its own ID.
            GConnectionID = Guid.NewGuid();
            bIsValid = false;
            bHasError = false;
            sLastError = string.Empty;
            bIsInStorage = false;

            sIPAddress = sIPAddressIN;
            eAddressFamily = eAddressFamilyIN;
            sHostName = sHostNameIN;
            iPort = iPortIN;
            sPresenceDomain = sPresenceDomainIN;
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="UCAddressInformation"/> struct.
        /// </summary>
        /// <param name="UCAddressInformationIN">The UC address information.</param>
        public UCAddressInformation(UCAddressInformation UCAddressInformationIN)
            : this(UCAddressInformationIN.sIPAddress, UCAddressInformationIN.sPresenceDomain, UCAddressInformationIN.sHostName, UCAddressInformationIN.iPort, UCAddressInformationIN.eAddressFamily)
        {
            // The copy keeps validity and error state but resets bIsInStorage and the ID.
            this.bIsInStorage = false;
            this.GConnectionID = Guid.NewGuid();
            this.sIPAddress = UCAddressInformationIN.sIPAddress;
            this.iPort = UCAddressInformationIN.iPort;
            this.eAddressFamily = UCAddressInformationIN.eAddressFamily;
            this.sPresenceDomain = UCAddressInformationIN.sPresenceDomain;
            this.sHostName = UCAddressInformationIN.sHostName;
            this.bIsValid = UCAddressInformationIN.bIsValid;
            this.bHasError = UCAddressInformationIN.bHasError;
            this.sLastError = UCAddressInformationIN.sLastError;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UCAddressInformation"/> struct.
        /// </summary>
        /// <param name="sHostNameIN">Name of the host.</param>
        /// <param name="iPortIN">The port.</param>
        public UCAddressInformation(string sHostNameIN, int iPortIN)
            : this(string.Empty, string.Empty, sHostNameIN, iPortIN, AddressFamily.Unknown)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UCAddressInformation"/> struct.
        /// </summary>
        /// <param name="sIPAddressIN">The ip address.</param>
        public UCAddressInformation(string sIPAddressIN)
            : this(sIPAddressIN, string.Empty, string.Empty, -1, AddressFamily.Unknown)
        {
        }

        /// <summary>
        /// Ucs the address information from string.
        /// </summary>
        /// <param name="sInput">The input.</param>
        public bool UCAddressInformationFromString(string sInput)
        {
            string sRegEx =
            string.Format("^(?<domain>({0})?)[:]+(?<hostname>({1})?)[:]+(?<port>({2})?)[:]+?(?<ipaddress>({3})?)[:]+(?<family>({4})?)$",
            "[a-zA-Z0-9][a-zA-Z0-9.\\-_]*"
            , "(\\[[a-zA-Z0-9\\%:][a-zA-Z0-9.\\%:\\-_]*\\])|([a-zA-Z0-9:][a-zA-Z0-9.:\\-_]*?)"
            , "[0-9]+"
            , "(\\[[a-zA-Z0-9\\%:][a-zA-Z0-9.\\%:\\-_]*\\])|([a-zA-Z0-9:][a-zA-Z0-9.:\\-_]*)"
            , "-?[0-9]*");

            Regex testRegex = new Regex(sRegEx, RegexOptions.IgnorePatternWhitespace);

            Match m = testRegex.Match(sInput);

            if (!m.Success)
                return false;

            // Fields change only after a successful match; on failure the struct is left
            // untouched.
            this.sHostName = m.Groups["hostname"].Value;
            this.sPresenceDomain = m.Groups["domain"].Value;
            this.sIPAddress = m.Groups["ipaddress"].Value;

            string strPort = m.Groups["port"].Value;

            // An empty or overflowing port falls back to 7222.
            if (!int.TryParse(strPort, out this.iPort))
                this.iPort = 7222;

            int iFamily;
            // An empty family gives Unknown. A numeric value is cast without checking that it is a
            // defined AddressFamily.
            if (int.TryParse(m.Groups["family"].Value, out iFamily))
                this.eAddressFamily = (AddressFamily)iFamily;
            else
                this.eAddressFamily = AddressFamily.Unknown;

            this.bIsValid = true;
            this.bIsInStorage = false;

            return true;
        }

        /// <summary>
        /// Returns this object as a string.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String"/> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            // Writes the same colon order that UCAddressInformationFromString parses, with all
            // spaces removed.
            string sResultLine = string.Format("{0}:{1}:{2}:{3}:{4}",
                sPresenceDomain, sHostName, this.iPort, this.sIPAddress, ((int)eAddressFamily).ToString()).Trim().Replace(" ", "");

            return sResultLine;
        }

        /// <summary>
        /// Returns a string representation of the object for log output. 
        /// </summary>
        /// <returns>A string representation of the object for log output.</returns>
        public string GetInfoForLog()
        {
            string result = string.Format("Name: [{0}] - IP/Port: [{1}:{2}] - PresenceDomain: [{3}]", this.sHostName, this.sIPAddress, this.iPort, this.sPresenceDomain);
            return result;
        }
    }

}
