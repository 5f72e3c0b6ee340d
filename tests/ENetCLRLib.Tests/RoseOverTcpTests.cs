/*
 * Runs two ROSE endpoints over real loopback TCP and checks invokes, results, errors, rejects,
 * timeouts, one-way events, BER framing across reads, connection state and the switch to TLS. Each
 * side is built as TCP transport, then ENetAsnFraming, then SnaccROSEBase. Received bytes go up
 * through the dataSink links, and sends go down through the transportLayer links. Some tests
 * replace the peer with the raw accepted socket, so the test can write hand-built bytes, split
 * writes as it likes, or read what the client sends. Every test gets a new instance, and so its
 * own listener on an ephemeral port; Dispose tears it down.
 */
using System;
using System.Collections.Concurrent;
using System.Net;
using System.Net.Sockets;
using System.Linq;
using System.Threading;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;
using Jallavik.Shared.Common;
using Xunit;

namespace ENetCLRLib.Tests
{
    /// <summary>A ROSE endpoint whose OnInvoke runs the handler the test gives.</summary>
    internal class TestProtocol : SnaccROSEBase
    {
        /// <summary>
        /// By default every invoke is answered with an unknown-operation reject. Tests assign their
        /// own handler before Connect.
        /// </summary>
        public Func<TestProtocol, InvokePDU, long> Handler = (p, i) => ROSE_REJECT_UNKNOWNOPERATION;
        /// <summary>
        /// Each received invoke is queued before the handler runs, so a test can wait on it with
        /// Take or TryTake and a timeout.
        /// </summary>
        public readonly BlockingCollection<InvokePDU> Invokes = new BlockingCollection<InvokePDU>();

        public Action ResultHook = () => { };

        public override long OnInvoke(InvokePDU pinvoke)
        {
            Invokes.Add(pinvoke);
            return Handler(this, pinvoke);
        }

        public override void OnResultMessage(ReturnResultPDU presult)
        {
            // Runs on the result path and lets a test delay the handling of an answer.
            ResultHook();
        }
    }

    /// <summary>The peer's transport: TransportLayer_TCP over a socket the listener accepted.</summary>
    internal class AcceptedTransport : TransportLayer_TCP
    {
        /// <summary>
        /// The base constructor needs a host and a port, but Connect is never called. The accepted
        /// socket is put in its place and the status is set to connected.
        /// </summary>
        public AcceptedTransport(Socket socket) : base("127.0.0.1", ((IPEndPoint)socket.LocalEndPoint).Port)
        {
            m_TcpSocket = socket;
            m_eStatus = E_STATUSTYP.CONNECTED;
        }
    }

    /// <summary>
    /// A client and a peer on 127.0.0.1, each stacked as SrvConnection stacks it:
    /// TransportLayer_TCP, ENetAsnFraming, SnaccROSEBase.
    /// </summary>
    public sealed class RoseOverTcpTests : IDisposable
    {
        private readonly TcpListener m_listener;
        private readonly TransportLayer_TCP m_clientTransport;
        private readonly TestProtocol m_client = new TestProtocol();
        private TransportLayer_TCP m_peerTransport;
        private readonly TestProtocol m_peer = new TestProtocol();
        private Socket m_rawPeer;

        public RoseOverTcpTests()
        {
            // Port 0 lets the system choose a free port, which the client transport then reads
            // from LocalEndpoint.
            m_listener = new TcpListener(IPAddress.Loopback, 0);
            m_listener.Start();
            m_clientTransport = new TransportLayer_TCP(new UCAddressInformation("127.0.0.1", "", "localhost",
                ((IPEndPoint)m_listener.LocalEndpoint).Port, AddressFamily.InterNetwork));
        }

        /// <summary>
        /// Links both directions: incoming bytes go transport to framing to protocol, and outgoing
        /// bytes go protocol to framing to transport. Only framing processing starts here; the
        /// transport's reading is started by the caller after this returns.
        /// </summary>
        private static ENetAsnFraming Stack(TransportLayer_TCP transport, SnaccROSEBase protocol)
        {
            var framing = new ENetAsnFraming();
            framing.transportLayer = transport;
            protocol.transportLayer = framing;
            transport.dataSink = framing;
            framing.dataSink = protocol;
            framing.StartProcessing();
            return framing;
        }

