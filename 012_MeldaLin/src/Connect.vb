Imports Extensibility
Imports Microsoft.Office.Interop

''' <summary>
''' The class Outlook loads the add-in through. It keeps the application for OutAddIn, wraps each
''' explorer window in an Outlook_Explorer with its bars, and starts the add-in after StartDelay.
''' </summary>
Public Class Connect
    Implements IDTExtensibility2

    Public Shared Outlook_Application As Outlook.Application
    Private WithEvents Explorers As Outlook.Explorers

    Public Sub OnConnection(Application As Object, ConnectMode As ext_ConnectMode, AddInInst As Object, ByRef custom As Array) Implements IDTExtensibility2.OnConnection
        Outlook_Application = DirectCast(Application, Outlook.Application)
        Explorers = Outlook_Application.Explorers
        For Each Explorer As Outlook.Explorer In Explorers
            Explorers_NewExplorer(Explorer)
        Next
        OutAddIn.StartDelayed(OutAddIn.StartDelay)
    End Sub

    Private Sub Explorers_NewExplorer(Explorer As Outlook.Explorer) Handles Explorers.NewExplorer
        Dim expl As New Outlook_Explorer(Explorer)
        expl.Create_Bars()
    End Sub

    Public Sub OnDisconnection(RemoveMode As ext_DisconnectMode, ByRef custom As Array) Implements IDTExtensibility2.OnDisconnection
        OutAddIn.TimerStart.Stop()
        For Each expl As Outlook_Explorer In Outlook_Explorer.ExplorerList.ToArray()
            expl.Dispose()
        Next
        Explorers = Nothing
        Outlook_Application = Nothing
    End Sub
End Class
