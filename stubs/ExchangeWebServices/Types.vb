' Stand-in for Exchange Web Services (Microsoft.Exchange.WebServices.Data), called members only:
' enums, schemas, property sets, ids and the items. An item holds only the properties saved or
' loaded into it, and reading any other throws, as in EWS.
Namespace Microsoft.Exchange.WebServices.Data
    Public Enum ExchangeVersion
        Exchange2010_SP1
    End Enum

    Public Enum WellKnownFolderName
        Calendar
        Contacts
    End Enum

    Public Enum BasePropertySet
        IdOnly
    End Enum

    Public Enum BodyType
        Text
    End Enum

    Public Enum SyncFolderItemsScope
        NormalItems
    End Enum

    Public Enum ChangeType
        Create
        Update
        Delete
    End Enum

    Public Enum EventType
        Created
        Deleted
        Modified
    End Enum

    Public Enum SortDirection
        Ascending
    End Enum

    Public Enum Sensitivity
        Normal
        Personal
        [Private]
        Confidential
    End Enum

    Public Enum LegacyFreeBusyStatus
        Free
        Tentative
        Busy
        OOF
        WorkingElsewhere
        NoData
    End Enum

    Public Enum PhoneNumberKey
        BusinessPhone
        CompanyMainPhone
        MobilePhone
        HomePhone
        HomePhone2
        BusinessFax
    End Enum

    Public Enum PhysicalAddressKey
        Business
    End Enum

    Public Enum EmailAddressKey
        EmailAddress1
    End Enum

    Public Class PropertyDefinition
        Friend ReadOnly Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class ItemSchema
        Public Shared ReadOnly Subject As New PropertyDefinition("Subject")
        Public Shared ReadOnly Body As New PropertyDefinition("Body")
        Public Shared ReadOnly Sensitivity As New PropertyDefinition("Sensitivity")
    End Class

    Public Class AppointmentSchema
        Inherits ItemSchema
        Public Shared ReadOnly Start As New PropertyDefinition("Start")
        Public Shared ReadOnly [End] As New PropertyDefinition("End")
        Public Shared ReadOnly IsAllDayEvent As New PropertyDefinition("IsAllDayEvent")
        Public Shared ReadOnly LegacyFreeBusyStatus As New PropertyDefinition("LegacyFreeBusyStatus")
        Public Shared ReadOnly Duration As New PropertyDefinition("Duration")
    End Class

    Public Class ContactSchema
        Inherits ItemSchema
        Public Shared ReadOnly DisplayName As New PropertyDefinition("DisplayName")
        Public Shared ReadOnly CompanyName As New PropertyDefinition("CompanyName")
        Public Shared ReadOnly BusinessPhone As New PropertyDefinition("Phone:BusinessPhone")
        Public Shared ReadOnly CompanyMainPhone As New PropertyDefinition("Phone:CompanyMainPhone")
        Public Shared ReadOnly BusinessFax As New PropertyDefinition("Phone:BusinessFax")
        Public Shared ReadOnly MobilePhone As New PropertyDefinition("Phone:MobilePhone")
        Public Shared ReadOnly HomePhone As New PropertyDefinition("Phone:HomePhone")
        Public Shared ReadOnly HomePhone2 As New PropertyDefinition("Phone:HomePhone2")
        Public Shared ReadOnly EmailAddress1 As New PropertyDefinition("Email:EmailAddress1")
        ''' <summary>
        ''' All three address fields share one name here, so loading any of them loads the whole
        ''' business address entry, while EWS treats street, postal code and city as separate
        ''' properties.
        ''' </summary>
        Public Shared ReadOnly BusinessAddressCity As New PropertyDefinition("Address:Business")
        Public Shared ReadOnly BusinessAddressPostalCode As New PropertyDefinition("Address:Business")
        Public Shared ReadOnly BusinessAddressStreet As New PropertyDefinition("Address:Business")
    End Class

    Public Class PropertySet
        Friend ReadOnly Properties As PropertyDefinition()
        ''' <summary>
        ''' RequestedBodyType is kept but never applied here, so a body comes back as it was saved,
        ''' while EWS converts it to the requested type.
        ''' </summary>
        Public Property RequestedBodyType As BodyType

        Public Sub New(basePropertySet As BasePropertySet, ParamArray additionalProperties As PropertyDefinition())
            Properties = additionalProperties
        End Sub

        Public Sub New(ParamArray additionalProperties As PropertyDefinition())
            Me.New(BasePropertySet.IdOnly, additionalProperties)
        End Sub

        Public Shared Widening Operator CType(basePropertySet As BasePropertySet) As PropertySet
            Return New PropertySet(basePropertySet)
        End Operator
    End Class

    Public Class FolderId
        Friend ReadOnly Folder As WellKnownFolderName

        Public Sub New(folderName As WellKnownFolderName)
            Folder = folderName
        End Sub

        Public Shared Widening Operator CType(folderName As WellKnownFolderName) As FolderId
            Return New FolderId(folderName)
        End Operator
    End Class

    Public Class ItemId
        Public ReadOnly Property UniqueId As String

        Public Sub New(uniqueId As String)
            Me.UniqueId = uniqueId
        End Sub

        Public Overrides Function ToString() As String
            Return UniqueId
        End Function
    End Class

    Public Class ServiceObjectPropertyException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class MessageBody
        Public Property Text As String

        Public Shared Widening Operator CType(body As MessageBody) As String
            Return If(body Is Nothing, Nothing, body.Text)
        End Operator

        Public Shared Widening Operator CType(text As String) As MessageBody
            Return New MessageBody With {.Text = text}
        End Operator
    End Class

    Public Class Item
        Friend ReadOnly Values As New Dictionary(Of String, Object)
        Public Property Id As ItemId

        Friend Function GetValue(name As String) As Object
            Dim value As Object = Nothing
            If Not Values.TryGetValue(name, value) Then Throw New ServiceObjectPropertyException("You must load or assign this property before you can read its value: " & name)
            Return value
        End Function

        Public Property Subject As String
            Get
                Return CStr(GetValue("Subject"))
            End Get
            Set(value As String)
                Values("Subject") = value
            End Set
        End Property

        Public Property Body As MessageBody
            Get
                Return CType(GetValue("Body"), MessageBody)
            End Get
            Set(value As MessageBody)
                Values("Body") = value
            End Set
        End Property

        Public Property Sensitivity As Sensitivity
            Get
                Return CType(GetValue("Sensitivity"), Sensitivity)
            End Get
            Set(value As Sensitivity)
                Values("Sensitivity") = value
            End Set
        End Property
    End Class

    Public Class Appointment
        Inherits Item

        Public Property Start As Date
            Get
                Return CDate(GetValue("Start"))
            End Get
            Set(value As Date)
                Values("Start") = value
            End Set
        End Property

        Public Property [End] As Date
            Get
                Return CDate(GetValue("End"))
            End Get
            Set(value As Date)
                Values("End") = value
            End Set
        End Property

        Public Property IsAllDayEvent As Boolean
            Get
                Return CBool(GetValue("IsAllDayEvent"))
            End Get
            Set(value As Boolean)
                Values("IsAllDayEvent") = value
            End Set
        End Property

        Public Property LegacyFreeBusyStatus As LegacyFreeBusyStatus
            Get
                Return CType(GetValue("LegacyFreeBusyStatus"), LegacyFreeBusyStatus)
            End Get
            Set(value As LegacyFreeBusyStatus)
                Values("LegacyFreeBusyStatus") = value
            End Set
        End Property

        Public ReadOnly Property Duration As TimeSpan
            Get
                Return CType(GetValue("Duration"), TimeSpan)
            End Get
        End Property
    End Class

    Public Class Contact
        Inherits Item

        Public Property DisplayName As String
            Get
                Return CStr(GetValue("DisplayName"))
            End Get
            Set(value As String)
                Values("DisplayName") = value
            End Set
        End Property

        Public Property CompanyName As String
            Get
                Return CStr(GetValue("CompanyName"))
            End Get
            Set(value As String)
                Values("CompanyName") = value
            End Set
        End Property

        ''' <summary>
        ''' Here this is the display name as a string, while EWS returns a CompleteName object built
        ''' from the contact's name parts.
        ''' </summary>
        Public ReadOnly Property CompleteName As String
            Get
                Return DisplayName
            End Get
        End Property

        Public ReadOnly Property PhoneNumbers As New DictionaryProperty(Of PhoneNumberKey, String)(Me, "Phone:")
        Public ReadOnly Property PhysicalAddresses As New DictionaryProperty(Of PhysicalAddressKey, PhysicalAddressEntry)(Me, "Address:")
        Public ReadOnly Property EmailAddresses As New DictionaryProperty(Of EmailAddressKey, EmailAddress)(Me, "Email:")
    End Class

    Public Class ContactGroup
        Inherits Item

        Public Property DisplayName As String
            Get
                Return CStr(GetValue("DisplayName"))
            End Get
            Set(value As String)
                Values("DisplayName") = value
            End Set
        End Property
    End Class

    ''' <summary>The phone numbers, addresses or mail addresses of a contact, one per key.</summary>
    Public Class DictionaryProperty(Of TKey, TValue)
        Private ReadOnly owner As Item
        Private ReadOnly prefix As String

        Friend Sub New(owner As Item, prefix As String)
            Me.owner = owner
            Me.prefix = prefix
        End Sub

        ''' <summary>
        ''' Entries can only be written through this indexer here, while the EWS dictionaries can
        ''' also be read by key.
        ''' </summary>
        Default Public WriteOnly Property Item(key As TKey) As TValue
            Set(value As TValue)
                owner.Values(prefix & key.ToString()) = value
            End Set
        End Property

        Public Function TryGetValue(key As TKey, ByRef value As TValue) As Boolean
            Dim found As Object = Nothing
            If Not owner.Values.TryGetValue(prefix & key.ToString(), found) OrElse found Is Nothing Then Return False
            value = CType(found, TValue)
            Return True
        End Function
    End Class

    Public Class PhysicalAddressEntry
        Public Property Street As String
        Public Property PostalCode As String
        Public Property City As String
    End Class

    Public Class EmailAddress
        Public Property Address As String
    End Class
End Namespace
