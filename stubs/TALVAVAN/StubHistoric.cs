// Stand-in for the call history of the agent-desktop server behind the TALVAVAN interop (see StubServer.cs):
// one entry per ended call of the agent phone. Events go out through IHistoricEvents_EventProvider and
// IHistoricEvents_SinkHelper.
using System;
using System.Collections.Generic;
using System.Linq;

namespace TALVAVAN.Stub
{
    public class StubHistoricItem : HistoricItem
    {
        public int IdHigh { get; internal set; }
        public int IdLow { get; internal set; }
        public string CallingDevice { get; internal set; }
        public string CalledDevice { get; internal set; }
        public DateTime Started { get; internal set; }
        public DateTime Ended { get; internal set; }

        public override string ToString()
        {
            return IdHigh + ":" + IdLow + " " + CallingDevice + " -> " + CalledDevice + " " + Started.ToString("HH:mm:ss") + "-" + Ended.ToString("HH:mm:ss");
        }
    }

    public class StubHistoric : ComStandIns.ConnectionPointContainer, Historic
    {
        readonly List<StubHistoricItem> items = new List<StubHistoricItem>();
        long lastId;
        int lastRequest;

        internal StubHistoric() : base(typeof(IHistoricEvents))
        {
        }

        internal void Add(string callingDevice, string calledDevice, DateTime started)
        {
            lastId++;
            var item = new StubHistoricItem { IdHigh = (int)(lastId >> 32), IdLow = (int)lastId, CallingDevice = callingDevice, CalledDevice = calledDevice, Started = started, Ended = DateTime.Now };
            items.Add(item);
            Raise<IHistoricEvents>(s => s.OnHistoNewItem(item));
        }

        public HistoricItem GetItemByIndex(int nIndex)
        {
            return nIndex >= 0 && nIndex < items.Count ? items[nIndex] : null;
        }

        public HistoricItem GetItemById(int IdHigh, int IdLow)
        {
            return items.FirstOrDefault(i => i.IdHigh == IdHigh && i.IdLow == IdLow);
        }

        // Answers with a request id; OnRequestStatus tells how the request ended.
        public int RemoveItem(int IdHigh, int IdLow)
        {
            int request = ++lastRequest;
            var item = (StubHistoricItem)GetItemById(IdHigh, IdLow);
            if (item != null)
            {
                items.Remove(item);
                Raise<IHistoricEvents>(s => s.OnHistoDeleteItem(IdHigh, IdLow));
            }
            TServerErrorTypes status = item != null ? TServerErrorTypes.RALLAREX_TSERVER_SUCCESS : TServerErrorTypes.RALLAREX_TSERVER_INVALID_PARAMETER;
            Raise<IHistoricEvents>(s => s.OnRequestStatus(request, status));
            return request;
        }

        public event IHistoricEvents_OnHistoNewItemEventHandler OnHistoNewItem { add { Events<IHistoricEvents_Event>().OnHistoNewItem += value; } remove { Unsubscribe(() => Events<IHistoricEvents_Event>().OnHistoNewItem -= value); } }
        public event IHistoricEvents_OnHistoChangeItemEventHandler OnHistoChangeItem { add { Events<IHistoricEvents_Event>().OnHistoChangeItem += value; } remove { Unsubscribe(() => Events<IHistoricEvents_Event>().OnHistoChangeItem -= value); } }
        public event IHistoricEvents_OnHistoDeleteItemEventHandler OnHistoDeleteItem { add { Events<IHistoricEvents_Event>().OnHistoDeleteItem += value; } remove { Unsubscribe(() => Events<IHistoricEvents_Event>().OnHistoDeleteItem -= value); } }
        public event IHistoricEvents_OnRequestStatusEventHandler OnRequestStatus { add { Events<IHistoricEvents_Event>().OnRequestStatus += value; } remove { Unsubscribe(() => Events<IHistoricEvents_Event>().OnRequestStatus -= value); } }
    }
}
