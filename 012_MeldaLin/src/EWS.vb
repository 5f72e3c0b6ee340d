Imports Microsoft.Exchange.WebServices.Data

''' <summary>
''' The one Exchange service of the add-in, made on first use: the mailbox of the signed-in user
''' (default credentials) at the address in the setting EWSUrl.
''' </summary>
Public Module EWS
    Private _ExchangeServiceInstance As ExchangeService

    Public ReadOnly Property ExchangeServiceInstance As ExchangeService
        Get
            If _ExchangeServiceInstance Is Nothing Then
                Dim service As New ExchangeService(ExchangeVersion.Exchange2010_SP1)
                service.UseDefaultCredentials = True
                service.Url = New Uri(My.Settings.EWSUrl)
                _ExchangeServiceInstance = service
            End If
            Return _ExchangeServiceInstance
        End Get
    End Property
End Module
