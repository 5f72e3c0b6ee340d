/*
 * Resolves a UC server host name to a reachable TCP endpoint. A result already in the
 * SrvLocatorStorage cache is used first. Otherwise the host is turned into a list of IPv4
 * endpoints, plus IPv6 endpoints when allowed, and a probe connection is tried on each in order.
 * The first endpoint that accepts has its address family, IP and port written into the caller's
 * UCAddressInformation; the probe socket is then closed. Results are not cached here: callers
 * store them through InsertOrUpdateUCAddressInformation.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using NLog;


namespace UCServerConnector
{
    /// <summary>
    /// Static, stateless facade; all shared state lives in the SrvLocatorStorage singleton.
    /// </summary>
    public static class SrvLocator
    {
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Returns the cached entry when there is one; otherwise resolves the host and tries each
        /// endpoint, filling AddressInformation from the first endpoint that connected. A timeout of
        /// zero or less uses a blocking Connect with no limit.
        /// </summary>
        public static bool GetUCAddressInformation(ref Jallavik.Shared.Common.UCAddressInformation AddressInformation, 
                                                    out SocketError socketError,
                                                    int nTimeoutSec = 5,
                                                    bool   bAllowIPV6Addresses = false)
        {
            bool bRet = false;
            socketError = SocketError.Success;
            // On a cache hit, the storage replaces the caller's AddressInformation through the ref
            // parameter with an entry built from the stored one, and no network access happens.
            SrvLocatorStorage _SrvLocatorStorage = SrvLocatorStorage.Instance;

            if (_SrvLocatorStorage.GetUCAddressInformation(ref AddressInformation))
            {
                // cached results are OK..
                bRet = true;
            }
            else
            {
                // get new address list....
                List<IPEndPoint> eps = GetHostIPAddresses(AddressInformation.sHostName, AddressInformation.iPort, out AddressInformation.sLastError, out socketError, bAllowIPV6Addresses);
                // GetHostIPAddresses reports Success only when it returned at least one endpoint,
                // so this branch never loops over an empty list.
                if (socketError == SocketError.Success)
                {
                    // The loop stops at the first endpoint that connects.
                    foreach (var ep in eps)
                    {


                        // A fresh socket per endpoint, disposed in finally. It only tests
                        // reachability and is never handed back to the caller.
                        var sock = new Socket(ep.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
                        try
                        {
                            if (nTimeoutSec <= 0)
                            {
                                sock.Connect(ep);
                            }
                            else
                            {
                                // The timeout is in seconds and is turned into milliseconds, e.g.
                                // the default 5 gives 5000 ms for the send and receive timeouts
                                // and for the connect wait.
                                sock.ReceiveTimeout = nTimeoutSec * 1000;
                                sock.SendTimeout = nTimeoutSec * 1000;
                                var result = sock.BeginConnect(ep, null, null);
                                // BeginConnect followed by a bounded WaitOne is used because a
                                // plain Connect has no timeout of its own. If the wait runs out
                                // the socket is closed and a SocketException is raised, so the
                                // catch below records it like any other connect failure.
                                var success = result.AsyncWaitHandle.WaitOne(nTimeoutSec * 1000, true);
                                if (!success)
                                {
                                    sock.Close();
                                    throw new SocketException(10060); // Connection timed out.
                                }
                                // EndConnect raises the real connect error (e.g. connection
                                // refused) when the handle was signalled by a failed attempt
                                // rather than a success.
                                sock.EndConnect(result);
                            }
                              
                            // Clears any error left by an earlier endpoint in the loop, so a later
                            // success leaves the info clean.
                            AddressInformation.bHasError = false;
                            AddressInformation.eAddressFamily = ep.AddressFamily;


                            // split IP & port
                            AddressInformation.sIPAddress = ep.Address.ToString();

                            // sometimes it will be good to get/know the new port
                            AddressInformation.iPort = ep.Port;

                            // Overrides a socket error kept from an endpoint tried before this
                            // one.
                            socketError = SocketError.Success;
                            bRet = true;
                            break;



                        }
                        catch (SocketException ex)
                        {
                            // The loop goes on to the next endpoint. If every endpoint fails,
                            // bHasError, sLastError and socketError describe only the last one
                            // tried, and the method returns false.
                            AddressInformation.bHasError = true;
                            AddressInformation.sLastError = ex.Message;
                            socketError = ex.SocketErrorCode;
                            m_Log.DebugException("Connect SocketException", ex);
                        }
                        catch (Exception ex)
                        {
                            AddressInformation.bHasError = true;
                            AddressInformation.sLastError = ex.Message;
                            socketError = SocketError.SocketError;
                            m_Log.DebugException("Connect Exception", ex);
                        }
                        finally
                        {
                            // Disconnects and closes the socket when the probe connected; every
                            // socket is disposed either way.
                            if (sock.Connected)
                            {
                                sock.Disconnect(false);
                                sock.Close();
                            }
                            sock.Dispose();
                        }
                    }
                }
                else
                {
                    // sLastError was already filled through the out argument of
                    // GetHostIPAddresses; only the flag is set here.
                    AddressInformation.bHasError = true;
                }
            }
            return bRet;
        }

        /// <summary>
        /// Always returns a list, which is empty on failure. sError and socketError explain an
        /// empty result, and IPv6 addresses are kept only when bAllowIPV6Addresses is set.
        /// </summary>
        private static List<IPEndPoint> GetHostIPAddresses(string sHostName, int iPort, out string sError, out SocketError socketError, bool bAllowIPV6Addresses)
        {
            socketError = SocketError.Success;
            sError = String.Empty;
            List<IPEndPoint> epList = new List<IPEndPoint>();
            IPHostEntry hostEntry = null;
            IPAddress ip = null;

            // A literal IP address skips DNS entirely and yields exactly one endpoint, provided
            // its family is allowed.
            if (IPAddress.TryParse(sHostName, out ip))
            {
                // given name is valid ip address..

                // is protocol ok ?
                if (ip.AddressFamily == AddressFamily.InterNetwork ||
                    (ip.AddressFamily == AddressFamily.InterNetworkV6 && bAllowIPV6Addresses != false) // only allow if explicitly configured...
                    )
                {
                    epList.Add(new IPEndPoint(ip, iPort));
                }
                else
                {
                    // For example, "::1" with bAllowIPV6Addresses false returns an empty list with
                    // ProtocolFamilyNotSupported.
                    socketError = SocketError.ProtocolFamilyNotSupported;
                    sError = "Protocol not allow by Configuration";
                }
            }
            else
            {
                // get host
                try
                {
                    // A DNS failure does not leave the method here: the catch records the error
                    // and the check below turns it into HostNotFound.
                    hostEntry = Dns.GetHostEntry(sHostName);
                }
                catch (SocketException ex)
                {
                    sError = ex.Message;
                    socketError = ex.SocketErrorCode;
                    m_Log.DebugException("GetHostEntry error", ex);
                }
                catch (Exception ex)
                {
                    sError = ex.Message;
                    socketError = SocketError.SocketError;
                    m_Log.DebugException("GetHostEntry error", ex);
                }

                // Set when at least one address passed the family filter. It decides whether the
                // result counts as success.
                var bFoundPreferredAddress = false;

                // fill host/ip list
                if (hostEntry != null && socketError == SocketError.Success)
                {
                    // Endpoints keep the order of the DNS answer, which is the order
                    // GetUCAddressInformation tries them in.
                    foreach (IPAddress ipaddress in hostEntry.AddressList)
                    {
                        if (ipaddress.AddressFamily == AddressFamily.InterNetwork)
                        {
                            epList.Add(new IPEndPoint(ipaddress, iPort));
                            bFoundPreferredAddress = true;
                        }
                        else if (ipaddress.AddressFamily == AddressFamily.InterNetworkV6 && bAllowIPV6Addresses)
                        {
                            epList.Add(new IPEndPoint(ipaddress, iPort));
                            bFoundPreferredAddress = true;
                        }
                    }

                    // Addresses were resolved but none was usable, e.g. a host with only IPv6
                    // addresses while IPv6 is not allowed.
                    if(!bFoundPreferredAddress)
                    {
                         socketError = SocketError.ProtocolFamilyNotSupported;
                         sError = "Protocol not allow by Configuration";
                    }
                }
                else
                {
                    // no addresses
                    socketError = SocketError.HostNotFound;
                    // Replaces the error text and code from a caught DNS exception with this
                    // generic message and HostNotFound.
                    sError = "DNS Resolve not Successfully";
                }
            }

            return epList;
        }

        /// <summary>
        /// Stores a resolved entry in the shared cache so the next GetUCAddressInformation for the
        /// same host returns it without probing. The storage rejects entries that are invalid or
        /// carry an error.
        /// </summary>
        public static bool InsertOrUpdateUCAddressInformation(Jallavik.Shared.Common.UCAddressInformation AddressInformation)
        {
            SrvLocatorStorage _SrvLocatorStorage = SrvLocatorStorage.Instance;
            var bRet = _SrvLocatorStorage.InsertOrUpdateUCAddressInformation(AddressInformation);
            return bRet;
        }
    }
}
