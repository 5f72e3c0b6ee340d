// Stand-in for the voice recorder control of the agent-desktop server behind the TALVAVAN interop
// (see StubServer.cs); no recorder is behind it. Recording is possible while the agent phone has an
// established call. Events go out through INiceRecorderEvents_EventProvider and INiceRecorderEvents_SinkHelper.
namespace TALVAVAN.Stub
{
    public class StubNiceRecorder : ComStandIns.ConnectionPointContainer, NiceRecorder
    {
        const short Failed = (short)TServerErrorTypes.RALLAREX_TSERVER_INVALID_REQUEST;
        bool callEstablished;

        internal StubNiceRecorder() : base(typeof(INiceRecorderEvents))
        {
        }

        public bool Recording { get; private set; }

        internal void CallsChanged(bool established)
        {
            if (established == callEstablished)
                return;
            callEstablished = established;
            if (!established && Recording)
            {
                Recording = false;
                Raise<INiceRecorderEvents>(s => s.OnNiceStopRecordPossible(0));
            }
            Raise<INiceRecorderEvents>(s => s.OnNiceStartRecordPossible(established ? 1 : 0));
        }

        public bool NiceStartRecord(string Comment)
        {
            if (!callEstablished || Recording)
                return false;
            Recording = true;
            Raise<INiceRecorderEvents>(s => s.OnNiceStartRecordPossible(0));
            Raise<INiceRecorderEvents>(s => s.OnNiceStopRecordPossible(1));
            return true;
        }

        public bool NiceStopRecord(string Comment)
        {
            if (!Recording)
                return false;
            Recording = false;
            Raise<INiceRecorderEvents>(s => s.OnNiceStopRecordPossible(0));
            Raise<INiceRecorderEvents>(s => s.OnNiceStartRecordPossible(1));
            return true;
        }

        public short UpdateCall(object Comment1, object Comment2, object Comment3)
        {
            return Recording ? (short)0 : Failed;
        }

        public short NiceStartRecordEx(object Comment1, object Comment2, object Comment3)
        {
            return NiceStartRecord(Comment1 as string) ? (short)0 : Failed;
        }

        public short NiceStopRecordEx(object Comment1, object Comment2, object Comment3)
        {
            return NiceStopRecord(Comment1 as string) ? (short)0 : Failed;
        }

        public event INiceRecorderEvents_OnNiceStartRecordPossibleEventHandler OnNiceStartRecordPossible { add { Events<INiceRecorderEvents_Event>().OnNiceStartRecordPossible += value; } remove { Unsubscribe(() => Events<INiceRecorderEvents_Event>().OnNiceStartRecordPossible -= value); } }
        public event INiceRecorderEvents_OnNiceStopRecordPossibleEventHandler OnNiceStopRecordPossible { add { Events<INiceRecorderEvents_Event>().OnNiceStopRecordPossible += value; } remove { Unsubscribe(() => Events<INiceRecorderEvents_Event>().OnNiceStopRecordPossible -= value); } }
    }
}
