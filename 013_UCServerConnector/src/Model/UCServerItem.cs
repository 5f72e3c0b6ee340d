using System;
using System.Linq;
using System.Text.RegularExpressions;
using Jallavik.Shared.Common;
using NLog;
using System.Net;

namespace UCServerConnector.Model
{
    ///<summary>Represents a uc server found by the initial uc server discovery.</summary>
    public class UCServerItem
    {
        /// <summary>
        /// Hostname of the uc server. This can be an IPaddress or a valid Hostname. This property always contains lower case.
        /// </summary>
        public string ServerName { get; private set; }

        /// <summary>
        /// Port of the uc server (normally 7222). 
        /// </summary>
        public int ServerPort { get; private set; }

        /// <summary>
        /// The Domain of users that the uc server serves. This property always contains lower case.
        /// </summary>
        public string PresenceDomain { get; private set; }

        /// <summary>
        /// Last accessed IP end point. Can be used to determine if UC server is currently running at a given IP address.
        /// </summary>
        public IPEndPoint LastAccessedIPEndPoint { get; private set; }

        /// <summary>
        /// Host patterns for the discovery string. Only the domain part uses sIPv4, and it admits
        /// names as well as addresses.
        /// </summary>
        internal const string sIPv4 = @"[a-zA-Z0-9][a-zA-Z0-9.\-_]*";
        internal const string sIPv6 = @"[a-zA-Z0-9:][a-zA-Z0-9.:\-_]*";
        /// <summary>
        /// A bracketed IPv6 literal may carry a zone index after '%'. An unbracketed name falls
        /// back to the looser sIPv6 form.
        /// </summary>
        internal const string sIPv6InBrackets = @"(\[[a-zA-Z0-9\%:][a-zA-Z0-9.\%:\-_]*\])" + "|(" + sIPv6 + ")";
        internal const string sPort = @"[0-9]+";

        /// <summary>
        /// Constructor based on a String.
        /// </summary>
        /// <param name="elementValue">AttbibuteValue of discovered UC server</param>
        public UCServerItem(string elementValue) : this()
        {
           // Parses "server:port:domain", and each part may be empty. Runs of colons are taken as
           // separators, so "host::dom" also matches.
           string sPattern = String.Format(@"^(?<servername>({0})?)[:]+(?<port>({1})?)[:]+(?<domain>({2})?)$", sIPv6InBrackets, sPort, sIPv4);
           Regex regAttribute = new Regex(sPattern, RegexOptions.IgnorePatternWhitespace);
           Match resultMatch = regAttribute.Match(elementValue);
            // If the string does not match, the item keeps the defaults from this(): a null name
            // and domain with port 7222.
            if ( ! resultMatch.Success) return;
            int port;
            string servername = resultMatch.Groups["servername"].Value;
            string serverport = resultMatch.Groups["port"].Value;
            // An empty or non-numeric port falls back to 7222. For example, "srv::example.com"
            // yields srv, 7222, example.com.
            if (!int.TryParse(serverport, out port)) 
            {
                port = Constants.UCServerDefaultPort;
            }
            string presenceDomain = resultMatch.Groups["domain"].Value; 
            InitializeData(servername, port, presenceDomain);
        }

        ///<summary>Resolves the IP address of the uc server based on a DNS lookup.</summary>
        public bool ResolveDns()
        {
            int iServerPort = Constants.UCServerDefaultPort;
            string sServerName = "";

            // Without a presence domain there is nothing to look up, so the current name and port
            // are kept.
            if (!string.IsNullOrEmpty( PresenceDomain))
            {
                // Resolve a valid SIP SRV record fpr the presence domain
                NetworkTools.GetSIPSrvRecordFromLocal(PresenceDomain, ref sServerName, ref iServerPort, null);
                // The name and port come from the SRV lookup. 7222 and an empty name are the
                // starting values handed in by ref.
                InitializeData(sServerName, iServerPort, PresenceDomain);
                return true;
            
            }

            return false;
        }

        /// <summary>
        /// Constructs an UCServerItem from the specified data. The data will be initialized values.
        /// </summary>
        /// <param name="presenceDomain">The Domain of users that the uc server serves.</param>
        /// <param name="name">Hostname of the uc server. This can be an IPaddress or a Hostname.</param>
        public UCServerItem(string name, string presenceDomain): this(name, Constants.UCServerDefaultPort, presenceDomain)
        {
            
        }

         /// <summary>
        /// Constructs an UCServerItem from the specified data. The data will be initialized values.
        /// </summary>
        /// <param name="presenceDomain">The Domain of users that the uc server serves.</param>
        /// <param name="name">Hostname of the uc server. This can be an IPaddress or a Hostname.</param>
        /// <param name="port">Port of the uc server.</param>
        public UCServerItem(string name, int port, string presenceDomain)
            : this()
        {
            InitializeData(name, port, presenceDomain);
        }

        ///<summary>
        /// Constructs an UCServerItem from the specified data. The data will be initialized with standard values.
        /// </summary>
        internal UCServerItem()
        {
            ServerPort = Constants.UCServerDefaultPort; // this is the default fall back setting
        }

        #region ICloneable Members

        ///<summary>Deep copy.</summary>
        ///<returns>A deep copy of this object.</returns>
        public object Clone()
        {
            // Clone copies LastAccessedIPEndPoint by reference. The clone and the source share the
            // same endpoint instance.
            UCServerItem UCServerItem = new UCServerItem();
            UCServerItem.InitializeData(this.ServerName, this.ServerPort, this.PresenceDomain);
            UCServerItem.LastAccessedIPEndPoint = this.LastAccessedIPEndPoint;
            return UCServerItem;
        }

        #endregion

        #region Object Members

        ///<summary>Returns a human readable representation of this object.</summary>
        ///<returns>A human readable representation of this object.</returns>
        public override string ToString()
        {
            string retVal = string.Format("{0}:{1}:{2}", ServerName, ServerPort, PresenceDomain);
            return retVal;
        }

        #endregion

        private void InitializeData(string name, int port, string presenceDomain)
        {
            ServerName = name.ToLowerTrimmedString();
            // Zero or a negative port falls back to 7222, so ServerPort is always positive.
            if (port > 0) ServerPort = port; else ServerPort = Constants.UCServerDefaultPort;
            PresenceDomain = presenceDomain.ToLowerTrimmedString();
        }
    }

}
