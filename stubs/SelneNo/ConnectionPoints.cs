// Stand-in plumbing of a COM server's connection points, shared by the stand-ins in stubs/SelneNo and
// stubs/TALVAVAN (no COM runtime here). The interop's *_EventProvider finds a connection point by the
// IID of its event interface and advises its *_SinkHelper on it; raising an event calls every advised sink.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace ComStandIns
{
    public abstract class ConnectionPointContainer : IConnectionPointContainer
    {
        const int CONNECT_E_NOCONNECTION = unchecked((int)0x80040200);
        const int CONNECT_E_CANNOTCONNECT = unchecked((int)0x80040202);

        readonly Dictionary<Guid, ConnectionPoint> points = new Dictionary<Guid, ConnectionPoint>();
        readonly Dictionary<Type, object> providers = new Dictionary<Type, object>();

        protected ConnectionPointContainer(params Type[] sourceInterfaces)
        {
            foreach (Type source in sourceInterfaces)
                points.Add(source.GUID, new ConnectionPoint(this, source));
        }

        // The provider a COM runtime would make for the events of a coclass: the type that
        // ComEventInterface names on the *_Event interface, handed this object as its container.
        protected TEvents Events<TEvents>() where TEvents : class
        {
            lock (providers)
            {
                object provider;
                if (!providers.TryGetValue(typeof(TEvents), out provider))
                {
                    var attr = (ComEventInterfaceAttribute)typeof(TEvents).GetCustomAttributes(typeof(ComEventInterfaceAttribute), false)[0];
                    provider = Activator.CreateInstance(attr.EventProvider, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { this }, null);
                    providers.Add(typeof(TEvents), provider);
                }
                return (TEvents)provider;
            }
        }

        // The provider lets go of its connection point with Marshal.ReleaseComObject after the last
        // sink is unadvised; that takes only a COM wrapper and throws ArgumentException on this managed
        // connection point. The sink is already unadvised by then, so the removal has taken effect.
        protected static void Unsubscribe(Action remove)
        {
            try
            {
                remove();
            }
            catch (ArgumentException)
            {
            }
        }

        // Calls every sink advised on the connection point of TSink, in the order they were advised.
        protected void Raise<TSink>(Action<TSink> call)
        {
            foreach (object sink in points[typeof(TSink).GUID].Sinks())
                call((TSink)sink);
        }

        void IConnectionPointContainer.FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            ConnectionPoint point;
            if (!points.TryGetValue(riid, out point))
                throw new COMException("No connection point for " + riid, CONNECT_E_NOCONNECTION);
            ppCP = point;
        }

        void IConnectionPointContainer.EnumConnectionPoints(out IEnumConnectionPoints ppEnum)
        {
            throw new NotImplementedException();
        }

        sealed class ConnectionPoint : IConnectionPoint
        {
            readonly IConnectionPointContainer owner;
            readonly Type source;
            readonly SortedDictionary<int, object> sinks = new SortedDictionary<int, object>();
            int nextCookie = 1;

            public ConnectionPoint(IConnectionPointContainer owner, Type source)
            {
                this.owner = owner;
                this.source = source;
            }

            public object[] Sinks()
            {
                lock (sinks)
                    return sinks.Values.ToArray();
            }

            public void Advise(object pUnkSink, out int pdwCookie)
            {
                if (!source.IsInstanceOfType(pUnkSink))
                    throw new COMException("The sink does not implement " + source.Name, CONNECT_E_CANNOTCONNECT);
                lock (sinks)
                {
                    pdwCookie = nextCookie++;
                    sinks.Add(pdwCookie, pUnkSink);
                }
            }

            public void Unadvise(int dwCookie)
            {
                lock (sinks)
                {
                    if (!sinks.Remove(dwCookie))
                        throw new COMException("No sink with cookie " + dwCookie, CONNECT_E_NOCONNECTION);
                }
            }

            public void GetConnectionInterface(out Guid pIID)
            {
                pIID = source.GUID;
            }

            public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC)
            {
                ppCPC = owner;
            }

            public void EnumConnections(out IEnumConnections ppEnum)
            {
                throw new NotImplementedException();
            }
        }
    }
}