        /// <summary>Connects the client; the peer is a ROSE endpoint, or a raw socket.</summary>
        private void Connect(bool rosePeer = true)
        {
            // Connect returns 0 on success. The listener has queued the connection, so
            // AcceptSocket returns without waiting for a new one.
            Assert.Equal(0, m_clientTransport.Connect());
            m_rawPeer = m_listener.AcceptSocket();
            Stack(m_clientTransport, m_client);
            // Reading starts only after the sinks are linked, so the first received bytes have
            // somewhere to go.
            m_clientTransport.StartProcessing();
            if (rosePeer)
            {
                m_peerTransport = new AcceptedTransport(m_rawPeer);
                Stack(m_peerTransport, m_peer);
                m_peerTransport.StartProcessing();
            }
        }

        /// <summary>
        /// The protocols stop first, which releases any caller still waiting in AsnInvoke. Then
        /// each socket is closed once: through the peer transport if there is one, or else
        /// directly.
        /// </summary>
        public void Dispose()
        {
            m_client.StopProcessing();
            m_peer.StopProcessing();
            m_clientTransport.Disconnect();
            if (m_peerTransport != null)
                m_peerTransport.Disconnect();
            else if (m_rawPeer != null)
                m_rawPeer.Close();
            m_listener.Stop();
        }

        /// <summary>
        /// The invoke argument is an open type holding a complete BER element, so it is decoded
        /// with its own tag.
        /// </summary>
        private static string Utf8Argument(InvokePDU invoke)
        {
            var value = new Asn1UTF8String();
            value.Decode(new Asn1BerDecodeBuffer(invoke.argument.mValue));
            return value.mValue;
        }

        [Fact]
        public void Invoke_ResultReachesWaitingCaller()
        {
            m_peer.Handler = (p, invoke) =>
            {
                // Answers on the same invoke ID and operation, echoing the argument in upper case,
                // so the client can match the answer to its waiting call.
                p.InvokeParseResult(SnaccROSEBase.InvokeResult.returnResult, (int)invoke.operationValue.mValue,
                    invoke.invokeID, new Asn1UTF8String(Utf8Argument(invoke).ToUpperInvariant()));
                return SnaccROSEBase.ROSE_NOERROR;
            };
            Connect();

            var result = new Asn1UTF8String();
            // The arguments are the argument, the result and error objects to fill, a timeout in
            // milliseconds and the operation number. The call blocks until an answer or the
            // timeout.
            long rc = m_client.AsnInvoke(new Asn1UTF8String("hello ümlaut"), result, new Asn1Integer(), 5000, 17);

            Assert.Equal(SnaccROSEBase.ROSE_NOERROR, rc);
            Assert.Equal("HELLO ÜMLAUT", result.mValue);
            InvokePDU received = m_peer.Invokes.Take();
            Assert.Equal(17, received.operationValue.mValue);
            // A plain invoke carries no linked ID.
            Assert.Null(received.linkedID);
        }

        [Fact]
        public void Invoke_ErrorResultIsDecodedIntoError()
        {
            m_peer.Handler = (p, invoke) =>
            {
                // A returnError with error value 42. The client decodes it into the error object
                // it passed in, not into the result.
                p.InvokeParseResult(SnaccROSEBase.InvokeResult.returnError, 5, invoke.invokeID,
                    new Asn1UTF8String(), new Asn1Enumerated(42));
                return SnaccROSEBase.ROSE_NOERROR;
            };
            Connect();

            var error = new Asn1Enumerated();
            long rc = m_client.AsnInvoke(new Asn1Integer(1), new Asn1UTF8String(), error, 5000, 5);

            Assert.Equal(SnaccROSEBase.ROSE_ERROR, rc);
            // The ROSE error code and PROTOCOLERROR_ERRORRESPONSE share one numeric value, so
            // callers can test either one.
            Assert.Equal(E_PROTOCOLERROR.PROTOCOLERROR_ERRORRESPONSE, (E_PROTOCOLERROR)rc);
            Assert.Equal(42, error.mValue);
        }

