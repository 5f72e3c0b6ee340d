// The coclass interfaces of the SelneNo interop: each carries the IID of its default interface and
// names the class that "new" creates.
namespace SelneNo
{
    using System.Runtime.InteropServices;

    [ComImport, Guid("8DC1A9DA-C5F2-4ECB-8F74-54B3D22B810D"), CoClass(typeof(ApplicationClass))]
    public interface Application : IApplication, _IApplicationEvents_Event
    {
    }

    [ComImport, Guid("205A7F37-4BE5-4F86-82C7-0D5421C64A2F"), CoClass(typeof(CallsClass))]
    public interface Calls : ICalls
    {
    }

    [ComImport, Guid("F7B01A06-A173-40B5-BC8C-B03B0797183A"), CoClass(typeof(CallClass))]
    public interface Call : ICall
    {
    }

    [ComImport, Guid("5248862A-104F-466B-8326-F41BA8DE6C98"), CoClass(typeof(LinesClass))]
    public interface Lines : ILines
    {
    }

    [ComImport, Guid("F2EA2047-5D4B-4393-A5A4-AFF5B973A134"), CoClass(typeof(LineClass))]
    public interface Line : ILine
    {
    }
}
