// Stand-in for the fiscal printer's control (a device): a managed connection point container with
// one connection point, for the control's event interface, that keeps the advised sinks and raises
// FPError to them. Written from what Interop.EpsonFP2's event provider calls; no printer is driven.

using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace EpsonFP2
{
    public class EpsonFPControl : IConnectionPointContainer
    {
        // IID of the control's event interface, which the event provider asks for.
        public static readonly Guid EventsIid = new Guid("3114DFF4-AE2A-483E-B487-6735FEBE9459");

        internal const int CONNECT_E_NOCONNECTION = unchecked((int)0x80040200);
        internal const int CONNECT_E_CANNOTCONNECT = unchecked((int)0x80040202);

        private readonly EventsConnectionPoint _events;

        public EpsonFPControl()
        {
            _events = new EventsConnectionPoint(this);
        }

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            if (riid != EventsIid)
            {
                ppCP = null;
                throw new COMException("The control has no connection point for " + riid, CONNECT_E_NOCONNECTION);
            }
            ppCP = _events;
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum)
        {
            throw new NotImplementedException();
        }

        // Raises FPError on the printer's side: every advised sink gets it, in the order advised,
        // with the arguments by reference as a sink may change them.
        public void RaiseFPError(ref short a, ref int b)
        {
            _events.RaiseFPError(ref a, ref b);
        }

        private sealed class EventsConnectionPoint : IConnectionPoint
        {
            private readonly EpsonFPControl _owner;
            private readonly List<KeyValuePair<int, object>> _sinks = new();
            private int _lastCookie;

            public EventsConnectionPoint(EpsonFPControl owner)
            {
                _owner = owner;
            }

            public void GetConnectionInterface(out Guid pIID)
            {
                pIID = EventsIid;
            }

            public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC)
            {
                ppCPC = _owner;
            }

            public void Advise(object pUnkSink, out int pdwCookie)
            {
                // A sink is called late-bound by the event's name, as through IDispatch; one
                // without FPError can't take the events.
                if (pUnkSink?.GetType().GetMethod("FPError") == null)
                {
                    pdwCookie = 0;
                    throw new COMException("The sink doesn't take the control's events", CONNECT_E_CANNOTCONNECT);
                }
                lock (_sinks)
                {
                    pdwCookie = ++_lastCookie;
                    _sinks.Add(new KeyValuePair<int, object>(pdwCookie, pUnkSink));
                }
            }

            public void Unadvise(int dwCookie)
            {
                lock (_sinks)
                {
                    int index = _sinks.FindIndex(s => s.Key == dwCookie);
                    if (index < 0)
                        throw new COMException("No sink is advised with cookie " + dwCookie, CONNECT_E_NOCONNECTION);
                    _sinks.RemoveAt(index);
                }
            }

            public void EnumConnections(out IEnumConnections ppEnum)
            {
                throw new NotImplementedException();
            }

            public void RaiseFPError(ref short a, ref int b)
            {
                object[] sinks;
                lock (_sinks)
                    sinks = _sinks.Select(s => s.Value).ToArray();
                foreach (object sink in sinks)
                {
                    object[] args = { a, b };
                    sink.GetType().InvokeMember("FPError", System.Reflection.BindingFlags.InvokeMethod, null, sink, args);
                    a = (short)args[0];
                    b = (int)args[1];
                }
            }
        }
    }
}