        [Fact]
        public void Invoke_RejectedByPeer_MapsInvokeProblem()
        {
            // A handler that returns a reject code makes the peer send a reject, and the client's
            // AsnInvoke returns that same code. Operation 1 gives unknown operation, 2 gives
            // mistyped argument, and any other gives function missing.
            m_peer.Handler = (p, invoke) =>
                invoke.operationValue.mValue == 1 ? SnaccROSEBase.ROSE_REJECT_UNKNOWNOPERATION
                : invoke.operationValue.mValue == 2 ? SnaccROSEBase.ROSE_REJECT_MISTYPEDARGUMENT
                : SnaccROSEBase.ROSE_REJECT_FUNCTIONMISSING;
            Connect();

            Assert.Equal(SnaccROSEBase.ROSE_REJECT_UNKNOWNOPERATION,
                m_client.AsnInvoke(new Asn1Null(), new Asn1Null(), new Asn1Null(), 5000, 1));
            Assert.Equal(SnaccROSEBase.ROSE_REJECT_MISTYPEDARGUMENT,
                m_client.AsnInvoke(new Asn1Null(), new Asn1Null(), new Asn1Null(), 5000, 2));
            Assert.Equal(SnaccROSEBase.ROSE_REJECT_FUNCTIONMISSING,
                m_client.AsnInvoke(new Asn1Null(), new Asn1Null(), new Asn1Null(), 5000, 3));
        }

        [Fact]
        public void Invoke_UnansweredTimesOut_AndLateAnswerIsIgnored()
        {
            var release = new ManualResetEventSlim();
            m_peer.Handler = (p, invoke) =>
            {
                // Holds back the first answer until release is set or 5 seconds pass, well beyond
                // the client's 300 ms timeout.
                release.Wait(5000);
                p.InvokeParseResult(SnaccROSEBase.InvokeResult.returnResult, 1, invoke.invokeID, new Asn1Boolean(true));
                return SnaccROSEBase.ROSE_NOERROR;
            };
            Connect();

            var result = new Asn1Boolean();
            // The 300 ms timeout runs out first, so the call returns the timeout code, which also
            // equals E_PROTOCOLERROR_TIMEOUT.
            long rc = m_client.AsnInvoke(new Asn1Null(), result, new Asn1Null(), 300, 1);
            Assert.Equal(SnaccROSEBase.ROSE_TE_TIMEOUT, rc);
            Assert.Equal(E_PROTOCOLERROR.E_PROTOCOLERROR_TIMEOUT, (E_PROTOCOLERROR)rc);

            // Lets the late true answer for the first invoke ID go out. The second call sets the
            // result to true beforehand and expects false, so taking the late answer as its own
            // would fail the test.
            release.Set();
            m_peer.Handler = (p, invoke) =>
            {
                p.InvokeParseResult(SnaccROSEBase.InvokeResult.returnResult, 1, invoke.invokeID, new Asn1Boolean(false));
                return SnaccROSEBase.ROSE_NOERROR;
            };
            result.mValue = true;
            Assert.Equal(SnaccROSEBase.ROSE_NOERROR, m_client.AsnInvoke(new Asn1Null(), result, new Asn1Null(), 5000, 1));
            Assert.False(result.mValue);
        }

        [Fact]
        public void StopProcessing_AbortsWaitingInvoke()
        {
            m_peer.Handler = (p, invoke) => SnaccROSEBase.ROSE_NOERROR; // never answers
            Connect();

            long rc = -1;
            // Runs the call on its own thread with a 10-second timeout, so the test thread is free
            // to stop the protocol while the call waits.
            var caller = new Thread(() => rc = m_client.AsnInvoke(new Asn1Null(), new Asn1Null(), new Asn1Null(), 10000, 1));
            caller.Start();
            // Waits until the peer has the invoke, so the caller is surely blocked on an answer
            // before StopProcessing.
            m_peer.Invokes.Take();
            m_client.StopProcessing();
            Assert.True(caller.Join(5000));
            // A caller released by StopProcessing gets ROSE_REJECT_INVALID_ANSWER, not the timeout
            // code, and well within the 10 seconds.
            Assert.Equal(SnaccROSEBase.ROSE_REJECT_INVALID_ANSWER, rc);
        }

