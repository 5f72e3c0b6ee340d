// Stand-in for the UC server that 013_UCServerConnector is the client of (the real server can't be had).
// It listens on 127.0.0.1, speaks the same ROSE/BER messages through 002 (TransportLayer_TCP,
// ENetAsnFraming, SnaccROSEBase) and ENetASNLibV4, keeps users, contacts, presence, journal,
// tasks, appointments, lines, chats and settings in memory and answers the operations in its
// dispatch table (Operations.cs) from that state; any other operation gets a ROSE reject.
// StartTLS is accepted: the connection goes on over TLS with a self-signed certificate for CN=localhost
// made at start (clients that validate the certificate refuse it).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Reflection;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;
using Com.Garlabex.Asn1.Runtime;
using ENetASNLibV4;
using ENetCLRLib;
using Jallavik.Shared.Common;

namespace UCServerStandIn
{
    /// <summary>A request the server refuses: sent back as the operation's error type.</summary>
    public sealed class Refusal : Exception
    {
        public readonly long Code;
        public readonly AsnOptionalParameters Details;
        public Refusal(long code, string text, AsnOptionalParameters details = null) : base(text) { Code = code; Details = details; }
    }

    /// <summary>
    /// The server's transport over a socket the listener accepted. It hands what it reads to the
    /// framing; after StartTLS it takes the server's side of the TLS handshake and reads and
    /// writes through TLS from then on.
    /// </summary>
    public sealed class AcceptedTransport : TransportLayer_TCP, ITransportLayerDataSink
    {
        private readonly ITransportLayerDataSink m_Framing;
        private X509Certificate2 m_Certificate;
        private SslStream m_Tls;

        /// <summary>Without the framing given here, the caller sets dataSink, and there is no TLS.</summary>
        public AcceptedTransport(Socket socket, ITransportLayerDataSink framing = null) : base("127.0.0.1", ((IPEndPoint)socket.LocalEndPoint).Port)
        {
            m_TcpSocket = socket;
            m_eStatus = E_STATUSTYP.CONNECTED;
            m_Framing = framing;
            if (framing != null)
                dataSink = this;
        }

        public bool Tls { get { return m_Tls != null; } }

        ITransportLayer ITransportLayerDataSink.transportLayer { get { return this; } set { } }

        /// <summary>
        /// Called before StartTLS is answered: the read already waiting gets the client's TLS
        /// hello, and reading through the plain socket stops after it.
        /// </summary>
        internal void ExpectTls(X509Certificate2 certificate)
        {
            m_Certificate = certificate;
            PrepareStartTLS(true);
        }

        public bool OnData(byte[] data)
        {
            X509Certificate2 certificate = m_Certificate;
            if (certificate == null)
                return m_Framing.OnData(data);
            m_Certificate = null;
            var tls = new SslStream(new PrefixedStream(data, new NetworkStream(m_TcpSocket)));
            new Thread(() => ReadTls(tls, certificate)) { IsBackground = true, Name = "UCServer TLS" }.Start();
            return true;
        }

        private void ReadTls(SslStream tls, X509Certificate2 certificate)
        {
            try
            {
                tls.AuthenticateAsServer(certificate);
                m_Tls = tls;
                var buffer = new byte[8192];
                int count;
                while ((count = tls.Read(buffer, 0, buffer.Length)) > 0)
                    m_Framing.OnData(buffer.Take(count).ToArray());
            }
            catch (Exception) { }
            m_Listner_DisconnectEvent(this, m_TcpSocket);
        }

        public override long Send(byte[] data)
        {
            if (m_Tls == null)
                return base.Send(data);
            try
            {
                lock (m_Tls)
                    m_Tls.Write(data);
                return 0;
            }
            catch (Exception e)
            {
                m_sLastError = e.Message;
                return 1;
            }
        }

