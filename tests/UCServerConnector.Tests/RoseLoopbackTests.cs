/*
 * Tests of the ROSE client as SrvConnection stacks it, run over a real TCP loopback against a
 * PeerProtocol whose OnInvoke runs a handler each test supplies. The constructor opens a listener
 * on a free port, and Connect joins the client to it and stacks transport, framing and protocol on
 * both ends. The tests then check that invokes come back as result, error or reject, and that
 * messages from the peer raise the client's events. Dispose stops both protocols and closes the
 * sockets.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Com.Garlabex.Asn1.Runtime;
using ENetASNLibV4;
using ENetCLRLib;
using UCServerStandIn;
using Xunit;

namespace UCServerConnector.Tests
{
    /// <summary>The peer's ROSE endpoint; OnInvoke runs the handler the test gives.</summary>
    internal class PeerProtocol : SnaccROSEBase
    {
        /// <summary>
        /// By default every incoming operation is rejected as unknown.
        /// </summary>
        public Func<PeerProtocol, InvokePDU, long> Handler = (p, i) => ROSE_REJECT_UNKNOWNOPERATION;

        public override long OnInvoke(InvokePDU pinvoke)
        {
            return Handler(this, pinvoke);
        }

        /// <summary>
        /// Builds T through a constructor that takes a single object array (here an empty one),
        /// then BER-decodes the invoke's raw argument bytes into it.
        /// </summary>
        public static T Argument<T>(InvokePDU invoke) where T : Asn1Type
        {
            var argument = (T)Activator.CreateInstance(typeof(T), new object[] { new object[0] });
            argument.Decode(new Asn1BerDecodeBuffer(invoke.argument.mValue));
            return argument;
        }
    }

    /// <summary>
    /// ENetROSEInterfaceROSEImpl as SrvConnection stacks it (TransportLayer_TCP, ENetAsnFraming)
    /// against a ROSE peer on 127.0.0.1.
    /// </summary>
    public sealed class RoseLoopbackTests : IDisposable
    {
        /// <summary>
        /// Port 0 lets the system choose a free port, which the constructor reads back from
        /// LocalEndpoint.
        /// </summary>
        private readonly TcpListener m_listener = new TcpListener(IPAddress.Loopback, 0);
        private readonly TransportLayer_TCP m_clientTransport;
        private readonly ENetROSEInterfaceROSEImpl m_client = new ENetROSEInterfaceROSEImpl();
        private readonly PeerProtocol m_peer = new PeerProtocol();
        private TransportLayer_TCP m_peerTransport;

        public RoseLoopbackTests()
        {
            m_listener.Start();
            m_clientTransport = new TransportLayer_TCP("127.0.0.1", ((IPEndPoint)m_listener.LocalEndpoint).Port);
        }

        /// <summary>
        /// Wires incoming data from transport through framing to the protocol and outgoing data
        /// from protocol through framing to transport, then starts processing once the sinks are
        /// set.
        /// </summary>
        private static void Stack(TransportLayer_TCP transport, SnaccROSEBase protocol)
        {
            var framing = new ENetAsnFraming();
            framing.transportLayer = transport;
            protocol.transportLayer = framing;
            transport.dataSink = framing;
            framing.dataSink = protocol;
            framing.StartProcessing();
            transport.StartProcessing();
        }

        private void Connect()
        {
            // Connect returns 0 on success. The accept must follow it, because AcceptSocket blocks
            // until a client connects.
            Assert.Equal(0, m_clientTransport.Connect());
            m_peerTransport = new AcceptedTransport(m_listener.AcceptSocket());
            Stack(m_clientTransport, m_client);
            Stack(m_peerTransport, m_peer);
        }

        /// <summary>
        /// m_peerTransport is null when Connect never ran, so it is disconnected only if it exists.
        /// </summary>
        public void Dispose()
        {
            m_client.StopProcessing();
            m_peer.StopProcessing();
            m_clientTransport.Disconnect();
            if (m_peerTransport != null) m_peerTransport.Disconnect();
            m_listener.Stop();
        }

        [Fact]
        public void InvokeGetsItsResultErrorOrReject()
        {
            // The called number selects the reply: busy returns error value 7, unknown is
            // rejected, and anything else returns from>to as the connection id.
            m_peer.Handler = (p, invoke) =>
            {
                var argument = PeerProtocol.Argument<AsnCtiMakeCallArgument>(invoke);
                if (argument.u8sToPhoneNumber.mValue == "busy")
                    p.InvokeParseResult(SnaccROSEBase.InvokeResult.returnError, (int)invoke.operationValue.mValue, invoke.invokeID,
                        new AsnCtiMakeCallResult(), new AsnCtiMakeCallError(7));
                else if (argument.u8sToPhoneNumber.mValue == "unknown")
                    return SnaccROSEBase.ROSE_REJECT_UNKNOWNOPERATION;
                else
                    p.InvokeParseResult(SnaccROSEBase.InvokeResult.returnResult, (int)invoke.operationValue.mValue, invoke.invokeID,
                        new AsnCtiMakeCallResult(argument.u8sFromLinePhoneNumber.mValue + ">" + argument.u8sToPhoneNumber.mValue));
                // This is reached only on the result and error paths, checking that the client
                // sent the CtiMakeCall operation.
                Assert.Equal((long)ENetUCOperation.CtiMakeCall, invoke.operationValue.mValue);
                return SnaccROSEBase.ROSE_NOERROR;
            };
            Connect();

            var result = new AsnCtiMakeCallResult();
            var error = new AsnCtiMakeCallError();
            Assert.Equal(SnaccROSEBase.ROSE_NOERROR, m_client.Invoke_asnCtiMakeCall(new AsnCtiMakeCallArgument("201", "0301234", 1L), result, error, 5000));
            // From 201 and 0301234, the peer's handler returns 201>0301234.
            Assert.Equal("201>0301234", result.u8sConnectionID.mValue);

            Assert.Equal(SnaccROSEBase.ROSE_ERROR, m_client.Invoke_asnCtiMakeCall(new AsnCtiMakeCallArgument("201", "busy", 1L), result, error, 5000));
            Assert.Equal(7, error.mValue);

            // The reject returned by the peer's handler comes back to the caller as the invoke's
            // return code.
            Assert.Equal(SnaccROSEBase.ROSE_REJECT_UNKNOWNOPERATION,
                m_client.Invoke_asnCtiMakeCall(new AsnCtiMakeCallArgument("201", "unknown", 1L), result, error, 5000));
        }

        [Fact]
        public void ServerMessageRaisesItsEventAndAnUnknownOneIsRejected()
        {
            var received = new ManualResetEventSlim();
            AsnJournalEntryChangedArgument changed = null;
            // The handler is attached before Connect, so the event cannot arrive before anyone is
            // listening.
            m_client.JournalEntryChanged += (sender, argument) => { changed = argument; received.Set(); };
            Connect();

            var entry = new AsnNetDatabaseJournal { u8sConnectionID = new Asn1UTF8String("c-17"), iDurationConnected = new Asn1Integer(0) };
            // AsnEvent returns 0 once the event has been sent. Its arrival is then awaited for up
            // to five seconds.
            Assert.Equal(0, m_peer.AsnEvent(new AsnJournalEntryChangedArgument(1, entry), (int)ENetUCOperation.JournalEntryChanged));
            Assert.True(received.Wait(5000));
            Assert.Equal("c-17", changed.journalEntry.u8sConnectionID.mValue);
            Assert.Equal(1, changed.iFlags.mValue);

            // A request the client does not serve comes back rejected.
            Assert.Equal(SnaccROSEBase.ROSE_REJECT_UNKNOWNOPERATION, m_peer.AsnInvoke(new AsnCtiMakeCallArgument("201"),
                new AsnCtiMakeCallResult(), new AsnRequestError(), 5000, (int)ENetUCOperation.CtiMakeCall));
        }
    }
}
