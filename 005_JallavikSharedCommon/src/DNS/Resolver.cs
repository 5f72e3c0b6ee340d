using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Net;
using DnsClient;
using DnsClient.Protocol;

namespace Jallavik.Shared.Common.DNS
{
    /// <summary>Query types NetworkTools asks for.</summary>
    public enum QType
    {
        SRV = 33
    }

    /// <summary>Record types of an answer.</summary>
    public enum Type
    {
        Unknown = 0,
        SRV = 33
    }

    /// <summary>Record data of one resource record.</summary>
    public class Record
    {
    }

    /// <summary>SRV record data: target host (with its trailing dot) and port.</summary>
    public class RecordSRV : Record
    {
        public ushort PORT;
        public string TARGET;
    }

    /// <summary>One resource record of an answer.</summary>
    public class RR
    {
        public Type Type;
        public Record RECORD;
    }

    /// <summary>The answer to a query.</summary>
    public class Response
    {
        public RR[] RecordsRR = new RR[0];
    }

    /// <summary>
    /// DNS resolver (over DnsClient). The name servers come from the appSettings key
    /// "DnsServers" (comma separated, "address" or "address:port"); without it, the system's.
    /// </summary>
    public class Resolver
    {
        public const string DnsServersSetting = "DnsServers";

        private readonly LookupClient m_Client;

        public Resolver()
        {
            string sServers = ConfigurationManager.AppSettings[DnsServersSetting];
            if (string.IsNullOrWhiteSpace(sServers))
            {
                m_Client = new LookupClient();
                return;
            }

            var servers = new List<IPEndPoint>();
            foreach (string sServer in sServers.Split(new[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string sHost = sServer.Trim();
                int port = NameServer.DefaultPort;
                int iColon = sHost.LastIndexOf(':');
                if (iColon > 0 && sHost.IndexOf(':') == iColon)
                {
                    port = int.Parse(sHost.Substring(iColon + 1));
                    sHost = sHost.Substring(0, iColon);
                }
                servers.Add(new IPEndPoint(IPAddress.Parse(sHost), port));
            }
            m_Client = new LookupClient(new LookupClientOptions(servers.ToArray()) { UseCache = false });
        }

        /// <summary>The answer; one with no records when no name server answers.</summary>
        public Response Query(string name, QType qtype)
        {
            var response = new Response();
            IDnsQueryResponse answer;
            try
            {
                answer = m_Client.Query(name, (QueryType)qtype);
            }
            catch (DnsResponseException)
            {
                return response;
            }
            response.RecordsRR = answer.Answers.Select(ToRR).ToArray();
            return response;
        }

        private static RR ToRR(DnsResourceRecord record)
        {
            var rr = new RR { Type = Type.Unknown, RECORD = new Record() };
            var srv = record as SrvRecord;
            if (srv != null)
            {
                rr.Type = Type.SRV;
                rr.RECORD = new RecordSRV { PORT = srv.Port, TARGET = srv.Target.Value };
            }
            return rr;
        }
    }
}
