' Stand-in for the add-in contract of Office hosts (Extensibility.IDTExtensibility2), members the
' host calls only: the host hands the add-in its application on connection and tells it when it
' is unloaded.
Namespace Extensibility
    Public Enum ext_ConnectMode
        ext_cm_Startup = 1
    End Enum

    Public Enum ext_DisconnectMode
        ext_dm_HostShutdown = 0
    End Enum

    Public Interface IDTExtensibility2
        Sub OnConnection(Application As Object, ConnectMode As ext_ConnectMode, AddInInst As Object, ByRef custom As Array)
        Sub OnDisconnection(RemoveMode As ext_DisconnectMode, ByRef custom As Array)
    End Interface
End Namespace
