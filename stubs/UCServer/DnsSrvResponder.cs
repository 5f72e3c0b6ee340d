// Stand-in for the DNS server that publishes the UC server's SRV record: it answers, on 127.0.0.1
// (UDP), the query "_ctiserver._tcp.<presence domain>" with one SRV record pointing at the UC server
// stand-in ("localhost", its port), and every other name with NXDOMAIN. 005's resolver is pointed at
// it by its "DnsServers" setting.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace UCServerStandIn
{
    public sealed class DnsSrvResponder : IDisposable
    {
        private readonly UdpClient m_Udp;
        private readonly string m_Name, m_Target;
        private readonly int m_TargetPort;

        public int Port { get { return ((IPEndPoint)m_Udp.Client.LocalEndPoint).Port; } }

        /// <summary>Answers for the presence domain given, on the UDP port given (0: one the system picks).</summary>
        public DnsSrvResponder(string presenceDomain, string target, int targetPort, int port = 0)
        {
            m_Name = "_ctiserver._tcp." + presenceDomain.ToLowerInvariant();
            m_Target = target;
            m_TargetPort = targetPort;
            m_Udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, port));
            new Thread(Serve) { IsBackground = true, Name = "DNS SRV stand-in" }.Start();
        }

        private void Serve()
        {
            try
            {
                while (true)
                {
                    var remote = new IPEndPoint(IPAddress.Any, 0);
                    byte[] query = m_Udp.Receive(ref remote);
                    byte[] answer = Answer(query);
                    m_Udp.Send(answer, answer.Length, remote);
                }
            }
            catch (Exception) { }
        }

        private byte[] Answer(byte[] query)
        {
            // The question: labels from offset 12, then type and class.
            int pos = 12;
            var labels = new List<string>();
            while (query[pos] != 0)
            {
                labels.Add(Encoding.ASCII.GetString(query, pos + 1, query[pos]));
                pos += query[pos] + 1;
            }
            int type = query[pos + 1] << 8 | query[pos + 2];
            pos += 5;
            bool known = type == 33 && string.Join(".", labels).ToLowerInvariant() == m_Name;

            var msg = new List<byte> { query[0], query[1], 0x81, (byte)(known ? 0x80 : 0x83), 0, 1, 0, (byte)(known ? 1 : 0), 0, 0, 0, 0 };
            msg.AddRange(query.Skip(12).Take(pos - 12));
            if (known)
            {
                var rdata = new List<byte> { 0, 10, 0, 5, (byte)(m_TargetPort >> 8), (byte)m_TargetPort };
                foreach (string label in m_Target.TrimEnd('.').Split('.'))
                {
                    rdata.Add((byte)label.Length);
                    rdata.AddRange(Encoding.ASCII.GetBytes(label));
                }
                rdata.Add(0);
                msg.AddRange(new byte[] { 0xC0, 12, 0, 33, 0, 1, 0, 0, 0, 60, 0, (byte)rdata.Count });
                msg.AddRange(rdata);
            }
            return msg.ToArray();
        }

        public void Dispose()
        {
            m_Udp.Close();
        }
    }
}
