// The coclass interfaces of the TALVAVAN interop: each carries the IID of its default interface and
// names the class that "new" creates. HistoricItem is only handed over as a parameter or result.
namespace TALVAVAN
{
    using System.Runtime.InteropServices;

    [ComImport, Guid("B99E6414-8F09-11D1-9072-006008719609"), CoClass(typeof(AgentPhoneClass))]
    public interface AgentPhone : IAgentPhone, IAgentPhoneEvents_Event
    {
    }

    [ComImport, Guid("B99E63F1-8F09-11D1-9072-006008719609"), CoClass(typeof(TALVAVANOleServClass))]
    public interface TALVAVANOleServ : ICCAOleServ, ICCAOleServEvents_Event
    {
    }

    [ComImport, Guid("9C75F629-A17D-11D3-9318-0008C799EBB1"), CoClass(typeof(CallClass))]
    public interface Call : ICall
    {
    }

    [ComImport, Guid("34457140-B842-11D3-923D-0008C799EBB1"), CoClass(typeof(HistoricClass))]
    public interface Historic : IHistoric, IHistoricEvents_Event
    {
    }

    [ComImport, Guid("FD074671-9DCB-11D3-9313-0008C799EBB1"), CoClass(typeof(LineClass))]
    public interface Line : ILine, ILineEvents_Event
    {
    }

    [ComImport, Guid("E720CDD1-BDC3-11D3-9250-0008C799EBB1"), CoClass(typeof(NiceRecorderClass))]
    public interface NiceRecorder : INiceRecorder, INiceRecorderEvents_Event
    {
    }

    // A history entry as the server hands it over; nothing here reads a member of it.
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface HistoricItem
    {
    }
}
