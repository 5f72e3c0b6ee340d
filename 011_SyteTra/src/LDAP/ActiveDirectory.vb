Imports System.DirectoryServices.AccountManagement
Imports System.DirectoryServices.Protocols
Imports System.Net
Imports System.Text


Namespace LDAP

	''' <summary>
	''' convenience functions for handling of Active Directory items
	''' </summary>
	Public Class ActiveDirectory
		''' <summary>
		''' Created on first use for the current domain and then reused by every shared member.
		''' </summary>
		Private Shared _pctx As PrincipalContext = Nothing

		Private Shared ReadOnly Property PCtx() As PrincipalContext
			Get
				If (_pctx Is Nothing) Then
					_pctx = New PrincipalContext(ContextType.Domain)
				End If
				return _pctx
			End Get
		End Property

		''' <summary>
		''' Validates the credentials for the given domain
		''' </summary>
		''' <param name="username">the user to check</param>
		''' <param name="password">the user'c pasword</param>
		''' <returns></returns>
		Public Shared Function ValidateCredentials(ByVal username As String, ByVal password As String) As Boolean
			Return PCtx.ValidateCredentials(username, password)
		End Function

		''' <summary>
		''' gets the email address for the given userid
		''' </summary>
		''' <param name="username"></param>
		''' <returns></returns>
		Public Shared Function GetEmailAddress(ByVal username As String) As String
			' Returns an empty string both when no user matches and when the user has no address.
			Dim user As UserPrincipal = UserPrincipal.FindByIdentity(PCtx, username)

			If user IsNot Nothing Then
				If String.IsNullOrEmpty(user.EmailAddress) = False Then
					Return user.EmailAddress
				End If
			End If

			Return String.Empty
		End Function
	End Class


	''' <summary>
	''' represents an active directory result item
	''' </summary>
	Public Class LDAPObject

        ''' <summary>
        ''' The full qualifeid name of the object
        ''' </summary>
        ''' <remarks></remarks>
        Private _distinguishedName As String = ""
        Public ReadOnly Property DistinguishedName As String
            Get
                Return _distinguishedName
            End Get
        End Property

		''' <summary>
		''' The attributes retrieved
		''' </summary>
		''' <remarks></remarks>
		Private _attributes As New Specialized.NameValueCollection

		''' <summary>
		''' cretes an empty LDAP object
		''' </summary>
		''' <remarks></remarks>
		Friend Sub New()
		End Sub

		''' <summary>
		''' Copy constructor
		''' </summary>
		''' <param name="objectToCopy"></param>
		''' <remarks></remarks>
		Protected Friend Sub New(ByVal objectToCopy As LDAPObject)
			' Values are copied through GetAttribute, so they arrive trimmed. A key holding
			' several values is read as one comma-joined string, e.g. "a,b", and stored as a
			' single value.
			Me._distinguishedName = objectToCopy.DistinguishedName
			For Each key As String In objectToCopy._attributes.Keys
				Me._attributes.Add(key, objectToCopy.GetAttribute(key))
			Next
		End Sub

		''' <summary>
		''' creates a new LDAPObject based on the given attribute collection
		''' </summary>
		''' <param name="nvc">the attirubtes for that object</param>
		Public Sub New(ByVal nvc As Specialized.NameValueCollection)
			' Keeps the given collection itself as the attribute store; DistinguishedName stays
			' empty.
			Me._attributes = nvc
		End Sub

        ''' <summary>
        ''' creates a contact based on the given LDAP entry
        ''' </summary>
        ''' <param name="res">the object retrieved via LDAP</param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal res As System.DirectoryServices.Protocols.SearchResultEntry)
            ' The strict decoder throws ArgumentException on invalid UTF-8 bytes, which the Catch
            ' below turns into a decode with the system default code page.
            Dim Utf8ErrorEncoding As New UTF8Encoding(False, True)
            Dim DefaultEncoding As Encoding = System.Text.Encoding.Default

            Me._distinguishedName = res.DistinguishedName

            For Each attribut As System.DirectoryServices.Protocols.DirectoryAttribute In res.Attributes.Values
                Dim value As String = ""
                For Each obj As Byte() In attribut
                    Try
                        ' Guid(Byte()) needs exactly 16 bytes; any other length throws
                        ' ArgumentException and the value falls back to default-encoding text.
                        If attribut.Name.ToLower().Contains("guid") Then
                            value += New Guid(obj).ToString()
                        ElseIf attribut.Name.ToLower().Contains("photo") Then
                            ' Assignment rather than append, so a multi-valued photo attribute
                            ' keeps only its last value.
                            value = Convert.ToBase64String(obj)
                        Else
                            ' Multiple values are concatenated without a separator, e.g. "a" and
                            ' "b" become "ab".
                            value += Utf8ErrorEncoding.GetString(obj)
                        End If
                    Catch ex As ArgumentException
                        value += DefaultEncoding.GetString(obj)
                    End Try
                Next

                Try
                    ' Keys are stored lower-case to match the lookup in GetAttribute.
                    Me._attributes.Add(attribut.Name.ToLower(), value)
                Catch ex As Exception
                    Trace.TraceError("LDAPObject::LDAPObject: " & ex.Message)
                End Try
            Next
        End Sub

		''' <summary>
		''' Returns the value of the given attribute as string
		''' </summary>
		''' <param name="name">the name of the attribute to look for</param>
		''' <param name="EmptyValue">the value to return, if the attribute was not found</param>
		''' <returns>the attributes value, EmptyValue if the attribute was not found</returns>
		Public Function GetAttribute(ByVal name As String, Optional ByVal EmptyValue As String = "") As String
			' EmptyValue is returned for an empty name, an empty collection or a missing attribute,
			' e.g. GetAttribute("mail", "-") returns "-" when there is no mail.
			Dim result As String = EmptyValue

			If String.IsNullOrEmpty(name) Then
				Return result
			End If

			If Me._attributes.HasKeys() = False Then
				Return result
			End If

			Try
				result = If(Me._attributes(name.ToLower()), EmptyValue)
			Catch ex As Exception
				Trace.TraceError("LDAPContact::GetAttribute: " & ex.Message)
			End Try

			If result IsNot Nothing Then
				result = result.Trim()
			End If
			Return result
		End Function
	End Class

	''' <summary>
	''' encapsulates LDAP searches
	''' </summary>
	''' <remarks></remarks>
	Public Class LDAPSearch
		Implements IDisposable

		''' <summary>
		''' The connection to use
		''' </summary>
		''' <remarks></remarks>
		Private _ldapConnection As LdapConnection = Nothing

		''' <summary>
		''' stores the credentials to use
		''' </summary>
		''' <remarks></remarks>
		Private _credential As NetworkCredential = Nothing

		''' <summary>
		''' stores the server to search in
		''' </summary>
		''' <remarks></remarks>
		Private _ldapServer As String = ""

		''' <summary>
		''' stores the OU to search in
		''' </summary>
		''' <remarks></remarks>
		Private _targetOU As String = ""

		''' <summary>
		''' stores the authentication type to use
		''' </summary>
		''' <remarks></remarks>
		Private _AuthType As System.DirectoryServices.Protocols.AuthType = System.DirectoryServices.Protocols.AuthType.Anonymous

		''' <summary>
		''' stores the attributes to retrieve
		''' </summary>
		''' <remarks></remarks>
		Private _attributesToReturn As String() = New String() {"objectClass", "facsimileTelephoneNumber", "mail", "sn", "givenname", "telephonenumber", "cn", "department", "mobile", "company"}

		''' <summary>
		''' stores the page size to use
		''' </summary>
		''' <remarks></remarks>
		Private _pageSize As Integer = 1000

		''' <summary>
		''' Gets or sets the Server name to connect to
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property Server() As String
			Get
				Return _ldapServer
			End Get
			Set(ByVal Value As String)
				_ldapServer = Value
			End Set
		End Property

		''' <summary>
		''' Gets or sets the OU identifying the part to search in
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property TargetOU() As String
			Get
				Return _targetOU
			End Get
			Set(ByVal Value As String)
				_targetOU = Value
			End Set
		End Property

		''' <summary>
		''' Gets or sets the attributes to retrieve as string array
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property AttributesToReturn() As String()
			Get
				Return _attributesToReturn
			End Get
			Set(ByVal Value As String())
				_attributesToReturn = Value
			End Set
		End Property

		''' <summary>
		''' Holds the numeric value of System.DirectoryServices.Protocols.AuthType.
		''' </summary>
		Public Property AuthType() As Integer
			Get
				Return Me._AuthType
			End Get
			Set(ByVal value As Integer)
				Me._AuthType = value
			End Set
		End Property

		''' <summary>
		''' creates a new searcher with no explicit Credentials
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()
		End Sub

		''' <summary>
		''' creates a new searcher using the given credentials
		''' </summary>
		''' <param name="Server"></param>
		''' <param name="TargetOU"></param>
		''' <param name="Username"></param>
		''' <param name="Password"></param>
		''' <param name="Domain"></param>
		''' <remarks></remarks>
		Public Sub New(ByVal Server As String, ByVal TargetOU As String, ByVal Username As String, ByVal Password As String, ByVal Domain As String)
			Me._ldapServer = Server
			Me._targetOU = TargetOU
			' In VB, Nothing compares equal to String.Empty, so a Nothing username also leaves no
			' credential and the connection uses AuthType as set.
			If Username <> String.Empty Then
				If String.IsNullOrEmpty(Domain) Then
					Me._credential = New NetworkCredential(Username, Password)
				Else
					Me._credential = New NetworkCredential(Username, Password, Domain)
				End If
			End If
		End Sub

		''' <summary>
		''' creates a new searcher using no explicit Credentials
		''' </summary>
		''' <param name="Server"></param>
		''' <param name="TargetOU"></param>
		''' <remarks></remarks>
		Public Sub New(ByVal Server As String, ByVal TargetOU As String)
			Me._ldapServer = Server
			Me._targetOU = TargetOU
		End Sub

		''' <summary>
		''' creates a new connection to the LDAP server if none there yet
		''' </summary>
		''' <remarks></remarks>
		Protected Sub CreateConnection()
			' The connection is built once and reused. Later changes to Server, the timeouts,
			' ProtocolVersion or AuthType take effect only after it is dropped by a failed request
			' or by Dispose.
			If (Me._ldapConnection Is Nothing) Then
				Me._ldapConnection = New LdapConnection(Server)
				Me._ldapConnection.SessionOptions.ProtocolVersion = Me.ProtocolVersion
				Me._ldapConnection.Timeout = TimeSpan.FromSeconds(Me.ConnectionTimeout)

				If Me._credential Is Nothing Then
					Me._ldapConnection.AuthType = Me.AuthType
				Else
					Me._ldapConnection.Credential = Me._credential
					' credentials given: never bind anonymously
					If Me.AuthType = System.DirectoryServices.Protocols.AuthType.Anonymous Then
						' The switch to Basic is written back to the property, so it persists for
						' later connections.
						Me.AuthType = System.DirectoryServices.Protocols.AuthType.Basic
					End If
					Me._ldapConnection.AuthType = Me.AuthType
				End If
			End If
		End Sub

		''' <summary>
		''' searches for items like the given filter
		''' </summary>
		''' <param name="filter"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Find(ByVal filter As String, Optional ByVal SizeLimit As Int32 = 0, Optional ByVal TargetOU As String = Nothing) As LDAPObject()
			Dim res As New List(Of LDAPObject)
			Me.CreateConnection()

			' Create a page control
			Dim pagedControlRequest As New PageResultRequestControl(Me._pageSize) With {.IsCritical = False}

			Dim resp As SearchResponse = Nothing
			' An empty TargetOU argument falls back to the searcher's own TargetOU as search base.
			If String.IsNullOrEmpty(TargetOU) Then
				TargetOU = Me._targetOU
			End If
			Dim searchRequest As New SearchRequest(TargetOU, filter, SearchScope.Subtree, Me.AttributesToReturn)

			' multiply size limit by factor 4 to remove duplicates eg. if user has more than one mobile number
			searchRequest.SizeLimit = SizeLimit * 4
			' The page control is attached only when it is not marked critical.
			If (pagedControlRequest.IsCritical = False) Then
				searchRequest.Controls.Add(pagedControlRequest)
			End If
			Dim round As Integer = 0, results As Integer = 0
			While (True)
				round += 1

				' Exceptions are logged, not thrown. A missing response disposes the connection,
				' so the next call reconnects, and the method then returns Nothing rather than an
				' empty array.
				Try
					Me.f_completed = False
					' RequestTimeout is in seconds, e.g. the default 5 gives a five-second limit
					' per request.
					resp = DirectCast(Me._ldapConnection.SendRequest(searchRequest, TimeSpan.FromSeconds(Me.RequestTimeout)), SearchResponse)
				Catch ex As Exception
					Logging.TraceError(ex)
				End Try
				If resp Is Nothing Then
					If Me._ldapConnection IsNot Nothing Then
						Me._ldapConnection.Dispose()
						Me._ldapConnection = Nothing
					End If
					Return Nothing
				End If

				results = 0
				For Each entry As SearchResultEntry In resp.Entries
					results += 1
					Trace.TraceInformation(results & ":" & entry.DistinguishedName)
					res.Add(New LDAPObject(entry))
                    If (SizeLimit > 0 AndAlso results > SizeLimit) Then
                        Exit For
                    End If

                Next entry

                ' Unless the response carries exactly one page control, the entries gathered so
                ' far are returned as they are.
                If resp.Controls.Length <> 1 OrElse TypeOf resp.Controls(0) Is PageResultResponseControl = False Then
                    Return res.ToArray()
                End If

                Dim pageResponse As PageResultResponseControl = DirectCast(resp.Controls(0), PageResultResponseControl)

                ' End loop if cookie is empty, otherwise more pages need to be retieved
                If pageResponse.Cookie.Length = 0 Then
                    Exit While
                End If

                ' specify cookie for next page, cookie stores the currently retrieved page of data
                pagedControlRequest.Cookie = pageResponse.Cookie
                Exit While
            End While

            Return res.ToArray()
        End Function

        Private f_completed As Boolean

        Public Sub ProcessSearch(result As IAsyncResult)
            If f_completed = False Then
                Dim response As Object = _ldapConnection.GetPartialResults(result)
                f_completed = True
            End If
        End Sub

        Private m_resultObject As Object = New Object()


        ''' <summary>
        ''' Gets or sets the request timeout in seconds
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RequestTimeout As Int32 = 5

		''' <summary>
		''' Gets or sets the connection timeout in seconds
		''' </summary>
		''' <remarks></remarks>
		Public Property ConnectionTimeout As Int32 = 30

		''' <summary>
		''' Gets or sets the LDAP protocol version to use
		''' </summary>
		''' <remarks></remarks>
		Public Property ProtocolVersion As Int32 = 2

		' To detect redundant calls
		Private disposedValue As Boolean = False

		' IDisposable
		Protected Overridable Sub Dispose(disposing As Boolean)
			' Releases the connection so a disposed searcher holds no server session.
			If Not Me.disposedValue Then
				If disposing Then
					If (Me._ldapConnection IsNot Nothing) Then
						Me._ldapConnection.Dispose()
						Me._ldapConnection = Nothing
					End If

					If (Me._credential IsNot Nothing) Then
						Me._credential = Nothing
					End If

					Me._attributesToReturn = Nothing
				End If
			End If
			' Marks the object disposed even when called with disposing False, so later calls do
			' nothing.
			Me.disposedValue = True
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
	End Class

	''' <summary>
	''' Represents a context to be used in search requests. It holds all required information
	''' </summary>
	Public Class NamingContexts
		Inherits List(Of String)

		Private _server As String = ""
		Private _DefaultNamingContext As String = Nothing

		Public Sub New(ByVal server As String)
			Me._server = server
		End Sub

		Public ReadOnly Property DefaultNamingContext() As String
			Get
				' The value is fetched on first read. Fetch sets it to "" before querying, so a
				' failed fetch leaves "" and is not retried by later reads.
				If (Me._DefaultNamingContext Is Nothing) Then
					Me.Fetch()
				End If
				Return Me._DefaultNamingContext
			End Get
		End Property

		''' <summary>
		''' queries the Directory for its naming contextes
		''' </summary>
		''' <remarks></remarks>
		Public Sub Fetch()
			' Locking on the list itself serialises concurrent fetches of its content.
			SyncLock Me
				Try
					Me._DefaultNamingContext = ""
					' Each fetch clears and rebuilds the list, so repeated calls do not accumulate
					' entries.
					Me.Clear()
					Dim connection As New LdapConnection(Me._server)
					connection.AuthType = DirectoryServices.Protocols.AuthType.Anonymous

					' An empty base with Base scope reads the server's root DSE entry.
					Dim searchRequest As New SearchRequest("", "(objectClass=*)", SearchScope.Base, New String() {"defaultNamingContext", "namingContexts"})
					Dim searchResponse As SearchResponse = CType(connection.SendRequest(searchRequest), SearchResponse)

					' Iterate through results
					For Each entry As SearchResultEntry In searchResponse.Entries
						For Each attribut As DirectoryAttribute In entry.Attributes.Values
							For Each obj As Byte() In attribut
								' Attribute names are compared case-insensitively. Every value
								' other than defaultNamingContext, i.e. the namingContexts values,
								' goes into the list, decoded with the system default encoding.
								If attribut.Name.ToLower() = "defaultNamingContext".ToLower() Then
									Me._DefaultNamingContext = System.Text.Encoding.[Default].GetString(obj)
								Else
									Me.Add(System.Text.Encoding.[Default].GetString(obj))
								End If
							Next
						Next
					Next
				Catch ex As Exception
					Logging.TraceError(ex)
				End Try
			End SyncLock
		End Sub
	End Class

End Namespace