        [Fact]
        public void Event_OneWayInvokeReachesPeer()
        {
            m_peer.Handler = (p, invoke) => SnaccROSEBase.ROSE_NOERROR;
            Connect();

            // An event needs no answer; NOERROR here only means it was sent.
            long rc = m_client.AsnEvent(new Asn1UTF8String("presence changed"), 99);

            Assert.Equal(SnaccROSEBase.ROSE_NOERROR, rc);
            InvokePDU received;
            Assert.True(m_peer.Invokes.TryTake(out received, 5000));
            Assert.Equal(99, received.operationValue.mValue);
            Assert.Equal("presence changed", Utf8Argument(received));
        }

        [Fact]
        public void ConnectionState_EventsAndStatus()
        {
            var connected = new ManualResetEventSlim();
            var disconnected = new ManualResetEventSlim();
            ConnectionStateEventArgs disconnectArgs = null;
            IConnectionState state = m_clientTransport;
            state.ConnectEvent += (s, e) => connected.Set();
            state.DisconnectEvent += (s, e) => { disconnectArgs = e; disconnected.Set(); };

            Assert.Equal(E_STATUSTYP.DISCONNECTED, m_clientTransport.GetStatus());
            Connect(rosePeer: false);
            // ConnectEvent has already fired by the time Connect returns.
            Assert.True(connected.IsSet);
            Assert.Equal(E_STATUSTYP.CONNECTED, m_clientTransport.GetStatus());

            // The peer closes both directions, so the client's reader reaches the end of the
            // stream and raises DisconnectEvent.
            m_rawPeer.Shutdown(SocketShutdown.Both);
            m_rawPeer.Close();

            Assert.True(disconnected.Wait(5000));
            Assert.Equal(E_STATUSTYP.CLOSED, m_clientTransport.GetStatus());
            // After the close, the test expects a send through the framing layer to return 1
            // rather than 0.
            Assert.Equal(1, m_client.transportLayer.Send(new byte[] { 0x30, 0x00 }));
            Assert.False(disconnectArgs.AddressInformation.bIsValid);
        }

        [Fact]
        public void Connect_RefusedPortReportsError()
        {
            int port = ((IPEndPoint)m_listener.LocalEndpoint).Port;
            // With the listener stopped, nothing listens on that port, so the connect is refused.
            m_listener.Stop();
            var transport = new TransportLayer_TCP("127.0.0.1", port);
            Assert.NotEqual(0, transport.Connect());
            Assert.Equal(E_STATUSTYP.DISCONNECTED, transport.GetStatus());
            Assert.False(string.IsNullOrEmpty(transport.GetLastErrorString()));
        }

        [Fact]
        public void Send_OnClosedSocketReportsFailure()
        {
            Connect(rosePeer: false);
            var transport = new AcceptedTransport(m_rawPeer);
            // The socket is closed under the transport, so Send must report the failure and record
            // error text.
            m_rawPeer.Close();
            Assert.NotEqual(0, transport.Send(new byte[] { 0x30, 0x00 }));
            Assert.False(string.IsNullOrEmpty(transport.GetLastErrorString()));
        }

        private static byte[] EncodeInvoke(long invokeId, long operation, string argument)
        {
            var buffer = new Asn1BerEncodeBuffer();
            // The argument is encoded first. The open type then takes it over and empties the
            // buffer, so the same buffer can hold the whole RosePDU afterwards.
            new Asn1UTF8String(argument).Encode(buffer, true);
            var pdu = new RosePDU();
            pdu.Set_invokePDU(new InvokePDU(new InvokeIDType(invokeId), null, new Asn1Integer(operation), new Asn1OpenType(buffer)));
            pdu.Encode(buffer, true);
            return buffer.MsgCopy;
        }

