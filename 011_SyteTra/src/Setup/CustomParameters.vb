' Gathers the parameters of a setup custom action, either from an InstallContext's parameters or
' from a saved installer state dictionary, and writes them back into a state dictionary so a later
' installer phase can rebuild the same values. Both constructors assign most backing fields
' directly, skipping the trimming that the property setters do. SERVER is the exception and always
' goes through its setter, so a "host:port" value is split and its port replaces any port read
' earlier. GetProduct turns the stored product name into a ProductEnum value, and Keys supplies
' the names used for reading and for saving.
Imports System.Configuration.Install
Imports SyteTra.Setup.Configuration

Namespace Setup
    Public Class CustomParameters
        
#Region "Fields and Properties"

        Private _productname As String = Nothing
        ''' <summary>
        ''' Assigning Nothing to an Integer gives 0, so the article number, port and logon type
        ''' start at 0 until something is parsed.
        ''' </summary>
        Private _articleNr As Integer = Nothing
        Private _cid As String = Nothing
        Private _pid As String = Nothing
        Private _subkey As String = Nothing
        Private _connectionString As String = Nothing
        Private _server As String = Nothing
        Private _port As Integer = Nothing
        Private _traceLevel As String = Nothing
        Private _logonType As Integer = Nothing
        Private _url As String = Nothing

        ''' <summary>
        ''' These names serve both as InstallContext parameter names and as keys in the saved-state
        ''' dictionary, so renaming one affects both directions.
        ''' </summary>
        Friend Class Keys
            Friend Const PRODUCTNAME = "PRODUCTNAME"
            Friend Const ARTICLENR = "ARTICLENR"
            Friend Const CID = "CID"
            Friend Const PID = "PID"
            Friend Const SUBKEY = "SUBKEY"
            Friend Const CONNECTIONSTRING = "CONNECTIONSTRING"
            Friend Const SERVER = "SERVER"
            Friend Const PORT = "PORT"
            Friend Const TRACELEVEL = "TRACELEVEL"
            Friend Const URL = "URL"
            Friend Const LOGONTYPE = "LOGONTYPE"

        End Class

        Friend Property PRODUCTNAME As String
            Get
                Return _productname
            End Get
            Set(value As String)
                ' The trimming setters require a non-Nothing value, because Trim on Nothing raises
                ' a NullReferenceException.
                _productname = value.Trim()
            End Set
        End Property

        ''' <summary>
        ''' The value is stored as an Integer but exposed as a String. The getter returns text such
        ''' as "0" when nothing is set, and the CInt in the setter throws on non-numeric text.
        ''' </summary>
        Friend Property ARTICLENR As String
            Get
                Return _articleNr
            End Get
            Set(value As String)
                _articleNr = CInt(value)
            End Set
        End Property

        Friend Property CID As String
            Get
                Return _cid
            End Get
            Set(value As String)
                _cid = value.Trim()
            End Set
        End Property

        Friend Property PID As String
            Get
                Return _pid
            End Get
            Set(value As String)
                _pid = value.Trim()
            End Set
        End Property

        Friend Property SUBKEY As String
            Get
                Return _subkey
            End Get
            Set(value As String)
                _subkey = value.Trim()
            End Set
        End Property

        Friend Property CONNECTIONSTRING As String
            Get
                Return _connectionString
            End Get
            Set(value As String)
                _connectionString = value.Trim()
            End Set
        End Property

        Friend Property SERVER As String
            Get
                Return _server
            End Get
            Set(value As String)
                _server = value
                ' Example: "db01:1433" leaves _server as "db01" and sets PORT to 1433. Parts after
                ' a second colon are ignored. The server part is trimmed only when a colon is
                ' present.
                If Not String.IsNullOrEmpty(_server) AndAlso _server.Contains(":") Then
                    Dim splittedServerArr As String() = _server.Split(":".ToCharArray())
                    _server = splittedServerArr(0).Trim()
                    Trace.TraceInformation("CustomParameter::SERVER | Try to set port to '{0}'", splittedServerArr(1))
                    ' VB passes the property ByRef by copying the value back, so the PORT setter
                    ' runs and logs afterwards. If parsing fails, as with "db01:abc", TryParse
                    ' writes 0 and replaces any earlier port.
                    Int32.TryParse(splittedServerArr(1), PORT)
                End If
                Trace.TraceInformation("CustomParameter::SERVER | _server set to '{0}'", _server)
            End Set
        End Property

        Friend Property PORT As Integer 
            Get
                Return _port
            End Get
            Set(value As Integer)
                _port = value
                Trace.TraceInformation("CustomParameter::PORT | _port set to '{0}'", _port)
            End Set
        End Property

        Friend Property TRACELEVEL As String
            Get
                Return _traceLevel
            End Get
            Set(value As String)
                _traceLevel = value.Trim()
            End Set
        End Property

        Friend Property LOGONTYPE As Integer
            Get
                Return _logonType
            End Get
            Set(value As Integer)
                _logonType = value
            End Set
        End Property

        Friend Property URL As String
            Get
                Return _url
            End Get
            Set(value As String)
                _url = value.Trim()
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Values from this constructor are stored untrimmed, apart from the SERVER part before a
        ''' colon. As a result, a product name with stray spaces later fails to match in GetProduct.
        ''' </summary>
        Friend Sub New(ByVal installContext As InstallContext)

            For Each key As String In installContext.Parameters.Keys
                Trace.TraceInformation($"CustomSetupAction::CustomParameters | Context: {key}='{installContext.Parameters(key).Trim()}'")
            Next

            _productname = installContext.Parameters(Keys.PRODUCTNAME.Trim())
            ' If the parameter is missing or not numeric, TryParse leaves the article number at 0.
            Int32.TryParse(installContext.Parameters(Keys.ARTICLENR), _articleNr)
            _cid = installContext.Parameters(Keys.CID.Trim())
            _pid = installContext.Parameters(Keys.PID.Trim())
            _subkey = installContext.Parameters(Keys.SUBKEY.Trim())
            _connectionString = installContext.Parameters(Keys.CONNECTIONSTRING.Trim())
            ' The port must be read before SERVER is assigned, so that a port embedded in the
            ' server value takes precedence over the separate PORT parameter.
            Int32.TryParse(installContext.Parameters(Keys.PORT), _port)
            SERVER = installContext.Parameters(Keys.SERVER.Trim())
            _traceLevel = installContext.Parameters(Keys.TRACELEVEL.Trim())
            _url = installContext.Parameters(Keys.URL.Trim())
            ' Unlike the TryParse calls above, CInt raises an exception when the logon type is
            ' non-numeric text.
            _logonType = CInt(installContext.Parameters(Keys.LOGONTYPE.Trim()))
        End Sub


        ''' <summary>
        ''' Rebuilds the parameters from the dictionary filled by SaveInStateSaverDictionary. Any
        ''' key that is absent leaves its field at the default, which is Nothing or 0.
        ''' </summary>
        Friend Sub New(ByVal savedState As IDictionary)

            If savedState.Contains(Keys.PRODUCTNAME) Then _productname = CStr(savedState(Keys.PRODUCTNAME))
            ' ARTICLENR is saved through its String property, so it comes back as text and is
            ' parsed again here.
            If savedState.Contains(Keys.ARTICLENR) Then Int32.TryParse(CStr(savedState(Keys.ARTICLENR)), _articleNr)
            If savedState.Contains(Keys.CID) Then _cid = CStr(savedState(Keys.CID))
            If savedState.Contains(Keys.PID) Then _pid = CStr(savedState(Keys.PID))
            If savedState.Contains(Keys.SUBKEY) Then _subkey = CStr(savedState(Keys.SUBKEY))
            ' The null-conditional Trim keeps a saved Nothing as Nothing instead of throwing.
            If savedState.Contains(Keys.CONNECTIONSTRING) Then _connectionString = CStr(savedState(Keys.CONNECTIONSTRING))?.Trim()
            ' PORT is saved as a boxed Integer, and CStr turns it into text for TryParse.
            If savedState.Contains(Keys.PORT) Then Int32.TryParse(CStr(savedState(Keys.PORT)), _port)
            ' SERVER is restored after PORT for the same precedence reason as in the other
            ' constructor. A saved server has normally been split already, so the saved port stays
            ' in place.
            If savedState.Contains(Keys.SERVER) Then SERVER = CStr(savedState(Keys.SERVER))
            If savedState.Contains(Keys.TRACELEVEL) Then _traceLevel = CStr(savedState(Keys.TRACELEVEL))
            If savedState.Contains(Keys.URL) Then _url = CStr(savedState(Keys.URL))
            ' LOGONTYPE was saved as an Integer, so CInt simply unboxes it.
            If savedState.Contains(Keys.LOGONTYPE) Then _logonType = CInt(savedState(Keys.LOGONTYPE))

        End Sub