        /// <summary>The socket's stream with the bytes already read from it in front.</summary>
        private sealed class PrefixedStream : Stream
        {
            private readonly byte[] m_Prefix;
            private readonly Stream m_Inner;
            private int m_Read;

            public PrefixedStream(byte[] prefix, Stream inner) { m_Prefix = prefix; m_Inner = inner; }

            public override int Read(byte[] buffer, int offset, int count)
            {
                if (m_Read >= m_Prefix.Length)
                    return m_Inner.Read(buffer, offset, count);
                count = Math.Min(count, m_Prefix.Length - m_Read);
                Array.Copy(m_Prefix, m_Read, buffer, offset, count);
                m_Read += count;
                return count;
            }

            // TLS reads and writes asynchronously: the socket's own asynchronous calls hold no pool thread while they wait.
            public override System.Threading.Tasks.Task<int> ReadAsync(byte[] buffer, int offset, int count, CancellationToken token)
            {
                return m_Read >= m_Prefix.Length ? m_Inner.ReadAsync(buffer, offset, count, token) : System.Threading.Tasks.Task.FromResult(Read(buffer, offset, count));
            }

            public override System.Threading.Tasks.Task WriteAsync(byte[] buffer, int offset, int count, CancellationToken token) { return m_Inner.WriteAsync(buffer, offset, count, token); }
            public override void Write(byte[] buffer, int offset, int count) { m_Inner.Write(buffer, offset, count); }
            public override void Flush() { m_Inner.Flush(); }
            public override bool CanRead { get { return true; } }
            public override bool CanWrite { get { return true; } }
            public override bool CanSeek { get { return false; } }
            public override long Length { get { throw new NotSupportedException(); } }
            public override long Position { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
            public override long Seek(long offset, SeekOrigin origin) { throw new NotSupportedException(); }
            public override void SetLength(long value) { throw new NotSupportedException(); }
        }
    }

    /// <summary>One client connection: its ROSE endpoint and what it has logged on and opened.</summary>
    public sealed class Session : SnaccROSEBase
    {
        internal readonly UCServer Server;
        public readonly AcceptedTransport Transport;
        internal readonly string Challenge = Guid.NewGuid().ToString("N");
        internal readonly Dictionary<string, string> Negotiated = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public readonly HashSet<string> OpenedContacts = new HashSet<string>();
        public readonly Dictionary<string, string> Monitors = new Dictionary<string, string>();   // cross ref id -> line
        public readonly Dictionary<long, List<string>> StatusSearches = new Dictionary<long, List<string>>();
        public UCUser User { get; internal set; }
        public bool IsAdmin { get; internal set; }
        public string ActivitySource { get; internal set; }
        public bool LoggedOff { get; internal set; }
        public bool Disconnected { get; internal set; }
        public int KeepAlives { get; internal set; }

        internal Session(UCServer server, Socket socket)
        {
            Server = server;
            var framing = new ENetAsnFraming();
            Transport = new AcceptedTransport(socket, framing);
            framing.transportLayer = Transport;
            transportLayer = framing;
            framing.dataSink = this;
            framing.StartProcessing();
            Transport.DisconnectEvent += (o, e) => server.Closed(this);
            Transport.StartProcessing();
        }

        public override long OnInvoke(InvokePDU invoke)
        {
            return Server.Dispatch(this, invoke);
        }

        /// <summary>Sends a one-way message of the server to this client.</summary>
        internal void Push(ENetUCOperation op, Asn1Type argument)
        {
            AsnEvent(UCServer.Complete(argument), (int)op);
        }

        internal void Close()
        {
            StopProcessing();
            Transport.Disconnect();
        }
    }

    /// <summary>The UC server stand-in: listener, sessions, state and the dispatch of operations.</summary>
    public sealed partial class UCServer : IDisposable
    {
        private sealed class Operation
        {
            public Type Argument, Result, Error;
        }

