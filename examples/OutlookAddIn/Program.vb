Imports Extensibility
Imports Microsoft.Office.Interop

''' <summary>
''' Does Outlook's part for the add-in: the Outlook stand-in opens its contacts window, loads the
''' add-in through Connect as Outlook loads a COM add-in, and unloads it when the window closes.
''' The bar "EldeTia" first shows the start/cancel button, and the full bar once the add-in has
''' started (after StartDelay seconds from the registry, 10 without it, or on "starten").
''' </summary>
Module Program
    Sub Main()
        Dim app As New Outlook.Application
        Dim explorer = app.Explorers.Add(app.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts))
        Dim addIn As New MeldaLin.Connect
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        AddHandler explorer.Close, Sub() Application.ExitThread()
        explorer.Display()
        Application.Run()
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
    End Sub
End Module