#End Region

#Region "functions"

        ''' <summary>
        ''' Each key is overwritten if it is present and added otherwise. This lets the method run
        ''' repeatedly on the same dictionary without the duplicate-key error that Add alone would
        ''' raise. Values are read through the properties, so ARTICLENR is stored as a String, PORT
        ''' and LOGONTYPE as Integers, and the string values may be Nothing.
        ''' </summary>
        Friend Sub SaveInStateSaverDictionary(ByVal stateSaver As IDictionary)
            If stateSaver.Contains(Keys.PRODUCTNAME) Then
                stateSaver(Keys.PRODUCTNAME) = PRODUCTNAME
            Else
                stateSaver.Add(Keys.PRODUCTNAME, PRODUCTNAME)
            End If
            If stateSaver.Contains(Keys.ARTICLENR) Then
                stateSaver(Keys.ARTICLENR) = ARTICLENR
            Else
                stateSaver.Add(Keys.ARTICLENR, ARTICLENR)
            End If
            If stateSaver.Contains(Keys.CID) Then
                stateSaver(Keys.CID) = CID
            Else
                stateSaver.Add(Keys.CID, CID)
            End If
            If stateSaver.Contains(Keys.PID) Then
                stateSaver(Keys.PID) = PID
            Else
                stateSaver.Add(Keys.PID, PID)
            End If
            If stateSaver.Contains(Keys.SUBKEY) Then
                stateSaver(Keys.SUBKEY) = SUBKEY
            Else
                stateSaver.Add(Keys.SUBKEY, SUBKEY)
            End If
            If stateSaver.Contains(Keys.CONNECTIONSTRING) Then
                stateSaver(Keys.CONNECTIONSTRING) = CONNECTIONSTRING
            Else
                stateSaver.Add(Keys.CONNECTIONSTRING, CONNECTIONSTRING)
            End If
            If stateSaver.Contains(Keys.PORT) Then
                stateSaver(Keys.PORT) = PORT
            Else
                stateSaver.Add(Keys.PORT, PORT)
            End If
            If stateSaver.Contains(Keys.SERVER) Then
                stateSaver(Keys.SERVER) = SERVER
            Else
                stateSaver.Add(Keys.SERVER, SERVER)
            End If
            If stateSaver.Contains(Keys.TRACELEVEL) Then
                stateSaver(Keys.TRACELEVEL) = TRACELEVEL
            Else
                stateSaver.Add(Keys.TRACELEVEL, TRACELEVEL)
            End If
            If stateSaver.Contains(Keys.URL) Then
                stateSaver(Keys.URL) = URL
            Else
                stateSaver.Add(Keys.URL, URL)
            End If
            If stateSaver.Contains(Keys.LOGONTYPE) Then
                stateSaver(Keys.LOGONTYPE) = LOGONTYPE
            Else
                stateSaver.Add(Keys.LOGONTYPE, LOGONTYPE)
            End If

        End Sub


        ''' <summary>
        ''' Nothing or an empty name gives Unknown without reaching the Select.
        ''' </summary>
        Friend Function GetProduct() As ProductEnum
            If String.IsNullOrEmpty(PRODUCTNAME) Then Return ProductEnum.Unknown

            ' Both sides are upper-cased, which makes the match case-insensitive: "ts-unified"
            ' gives Unified. There is no trimming, so " TS-Unified" falls through to Unknown.
            Select Case PRODUCTNAME.ToUpper()
                Case "TS-Server".ToUpper() ' Nur TS-Server ist deprecated, andere Produktnamen bleiben, damit die schon ausgelieferten Setups / Setup-Links funktionieren.
                    Return ProductEnum.Sync
                Case "TS-ServerAdministrator".ToUpper()
                    Return ProductEnum.ServerAdministrator
                Case "TS-EasyFax".ToUpper()
                    Return ProductEnum.EasyFax
                Case "TS-EasySuccess".ToUpper()
                    Return ProductEnum.EasySuccess
                Case "TS-DialogCenterSupervisor".ToUpper()
                    Return ProductEnum.DialogCenterSupervisor
                Case "TS-DialogCenterAgent".ToUpper()
                    Return ProductEnum.DialogCenterAgent
                Case "TS-AgentPanel".ToUpper()
                    Return ProductEnum.AgentPanel
                Case "TS-Unified".ToUpper()
                    Return ProductEnum.Unified
                Case "TS-UnifiedClient".ToUpper()
                    Return ProductEnum.UnifiedClient
                Case "TS-EasyFaxPrinter".ToUpper()
                    Return ProductEnum.EasyFaxPrinter
                ' Any name that is not listed, including older or misspelled names, yields Unknown
                ' rather than an exception.
                Case Else
                    Return ProductEnum.Unknown
            End Select

        End Function


#End Region

    End Class

End Namespace