        /// <summary>Argument, result and error type of each operation, read from the client's ROSE interface.</summary>
        private static readonly Dictionary<ENetUCOperation, Operation> s_Operations = ReadOperations();

        private readonly TcpListener m_Listener;
        private readonly Thread m_AcceptThread;
        private readonly List<Session> m_Sessions = new List<Session>();
        private readonly Dictionary<ENetUCOperation, Func<Session, Asn1Type, Asn1Type>> m_Table = new Dictionary<ENetUCOperation, Func<Session, Asn1Type, Asn1Type>>();
        private List<Action> m_After;
        internal readonly object m_Sync = new object();
        /// <summary>The certificate StartTLS goes on with: self-signed for CN=localhost, made at start
        /// while the server already listens.</summary>
        private readonly System.Threading.Tasks.Task<X509Certificate2> m_Certificate = System.Threading.Tasks.Task.Run(() => SelfSigned("localhost"));
        internal X509Certificate2 Certificate { get { return m_Certificate.Result; } }

        public int Port { get { return ((IPEndPoint)m_Listener.LocalEndpoint).Port; } }

        /// <summary>Listens on 127.0.0.1 at the port given (0: one the system picks).</summary>
        public UCServer(int port = 0)
        {
            BuildTable();
            // Mono's TLS streams wait for pool threads in their synchronous reads and writes, and answers
            // are sent under the state's lock: enough pool threads from the start keep them from queueing.
            ThreadPool.SetMinThreads(100, 100);
            m_Listener = new TcpListener(IPAddress.Loopback, port);
            m_Listener.Start();
            m_AcceptThread = new Thread(Accept) { IsBackground = true, Name = "UCServer accept" };
            m_AcceptThread.Start();
        }

        public static void Main(string[] args)
        {
            // Arguments: [port (7222)] [DNS port: also answer the SRV record of the presence domain there]
            int port = args.Length > 0 ? int.Parse(args[0]) : 7222;
            using (var server = new UCServer(port))
            using (var dns = args.Length > 1 ? new DnsSrvResponder(server.Domain, "localhost", server.Port, int.Parse(args[1])) : null)
            {
                server.AddUser("alice", "alice", "Alice Adams", "201");
                server.AddUser("bob", "bob", "Bob Brown", "202");
                Console.WriteLine("UC server stand-in on 127.0.0.1:{0} (users alice/alice, bob/bob; admin/admin){1}; {2}.",
                    server.Port, dns == null ? "" : string.Format(", SRV record of {0} on 127.0.0.1:{1}/udp", server.Domain, dns.Port),
                    Console.IsInputRedirected ? "it runs until it is stopped" : "Enter ends it");
                // Without a console (standard input at its end or closed, as when started in the
                // background) it runs until it is stopped.
                if (Console.IsInputRedirected)
                    Thread.Sleep(Timeout.Infinite);
                Console.ReadLine();
            }
        }

        private void Accept()
        {
            try
            {
                while (true)
                {
                    Socket socket = m_Listener.AcceptSocket();
                    lock (m_Sync)
                        m_Sessions.Add(new Session(this, socket));
                }
            }
            catch (Exception) { }
        }

        public void Dispose()
        {
            m_Listener.Stop();
            lock (m_Sync)
                foreach (var s in m_Sessions)
                    s.Close();
        }

        /// <summary>The sessions logged on, optionally only those of one user.</summary>
        public List<Session> Sessions(UCUser user = null)
        {
            lock (m_Sync)
                return m_Sessions.Where(s => s.User != null && !s.LoggedOff && !s.Disconnected && (user == null || s.User == user)).ToList();
        }

        /// <summary>A client went away without logging off: its user's presence changes.</summary>
        internal void Closed(Session session)
        {
            // Raised under the transport's socket lock: the others are told from another thread.
            session.Disconnected = true;
            if (session.User != null && !session.LoggedOff)
                ThreadPool.QueueUserWorkItem(_ => { lock (m_Sync) PresenceChanged(session.User); });
        }

