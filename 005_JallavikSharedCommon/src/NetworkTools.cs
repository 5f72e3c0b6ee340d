using System;
using System.Collections.Generic;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using Jallavik.Shared.Common.DNS;
using NLog;

namespace Jallavik.Shared.Common
{
    /// <summary>
    /// Networktools
    /// </summary>
    public static class NetworkTools
    {
        /// <summary>
        /// Chooses which address families IsPortInUse tries. This is a shared static setting, and
        /// changing it affects all callers.
        /// </summary>
        public static E_IpAddressFamily AllowedIpAddressFamily = E_IpAddressFamily.IPv4;
        static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();
        static Resolver m_Resolver = null;

        /// <summary>
        /// Es wird versucht eine verbindung an eine angabe IP-Adresse(IPv4 oder IPv6) aufzubauen, wird das ServerSideSocket nicht connected, wird von einem auf diesem Port freien Server ausgegangen,
        /// vorrausgesetzt das die Gegenstelle eine TCP Verbindung erlaubt, bzw. erlaubte TCP Ports hat
        /// </summary>
        /// <param name="hostname">Die IP-Adresse oder der Servername</param>
        /// <param name="portNumber">Die zu pruefende Port-Nummer</param>
        /// <returns>True, wenn der Port in Benutzung ist, sonst or false.</returns>
        public static bool IsPortInUse(string hostname, int portNumber)
        {
            bool isAvailable = false;
            if (string.IsNullOrWhiteSpace(hostname))
            {
                throw new ArgumentNullException("hostname");
            }

            // Port 0 is rejected as well, so the accepted range is 1 to 65535.
            if ((portNumber <= 0) || (portNumber > 65535))
            {
                throw new ArgumentOutOfRangeException("portNumber", portNumber, "AllowedRange: 0-65535");
            }

            List<IPAddress> ipAdds = GetHostIPAddresses(hostname);

            // Null means name resolution failed. It is reported as "not in use", so
            // ScanForFreePort would return that port as free.
            if (ipAdds == null)
            {
                return false;
            }
            foreach (IPAddress ipAdd in ipAdds)
            {
                switch (ipAdd.AddressFamily)
                {
                    case AddressFamily.InterNetwork:
                        // An IPv4 address is tried only when Both or IPv4 is allowed. The IPv6
                        // case below follows the same rule.
                        if (AllowedIpAddressFamily != E_IpAddressFamily.Both)
                        {
                            if (AllowedIpAddressFamily != E_IpAddressFamily.IPv4)
                                continue;
                        }
                        break;
                    case AddressFamily.InterNetworkV6:
                        if (AllowedIpAddressFamily != E_IpAddressFamily.Both)
                        {
                            if (AllowedIpAddressFamily != E_IpAddressFamily.IPv6)
                                continue;
                        }
                        break;
                    default:
                        continue;
                }
                IPEndPoint ipEndPoint = new IPEndPoint(ipAdd, portNumber);
                // A blocking connect. An unreachable host can hold the call until the operating
                // system's connect timeout.
                Socket socket = new Socket(ipEndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
                try
                {
                    socket.Connect(ipEndPoint);
                }
                catch (SocketException ex)
                {
                    m_Log.DebugException("socket Connect error", ex);
                }

                // A successful connect means something is listening on the port. A refused or
                // failed connect counts as free.
                isAvailable = socket.Connected;

                try
                {
                    if (socket.Connected)
                    {
                        socket.Shutdown(SocketShutdown.Both);
                        socket.Close();
                        isAvailable = true;
                    }

                    socket.Dispose();
                }
                catch (SocketException ex)
                {
                    m_Log.DebugException("socket Connect error", ex);
                }
                catch (ObjectDisposedException ex)
                {
                    m_Log.DebugException("ObjectDisposedException", ex);
                }

                // Stops at the first address that accepts a connection. The port only counts as
                // free if every allowed address failed.
                if (isAvailable)
                {
                    break;
                }
            }
            return isAvailable;
        }

        /// <summary>
        /// Überprüft ob der als Param angegebene Host und der angegebene Port nicht benutzt wird
        /// </summary>
        /// <param name="hostname">Host</param>
        /// <param name="ports">Angabe der zu testenden Ports, die sucche startet beim ersten angegebenen..</param>
        /// <returns>Der erste freie aus der Liste, wird kein freier Port gefunden wird -1 zurückgegeben</returns>
        public static int ScanForFreePort(string hostname, int[] ports)
        {
            // Tries ports in array order and returns the first one with no listener. An empty
            // array gives -1.
            for (int i = 0; i < ports.Length; i++)
            {
                if (!IsPortInUse(hostname, ports[i]))
                    return ports[i];
            }
            return -1;
        }

        /// <summary>
        /// Sucht im angegebenen Portbereich den ersten freien Port
        /// </summary>
        /// <param name="hostname"></param>
        /// <param name="startPortNumber">Bereichsanfang</param>
        /// <param name="endPortNumber">Bereichsende</param>
        /// <returns></returns>
        public static int ScanForFreePort(string hostname, int startPortNumber, int endPortNumber)
        {
            if (endPortNumber < startPortNumber)
            {
                throw new ArgumentException("EndPortNr must by smaller then StartPortNr");
            }

            // Both bounds are included: 8000 to 8002 checks 8000, 8001 and 8002.
            int[] ports = new int[endPortNumber - startPortNumber + 1];
            for (int i = startPortNumber; i <= endPortNumber; i++)
            {
                ports[i - startPortNumber] = i;
            }

            if (ports.Length > 0)
            {
                return ScanForFreePort(hostname, ports);
            }
            return -1;
        }

        /// <summary>
        /// Ermittelt die IP-Adressen für einen Host
        /// </summary>
        /// <param name="sHostName">Hostname</param>
        /// <returns></returns>
        public static List<IPAddress> GetHostIPAddresses(string sHostName)
        {
            List<IPAddress> ipAddresses = new List<IPAddress>();
            IPAddress ipAddress = null;
            //ist die gesuchte Adresse schon eine IP-Adresse;
            if (IsValidIpAddress(sHostName, out ipAddress))
            {
                ipAddresses.Add(ipAddress);
                return ipAddresses;
            }

            IPHostEntry iPHostEntry = null;
            try
            {
                iPHostEntry = Dns.GetHostEntry(sHostName);
            }
            catch (System.Net.Sockets.SocketException se)
            {
                m_Log.ErrorException("GetHostEntry error", se);
                // Resolution errors give null, not an empty list. Callers must check for null.
                return null;
            }
            catch (Exception ex)
            {
                m_Log.ErrorException("GetHostEntry error", ex);
                return null;
            }
            if (iPHostEntry != null)
            {
                if (iPHostEntry.AddressList.Length == 0)
                {
                    //Erhielten wir nur einen Namen, aber keine IP Adresse probiere wir das Ergebnis als IP auszulesen...
                    if (IPAddress.TryParse(sHostName, out ipAddress))
                    {
                        ipAddresses.Add(ipAddress);
                    }
                }
                else
                {
                    ipAddresses.AddRange(iPHostEntry.AddressList);
                }
            }
            return ipAddresses;
        }

        /// <summary>
        /// Prüft auf gültigkeit eines Strings der auf eine Inter-Network/IP oder Server ausgelegt ist, kann IPv4,IPv6 oder ein Servername sein
        /// </summary>
        /// <param name="sNameOrIpAddressString">Der IP-String oder Servername</param>
        /// <returns></returns>
        public static E_ServerOrIpValid IsValidServerOrIpAddress(string sNameOrIpAddressString)
        {
            E_ServerOrIpValid result = E_ServerOrIpValid.invalidValue;
            if (string.IsNullOrWhiteSpace(sNameOrIpAddressString))
            {
                return result;
            }
            IPAddress ipAddress = null;
            if (IsValidIpAddress(sNameOrIpAddressString, out ipAddress))
            {
                switch (ipAddress.AddressFamily)
                {
                    case AddressFamily.InterNetwork:
                        result = E_ServerOrIpValid.validIPv4;
                        break;
                    case AddressFamily.InterNetworkV6:
                        result = E_ServerOrIpValid.validIPv6;

                        break;
                    default:
                        result = E_ServerOrIpValid.invalidValue;
                        break;
                }
                return result;
            }

            // Host name check: dot-separated labels of 1 to 63 letters, digits, '-' or '_', each
            // starting and ending with a letter or digit. For example "srv-01.example.com"
            // matches, "-srv" and "a..b" do not.
            System.Text.RegularExpressions.Regex regEx = new Regex(@"^([a-zA-Z0-9]|[a-zA-Z0-9][a-zA-Z0-9\-_]{0,61}[a-zA-Z0-9])(\.([a-zA-Z0-9]|[a-zA-Z0-9][a-zA-Z0-9\-_]{0,61}[a-zA-Z0-9]))*$", RegexOptions.IgnorePatternWhitespace);
            System.Text.RegularExpressions.Match match = regEx.Match(sNameOrIpAddressString);
            if (match.Success)
            {
                result = E_ServerOrIpValid.validServerName;
            }

            return result;
        }

        /// <summary>
        /// gibt die passende IP-adresse zum string unabhängig von der art
        /// </summary>
        /// <param name="ipAddressString"></param>
        /// <param name="ipAddress"></param>
        /// <returns></returns>
        public static bool IsValidIpAddress(string ipAddressString, out IPAddress ipAddress)
        {
            if (IPAddress.TryParse(ipAddressString, out ipAddress))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Prüft die Art unabhängig von der Art der IP-Adresse ob der angegebene String eine IP-Adresse ist
        /// </summary>
        /// <param name="ipAddressString"></param>
        /// <returns></returns>
        public static bool IsValidIpAddress(string ipAddressString)
        {
            IPAddress ipAddress;
            if (IPAddress.TryParse(ipAddressString, out ipAddress))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Prüft ob die angegebene zeichenkette eine IPv4 Adresse ist, gibt zeitgleich die dann jeweilige Adresse zurück
        /// </summary>
        /// <param name="ipAddressString">Der zu prüfende String</param>
        /// <param name="ipAddress">Die out-IP-adresse, wird null falls die Adresse keine gültige ist</param>
        /// <returns></returns>
        public static bool IsValidIpV4Address(string ipAddressString, out IPAddress ipAddress)
        {
            if (!IsValidIpAddress(ipAddressString, out ipAddress))
            {
                return false;
            }

            // Returns false for IPv6 input even though ipAddress is still set to the parsed
            // address.
            return ipAddress.AddressFamily == AddressFamily.InterNetwork;
        }

        /// <summary>
        /// Prüft ob die angegebene zeichenkette eine IPv6 Adresse ist, gibt zeitgleich die dann jeweilige Adresse zurück
        /// </summary>
        /// <param name="ipAddressString">Der zu prüfende String</param>
        /// <param name="ipAddress">Die out-IP-adresse, wird null falls die Adresse keine gültige ist</param>
        /// <returns></returns>
        public static bool IsValidIpV6Address(string ipAddressString, out IPAddress ipAddress)
        {
            if (!IsValidIpAddress(ipAddressString, out ipAddress))
            {
                return false;
            }

            return ipAddress.AddressFamily == AddressFamily.InterNetworkV6;
        }

        /// <summary>
        /// Für STS-Server zu beobachtende Domäne. Abfrage eines DNS-SRV-Eintrages
        /// </summary>
        /// <param name="domName">Zu überprüfender Domainname</param>
        /// <param name="serverName">Output: Dnsname des Servers</param>
        /// <param name="serverPort">Output: DNS-Port des Servers</param>
        /// <param name="logger">Logger</param>
        /// <returns></returns>
        public static bool GetSIPSrvRecordFromLocal(string domName, ref string serverName, ref int serverPort, NLog.Logger logger = null)
        {
            bool result = false;

            if (m_Resolver == null)
            {
                m_Resolver = new Resolver();
            }

            // Looks up the _ctiserver._tcp SRV record for the domain. The first call creates a
            // shared resolver without any locking.
            Response response = m_Resolver.Query("_ctiserver._tcp." + domName, QType.SRV);

            // When there are several SRV records, the last one wins; priority and weight are not
            // considered.
            foreach (RR rr in response.RecordsRR)
            {
                if (rr.Type == DNS.Type.SRV)
                {

                    #region  SRV RECORD
                    serverName = ((RecordSRV)rr.RECORD).TARGET;
                    serverPort = ((RecordSRV)rr.RECORD).PORT;
                    //Der nachfolgende .(Punkt) macht den Eintrag ungültig.
                    serverName = serverName.Substring(0, serverName.Length - 1);
                    result = true;
                    #endregion
                }
            }
            if (logger != null)
                logger.Trace("GetSIPSrvRecordFromLocal, domName: {0}, return sTarget: {1} (Port {2})", domName, serverName, serverPort);
            else
                m_Log.Trace("GetSIPSrvRecordFromLocal, domName: {0}, return sTarget: {1} (Port {2})", domName, serverName, serverPort);
            return result;

        }

        /// <summary>
        /// returns the fqdn of localhost, with or without DomainName
        /// </summary>
        /// <param name="bAddDomainName"></param>
        /// <returns></returns>
        public static string GetLocalhostFqdn(bool bAddDomainName)
        {
            // Create a new network
            IPGlobalProperties iPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties();

            // Get the host-name of the computer
            string hostName = iPGlobalProperties.HostName;

            if (!bAddDomainName)
                return hostName;

            // Without a DNS domain, only the plain host name is returned, even when the domain was
            // requested.
            string domainName = iPGlobalProperties.DomainName;
            if (string.IsNullOrWhiteSpace(domainName))
                return hostName;

            return string.Format("{0}.{1}", hostName, domainName);
        }
    }
}