        [Fact]
        public void Framing_MessagesSplitAcrossAndJoinedWithinReads()
        {
            m_client.Handler = (p, invoke) => SnaccROSEBase.ROSE_NOERROR;
            Connect(rosePeer: false);

            byte[] first = EncodeInvoke(1, 10, "first");
            // A 300-character argument makes the PDU longer than 255 bytes, so its length takes
            // 0x82 and two more length octets.
            byte[] second = EncodeInvoke(2, 11, new string('x', 300));   // long-form length 0x82
            byte[] third = EncodeInvoke(3, 12, "third");
            Assert.Equal(0x82, second[1]);

            // first and the head of second in one write, the rest of second and third later
            var chunk1 = new byte[first.Length + 4];
            first.CopyTo(chunk1, 0);
            Array.Copy(second, 0, chunk1, first.Length, 4);
            m_rawPeer.Send(chunk1);
            // The pause makes it likely that the first chunk arrives as a read of its own.
            Thread.Sleep(200);
            m_rawPeer.Send(second, 4, second.Length - 4, SocketFlags.None);
            m_rawPeer.Send(third);

            // Results are keyed by invoke ID, so each argument is checked against the message that
            // carried it.
            var seen = new System.Collections.Generic.Dictionary<long, string>();
            for (int i = 0; i < 3; i++)
            {
                InvokePDU invoke;
                Assert.True(m_client.Invokes.TryTake(out invoke, 5000));
                seen[invoke.invokeID.mValue] = Utf8Argument(invoke);
            }
            Assert.Equal("first", seen[1]);
            Assert.Equal(new string('x', 300), seen[2]);
            Assert.Equal("third", seen[3]);
        }

        [Fact]
        public void MalformedInvoke_DrawsRejectWithItsInvokeId()
        {
            Connect(rosePeer: false);
            // Invoke ID 7 with nothing after it.
            m_rawPeer.Send(new byte[] { 0xA1, 0x03, 0x02, 0x01, 0x07 });   // invoke 7 without its operation

            // Without this, a missing reject would block the test for good.
            m_rawPeer.ReceiveTimeout = 5000;
            var received = new byte[256];
            int count = m_rawPeer.Receive(received);
            var pdu = new RosePDU();
            pdu.Decode(new Asn1BerDecodeBuffer(received.Take(count).ToArray()));
            var reject = (RejectPDU)pdu.GetElement();
            Assert.Equal(7, ((InvokeIDType)reject.invokedID.GetElement()).mValue);
            // A reject names the failing invoke by its ID and gives mistypedArgument as the
            // problem.
            Assert.Equal(InvokeProblem.mistypedArgument, ((InvokeProblem)reject.problem.GetElement()).mValue);
        }

        [Fact]
        public void StartTLS_SwitchesTheConnectionToTls()
        {
            m_client.Handler = (p, invoke) => SnaccROSEBase.ROSE_NOERROR;
            Connect(rosePeer: false);

            // as SrvConnection.CheckStartTLS: reading pauses after the next message (the answer
            // to the StartTLS request), then the client authenticates the server
            Assert.Equal(0, m_clientTransport.PrepareStartTLS(true));
            m_rawPeer.Send(EncodeInvoke(1, 10, "plain"));
            InvokePDU invoke;
            Assert.True(m_client.Invokes.TryTake(out invoke, 5000));
            Assert.Equal("plain", Utf8Argument(invoke));

            // A test certificate next to the test assembly, opened with its password. The raw peer
            // acts as the TLS server.
            var certificate = new System.Security.Cryptography.X509Certificates.X509Certificate2(
                System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(RoseOverTcpTests).Assembly.Location), "localhost.pfx"), "test");
            var ssl = new System.Net.Security.SslStream(new NetworkStream(m_rawPeer));
            // The server handshake runs on another task, because StartTLS blocks until both sides
            // finish.
            var server = System.Threading.Tasks.Task.Run(() => ssl.AuthenticateAsServer(certificate));

            // With false, the server certificate is not validated, so the self-signed certificate
            // is accepted and StartTLS returns 0.
            Assert.Equal(0, m_clientTransport.StartTLS(false));   // self-signed: not validated
            Assert.True(server.Wait(10000));
            Assert.True(m_clientTransport.UseTLS);
            Assert.True(ssl.IsEncrypted);