        /// <summary>A self-signed certificate with its RSA key, made with BouncyCastle (Mono has no CertificateRequest).</summary>
        private static X509Certificate2 SelfSigned(string host)
        {
            var random = new Org.BouncyCastle.Security.SecureRandom();
            var keys = new Org.BouncyCastle.Crypto.Generators.RsaKeyPairGenerator();
            keys.Init(new Org.BouncyCastle.Crypto.KeyGenerationParameters(random, 2048));
            var pair = keys.GenerateKeyPair();
            var name = new Org.BouncyCastle.Asn1.X509.X509Name("CN=" + host);
            var generator = new Org.BouncyCastle.X509.X509V3CertificateGenerator();
            generator.SetSerialNumber(Org.BouncyCastle.Math.BigInteger.ValueOf(DateTime.UtcNow.Ticks));
            generator.SetIssuerDN(name);
            generator.SetSubjectDN(name);
            generator.SetNotBefore(DateTime.UtcNow.AddDays(-1));
            generator.SetNotAfter(DateTime.UtcNow.AddYears(1));
            generator.SetPublicKey(pair.Public);
            var certificate = generator.Generate(new Org.BouncyCastle.Crypto.Operators.Asn1SignatureFactory("SHA256WITHRSA", pair.Private, random));
            var store = new Org.BouncyCastle.Pkcs.Pkcs12StoreBuilder().Build();
            store.SetKeyEntry(host, new Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(pair.Private), new[] { new Org.BouncyCastle.Pkcs.X509CertificateEntry(certificate) });
            using (var pfx = new MemoryStream())
            {
                store.Save(pfx, new char[0], random);
                return new X509Certificate2(pfx.ToArray(), "", X509KeyStorageFlags.Exportable);
            }
        }

        private static Dictionary<ENetUCOperation, Operation> ReadOperations()
        {
            var ops = new Dictionary<ENetUCOperation, Operation>();
            foreach (MethodInfo m in typeof(ENetROSEInterfaceROSE).GetMethods())
            {
                ENetUCOperation op;
                string name = m.Name.StartsWith("Invoke_asn") ? m.Name.Substring(10) : m.Name.StartsWith("Event_asn") ? m.Name.Substring(9) : null;
                if (name == null || !Enum.TryParse(name, out op))
                    continue;
                ParameterInfo[] p = m.GetParameters();
                ops[op] = new Operation
                {
                    Argument = p[0].ParameterType,
                    Result = p.Length > 2 ? p[1].ParameterType : null,
                    Error = p.Length > 2 ? p[2].ParameterType : null
                };
            }
            return ops;
        }

        /// <summary>Adds a handler for an operation to the dispatch table.</summary>
        private void On<T>(ENetUCOperation op, Func<Session, T, Asn1Type> handler) where T : Asn1Type
        {
            m_Table[op] = (s, a) => handler(s, (T)a);
        }

        /// <summary>Runs an action once the answer of the current operation is sent.</summary>
        private void After(Action action)
        {
            if (m_After != null)
                m_After.Add(action);
            else
                action();
        }

        internal long Dispatch(Session session, InvokePDU invoke)
        {
            var op = (ENetUCOperation)invoke.operationValue.mValue;
            Operation o;
            Func<Session, Asn1Type, Asn1Type> handler;
            if (!s_Operations.TryGetValue(op, out o) || !m_Table.TryGetValue(op, out handler))
                return ROSE_REJECT_UNKNOWNOPERATION;
            if (op != ENetUCOperation.NegotiateServerConnection && op != ENetUCOperation.StartTLS && op != ENetUCOperation.SetClientAuthentication
                && op != ENetUCOperation.Logon && op != ENetUCOperation.KeepAlive && op != ENetUCOperation.AdminLogin
                && session.User == null && !session.IsAdmin)
                return ROSE_REJECT_INVALIDSESSIONID;

            Asn1Type argument = New(o.Argument);
            if (invoke.argument != null)
                argument.Decode(new Asn1BerDecodeBuffer(invoke.argument.mValue));

            // The answer is built and sent under the state's lock; what the handler left for
            // afterwards (messages to other clients) follows it.
            List<Action> after;
            lock (m_Sync)
            {
                m_After = after = new List<Action>();
                try
                {
                    Asn1Type result = handler(session, argument);
                    if (o.Result != null)
                        session.InvokeParseResult(SnaccROSEBase.InvokeResult.returnResult, (int)op, invoke.invokeID, Complete(result ?? New(o.Result)));
                }
                catch (Refusal r)
                {
                    if (o.Result != null)
                        session.InvokeParseResult(SnaccROSEBase.InvokeResult.returnError, (int)op, invoke.invokeID, New(o.Result), ErrorOf(o.Error, r));
                }
                catch (Exception e)
                {
                    Console.Error.WriteLine("UC server stand-in: {0} failed: {1}", op, e);
                    return SnaccROSEBase.ROSE_REJECT_MISTYPEDARGUMENT;
                }
                finally
                {
                    m_After = null;
                }
                foreach (Action a in after)
                    a();
            }
            return ROSE_NOERROR;
        }

        private const long ROSE_NOERROR = SnaccROSEBase.ROSE_NOERROR;
        private const long ROSE_REJECT_UNKNOWNOPERATION = SnaccROSEBase.ROSE_REJECT_UNKNOWNOPERATION;
        private const long ROSE_REJECT_INVALIDSESSIONID = SnaccROSEBase.ROSE_REJECT_INVALIDSESSIONID;

        /// <summary>The error value of an operation for a refusal: its code and text in the type's fields.</summary>
        private static Asn1Type ErrorOf(Type t, Refusal r)
        {
            if (typeof(Asn1Enumerated).IsAssignableFrom(t))
                return (Asn1Type)Activator.CreateInstance(t, (int)r.Code);
            Asn1Type e = New(t);
            foreach (FieldInfo f in t.GetFields())
            {
                if (f.FieldType == typeof(Asn1UTF8String))
                    f.SetValue(e, new Asn1UTF8String(r.Message));
                else if (typeof(Asn1Enumerated).IsAssignableFrom(f.FieldType))
                    f.SetValue(e, new Asn1Enumerated((int)r.Code));
                else if (f.FieldType == typeof(Asn1Integer))
                    f.SetValue(e, new Asn1Integer(r.Code));
                else if (f.FieldType == typeof(AsnOptionalParameters))
                    f.SetValue(e, r.Details);
            }
            return Complete(e);
        }

        /// <summary>An empty value of a message type.</summary>
        internal static Asn1Type New(Type t)
        {
            ConstructorInfo c = t.GetConstructor(Type.EmptyTypes);
            return c != null ? (Asn1Type)c.Invoke(null) : (Asn1Type)Activator.CreateInstance(t, new object[] { new object[0] });
        }

        /// <summary>
        /// Fills every field the value leaves empty (strings "", numbers 0, lists empty, sequences
        /// in turn), so that each answer carries all its fields. A CHOICE left empty stays absent.
        /// </summary>
        internal static T Complete<T>(T value) where T : Asn1Type
        {
            if (value is Asn1Choice)
            {
                var e = ((Asn1Choice)(object)value).GetElement();
                if (e != null) Complete(e);
            }
            else if (value is AsnSeq)
            {
                foreach (FieldInfo f in value.GetType().GetFields().Where(x => typeof(Asn1Type).IsAssignableFrom(x.FieldType)))
                {
                    var v = (Asn1Type)f.GetValue(value);
                    if (v == null && !typeof(Asn1Choice).IsAssignableFrom(f.FieldType))
                        f.SetValue(value, v = Empty(f.FieldType));
                    if (v != null)
                        Complete(v);
                }
            }
            else
            {
                FieldInfo elements = value.GetType().GetField("elements");
                if (elements != null)
                {
                    var list = (Array)elements.GetValue(value);
                    if (list == null)
                        elements.SetValue(value, list = Array.CreateInstance(elements.FieldType.GetElementType(), 0));
                    foreach (Asn1Type v in list)
                        if (v != null) Complete(v);
                }
            }
            return value;
        }