            byte[] secret = EncodeInvoke(2, 11, "secret");
            // After the switch, the client must read through TLS. Writing on the SslStream and
            // getting the invoke back proves that reading went on over the new stream.
            ssl.Write(secret, 0, secret.Length);
            Assert.True(m_client.Invokes.TryTake(out invoke, 5000));
            Assert.Equal("secret", Utf8Argument(invoke));

            Assert.Equal(SnaccROSEBase.ROSE_NOERROR, m_client.AsnEvent(new Asn1UTF8String("over tls"), 12));
            var received = new byte[4096];
            int count = ssl.Read(received, 0, received.Length);
            var pdu = new RosePDU();
            pdu.Decode(new Asn1BerDecodeBuffer(received.Take(count).ToArray()));
            // The client's send also goes through TLS: the peer decrypts it and finds an
            // invokePDU.
            Assert.Equal((int)ROSEMessageType.invokePDU, pdu.ChoiceID);
            Assert.Equal("over tls", Utf8Argument((InvokePDU)pdu.GetElement()));
        }

        [Fact]
        public void StartTLS_ValidatedRejectsUntrustedCertificate()
        {
            m_client.Handler = (p, invoke) => SnaccROSEBase.ROSE_NOERROR;
            Connect(rosePeer: false);
            m_clientTransport.PrepareStartTLS(true);
            m_rawPeer.Send(EncodeInvoke(1, 10, "plain"));
            Assert.True(m_client.Invokes.TryTake(out _, 5000));
            var certificate = new System.Security.Cryptography.X509Certificates.X509Certificate2(
                System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(RoseOverTcpTests).Assembly.Location), "localhost.pfx"), "test");
            var ssl = new System.Net.Security.SslStream(new NetworkStream(m_rawPeer));
            // The server side will fail once the client rejects the certificate. Its exception is
            // swallowed so that only the client's result is asserted.
            var server = System.Threading.Tasks.Task.Run(() => { try { ssl.AuthenticateAsServer(certificate); } catch (Exception) { } });

            // With validation on, the self-signed certificate is refused: StartTLS returns -1 and
            // the error text says the certificate is not valid.
            Assert.Equal(-1, m_clientTransport.StartTLS(true));
            Assert.Contains("not valid", m_clientTransport.GetLastErrorString());
        }

        [Fact]
        public void StartTLS_PauseAskedWhileAnswerIsHandledAppliesToNextRead()
        {
            m_client.Handler = (p, invoke) => SnaccROSEBase.ROSE_NOERROR;
            // the receive thread is still handing on the answer when the caller asks for the pause
            m_client.ResultHook = () => Thread.Sleep(300);
            Connect(rosePeer: false);

            var caller = System.Threading.Tasks.Task.Run(() =>
            {
                long rc = m_client.AsnInvoke(new Asn1Null(), new Asn1Null(), new Asn1Null(), 5000, 1);
                m_clientTransport.PrepareStartTLS(true);
                return rc;
            });
            var request = new byte[256];
            // Reads the client's invoke from the raw socket to learn its invoke ID for the
            // hand-built answer.
            int count = m_rawPeer.Receive(request);
            var pdu = new RosePDU();
            pdu.Decode(new Asn1BerDecodeBuffer(request.Take(count).ToArray()));
            var invokeId = ((InvokePDU)pdu.GetElement()).invokeID;

            var buffer = new Asn1BerEncodeBuffer();
            // The result value is a NULL. The open type takes it over, which empties the buffer
            // for the ReturnResultPDU encoded next.
            Asn1Null.NULL_VALUE.Encode(buffer, true);
            var answer = new RosePDU();
            answer.Set_returnResultPDU(new ReturnResultPDU(invokeId, new ReturnResultPDU_aSeq(new Asn1Integer(1), new Asn1OpenType(buffer))));
            answer.Encode(buffer, true);
            m_rawPeer.Send(buffer.MsgCopy);
            Assert.Equal(SnaccROSEBase.ROSE_NOERROR, caller.Result);

            // the answer to the StartTLS request is still read
            m_rawPeer.Send(EncodeInvoke(2, 10, "starttls answer"));
            InvokePDU invoke;
            Assert.True(m_client.Invokes.TryTake(out invoke, 5000));
            Assert.Equal("starttls answer", Utf8Argument(invoke));
        }
    }
}