        private static Asn1Type Empty(Type t)
        {
            if (t == typeof(Asn1UTF8String)) return new Asn1UTF8String("");
            if (typeof(Asn1Enumerated).IsAssignableFrom(t)) return (Asn1Type)Activator.CreateInstance(t, 0);
            if (typeof(Asn1Integer).IsAssignableFrom(t)) return new Asn1Integer(0);
            if (typeof(Asn1Boolean).IsAssignableFrom(t)) return new Asn1Boolean(false);
            if (typeof(Asn1Real).IsAssignableFrom(t)) return (Asn1Type)Activator.CreateInstance(t, 0.0);
            if (t == typeof(Asn1OctetString)) return new Asn1OctetString(new byte[0]);
            return New(t);
        }

        #region helpers of the handlers
        internal static Asn1UTF8String S(string s) { return new Asn1UTF8String(s ?? ""); }
        internal static string T(Asn1UTF8String s) { return s == null ? "" : s.mValue ?? ""; }
        internal static List<string> L(UTF8StringList l) { return l == null || l.elements == null ? new List<string>() : l.elements.Select(T).ToList(); }
        internal static UTF8StringList L(IEnumerable<string> l) { return new UTF8StringList(l.Select(S).ToArray()); }
        internal static double Now { get { return DateTime.UtcNow.ToOADate(); } }

        /// <summary>Optional parameters as a dictionary of their string or integer values.</summary>
        internal static Dictionary<string, string> Params(AsnOptionalParameters p)
        {
            var d = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            if (p != null && p.elements != null)
                foreach (var e in p.elements)
                    d[T(e.key)] = e.value_ == null || e.value_.GetElement() == null ? "" :
                        e.value_.GetElement() is Asn1UTF8String ? T((Asn1UTF8String)e.value_.GetElement()) :
                        e.value_.GetElement() is Asn1Integer ? ((Asn1Integer)e.value_.GetElement()).mValue.ToString() : "";
            return d;
        }

        internal static AsnOptionalParameters Params(params object[] keyValues)
        {
            var list = new List<AsnOptionalParam>();
            for (int i = 0; i + 1 < keyValues.Length; i += 2)
            {
                var c = new AsnOptionalParamChoice();
                if (keyValues[i + 1] is string) c.Set_stringdata(S((string)keyValues[i + 1]));
                else c.Set_integerdata(new Asn1Integer(Convert.ToInt64(keyValues[i + 1])));
                list.Add(new AsnOptionalParam(S((string)keyValues[i]), c));
            }
            return new AsnOptionalParameters(list.ToArray());
        }

        /// <summary>
        /// The password check of SIMPLE_CRYPT: the client sends the password encrypted with the
        /// session's challenge (AES-256, key and IV from the SHA-256 of the challenge, Base64).
        /// </summary>
        internal static string Crypt(string text, string key)
        {
            byte[] hash;
            using (SHA256 sha = SHA256.Create())
                hash = sha.ComputeHash(Encoding.UTF8.GetBytes(key ?? ""));
            using (Aes aes = Aes.Create())
            {
                aes.Key = hash;
                aes.IV = hash.Take(16).ToArray();
                byte[] data = Encoding.UTF8.GetBytes(text ?? "");
                using (ICryptoTransform enc = aes.CreateEncryptor())
                    return Convert.ToBase64String(enc.TransformFinalBlock(data, 0, data.Length));
            }
        }
        #endregion
    }
}
