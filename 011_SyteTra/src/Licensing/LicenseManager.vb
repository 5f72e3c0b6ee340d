Imports System.Windows.Forms
Namespace Licensing
Public Class LicenseManager
    ''' <summary>
    ''' Activated is -1 and NotActivated is 0, so a CBool conversion maps Activated and Demo to True
    ''' and NotActivated to False. Activate relies on this when it converts the result of
    ''' IsActivated.
    ''' </summary>
    Public Enum ActivationModes
        Activated = -1
        NotActivated = 0
        Demo = 1
    End Enum

    Public Const TS_AP_ConurrentUser As String = "22f6f37d-e62a-4a36-9aeb-f6e597a7b1de"
    Public Const TS_AP_CallBack As String = "2ee04783-f580-4b8b-b9e3-c23d7839b9ac"

    Public Const UMS_FAX As String = "7cab2954-99ab-4e48-a84b-cea3b9f33b27"
    Public Const UMS_RECORDING As String = "a7166b70-10b6-42d0-8a4a-f5af238b681b"
    Public Const UMS_IVR As String = "54b13502-1733-4c36-bac2-61f39aefe245"
    Public Const UMS_VOICEMAIL As String = "a5805def-aa2c-466f-a7fb-c7e78869efe0"

    ''' <summary>
    ''' StartWebRequest appends the query parameter to this base URI first. It falls back to
    ''' LicenceServerUri2 only when the first request throws.
    ''' </summary>
    Public LicenceServerUri1 As String = "http://licensing.example/LicenseV1/"
    Public LicenceServerUri2 As String = "http://licensing.example/LicenseV1/"
    ''' <summary>
    ''' Created in each constructor and returned by LicenceInfo. Check, ActivatePerWebRequest and
    ''' SetActivationKey all work on this same instance, so values set in one are seen by the
    ''' others.
    ''' </summary>
    Private m_LicInfo As LicInfo

    'Startup werte
    Public ReadOnly Property LicenceInfo() As LicInfo
        Get
            Return m_LicInfo

        End Get

    End Property

    Public CanRunAsDemo As Boolean = True
    ''' <summary>
    ''' Copied into m_LicInfo.RunOutDays only inside the constructors, so changing it after
    ''' construction does not affect the loaded license info.
    ''' </summary>
    Public DemoRuntime As Integer = 44  ' Tage

    Public ArticleNb As Int16

    Public Base_KeyName As String = "Software\EldeTia GmbH\"
    Public Sub_KeyName As String = ""
    ''' <summary>
    ''' The customer ID comes from def_CID when given, otherwise from the stored common settings. If
    ''' both are empty, the license info gets CustomerID 10001 and CID stays empty, which
    ''' IsActivated treats as not activated.
    ''' </summary>
    Public Sub New(ByVal ArticleNb As Int32, ByVal Sub_KeyName As String, ByVal def_CID As String)
        MyClass.ArticleNb = ArticleNb
        Me.Sub_KeyName = Sub_KeyName
        If def_CID = "" Then
            CID = Settings.CommonSettings.Settings.CID
        Else
            CID = def_CID
        End If

        m_LicInfo = New LicInfo
        m_LicInfo.ItemID = ArticleNb
        m_LicInfo.RunOutDays = DemoRuntime

        If CID = "" Then m_LicInfo.CustomerID = 10001

    End Sub

    ''' <summary>
    ''' Same setup as the other constructor, except the article number is derived from the product
    ''' key string instead of being passed in.
    ''' </summary>
    Public Sub New(ByVal def_PID As String, ByVal Sub_KeyName As String, ByVal def_CID As String)

        If def_PID <> "" Then
            ' ArticleNb is read from the first two bytes of the byte key. When def_PID is empty,
            ' ArticleNb keeps its default of 0, and that value becomes ItemID.
            MyClass.ArticleNb = BitConverter.ToInt16(LicKeyGen.GetByteKey(def_PID), 0)
        End If

        Me.Sub_KeyName = Sub_KeyName
        If def_CID = "" Then
            CID = Settings.CommonSettings.Settings.CID
        Else
            CID = def_CID
        End If

        m_LicInfo = New LicInfo
        m_LicInfo.ItemID = ArticleNb
        m_LicInfo.RunOutDays = DemoRuntime

        If CID = "" Then m_LicInfo.CustomerID = 10001

    End Sub

    ''' <summary>
    ''' Returns -1 when no license is found, the remaining demo days in demo mode, and 0 for any
    ''' other license state. IsActivated maps these to ActivationModes.
    ''' </summary>
    Public Function Check() As Integer
        Dim li As LicInfo = LicenceInfo
        ' The stored license key is preferred. When it is empty, the stored customer ID is used as
        ' the key instead.
        LIC = Settings.CommonSettings.Settings.LIC

        If LIC = "" Then LIC = Settings.CommonSettings.Settings.CID

        If LIC = "" Then
        End If

        ' Must be set before LoadLicenseKeyAtClient, because the license info needs the customer
        ' ID to evaluate the key.
        li.CustomerID_Crypt = CID


        Select Case li.LoadLicenseKeyAtClient(LIC)
            Case LicInfo.LicenseStateDef.NoLicense

                Return -1

            Case LicInfo.LicenseStateDef.DemoMode

                ' For example, with RunOutDays 44 and RunningDays 40 the result is 4. A negative
                ' value here falls into the same range as the NoLicense result.
                Return CShort(li.RunOutDays - li.RunningDays)
            Case Else

        End Select


        Return 0


    End Function

    ''' <summary>
    ''' Runs the online activation. It builds a request key, sends it to the license server,
    ''' optionally fetches and checks an encrypted license file, then stores the result. The return
    ''' is an empty string on success, otherwise a message for the user.
    ''' </summary>
    Public Function ActivatePerWebRequest() As String

        Try

            ' 1. Request Daten sammeln
            '************************
            Dim li As LicInfo = LicenceInfo
            Dim Key1 As String = li.CreateLicenseRequestKey

            ' 2. Key1 -> Aktivierungsserver  ->  Erster Validierungscode
            '****************************************************************

            Dim Key2 As String = StartWebRequest("?licenseRequest=" & Key1)
            ' StartWebRequest returns Nothing only when both server URIs failed.
            If Key2 Is Nothing Then
                Return "Lizenzserver konnte nicht erreicht werden"
            End If

            Dim lc As String = ""
            ' The license file request reuses the same request key. CheckLicFile fills the shared
            ' license file info before the keys are saved.
            If Me.NeedLicFile Then
                lc = StartWebRequest("?licenseFileRequest=" & Key1)
                CheckLicFile(lc)
            End If
            ' 4. Key2 + Key3 -> Lic.-Info
            '**************************
            Dim tx As String = SetActivationKey(Key1, Key2, lc)

            Return tx

        Catch ex As Exception
            Logging.TraceError("Aktivierung fehlgeschalgen ", ex)
            Return ex.Message
        End Try


    End Function

    ''' <summary>
    ''' Returns the whole response body, or Nothing when both servers fail. Any exception in the
    ''' first attempt, including while setting credentials, leads to the second attempt.
    ''' </summary>
    Public Function StartWebRequest(ByVal Parameter As String) As String
        Dim WebReq As System.Net.HttpWebRequest
        Dim WebResp As System.Net.WebResponse = Nothing
        Dim sr As System.IO.StreamReader

        Try

            ' The parameter is appended directly, so the caller must supply the leading
            ' "?name=value" part.
            WebReq = System.Net.HttpWebRequest.Create(LicenceServerUri1 & Parameter)
            WebReq.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials

            WebReq.Proxy.Credentials = WebReq.Credentials

            WebResp = WebReq.GetResponse()
        Catch ex As System.Exception
            ' Only the second attempt's failure ends the method. The retry is sent without the
            ' default network credentials.
            Logging.TraceError(ex)

            Try
                WebReq = System.Net.HttpWebRequest.Create(LicenceServerUri2 & Parameter)
                WebResp = WebReq.GetResponse()
            Catch ex2 As Exception
                Logging.TraceError(ex2)
                Return Nothing
            End Try


        End Try

        If WebResp Is Nothing Then Return Nothing

        sr = New System.IO.StreamReader(WebResp.GetResponseStream)
        Dim vReturn As String = sr.ReadToEnd()


        sr.Close()

        Return vReturn
    End Function

    ''' <summary>
    ''' The license key is built from the two keys, and success requires that key and both inputs to
    ''' be non-empty. On success the customer ID, license key and license file text are persisted
    ''' through SaveAppSettings.
    ''' </summary>
    Public Function SetActivationKey(ByVal Key2 As String, ByVal Key3 As String, ByVal LC As String) As String
        Dim li As LicInfo = LicenceInfo

        Dim ikey As String = li.CreateLicenseKey(Key2, Key3)

        ' The And operator evaluates all three comparisons. A failure falls through to the error
        ' return below.
        If ikey <> "" And Key2 <> "" And Key3 <> "" Then

            If Me.NeedLicFile Then

                ' A license file shorter than 101 characters is treated as missing. Activation is
                ' still saved, but a warning text is returned instead of an empty string.
                If LC.Length > 100 Then
                    SaveAppSettings(li.CustomerID_Crypt, ikey, LC)

                    Logging.TraceInformation("Aktivierung erfolgreich: Anzahl der Lizenzen" & CInt(li.Amount))

                    Return ""
                Else
                    SaveAppSettings(li.CustomerID_Crypt, ikey, LC)
                    Logging.TraceWarning("Aktivierung erfolgreich, jedoch keine Lizenzdatei vorhanden!")

                    Return "Aktivierung durchgeführt, jedoch keine Lizenzdatei vorhanden!"
                End If

            Else

                SaveAppSettings(li.CustomerID_Crypt, ikey, LC)
                Logging.TraceInformation("Aktivierung erfolgreich: Anzahl der Lizenzen" & CInt(li.Amount))

                Return ""
            End If

        End If

        Logging.WriteLine("Aktivierung Fehlerhaft ")
        ' Callers treat any non-empty return as failure. The text includes the computed key to
        ' help with support.
        Return "Validierungcode ungültig! " & vbCrLf & Key3 & vbCrLf & ikey

    End Function

    ''' <summary>
    ''' Assigns the three values and then calls Save. Without Save, the values would not be
    ''' persisted by this method, and IsActivated reads the stored CID and LC back later.
    ''' </summary>
    Private Sub SaveAppSettings(ByVal CID As String, ByVal Lic As String, ByVal LC As String)
        Settings.CommonSettings.Settings.CID = CID
        Settings.CommonSettings.Settings.LIC = Lic
        Settings.CommonSettings.Settings.LC = LC
        Settings.CommonSettings.Save()
    End Sub

    'Privates.


    Private Shared LicManager As LicenseManager = Nothing
    ''' <summary>
    ''' Customer ID chosen in the constructor. An empty value makes IsActivated return NotActivated
    ''' without calling Check.
    ''' </summary>
    Private CID As String = ""
    Private LIC As String = ""

    ''' <summary>
    ''' Reads a value under HKEY_LOCAL_MACHINE at Base_KeyName plus Sub_KeyName. The default is
    ''' returned when the key does not exist.
    ''' </summary>
    Private Function GetKey(ByVal Name As String, ByVal DefaultValue As Object) As Object
        ' get value in BAse Key

        Dim R_Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Base_KeyName & Sub_KeyName)
        If R_Key IsNot Nothing Then
            Return R_Key.GetValue(Name, DefaultValue)
        Else

            Return DefaultValue
        End If

    End Function

    ''' <summary>
    ''' Opens the key for writing and creates it first when it is missing. Any error, such as
    ''' missing rights to write under HKEY_LOCAL_MACHINE, is logged and not raised to the caller.
    ''' </summary>
    Private Sub SetKey(ByVal Name As String, ByVal Value As Object)
        'Schlüssel in Base-Key

        Dim R_Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Base_KeyName & Sub_KeyName, True)
        Try


            If R_Key IsNot Nothing Then
                R_Key.SetValue(Name, Value)
            Else
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey(Base_KeyName & Sub_KeyName, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)

                R_Key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Base_KeyName & Sub_KeyName, True)
                R_Key.SetValue(Name, Value)
            End If
        Catch ex As Exception
            Logging.TraceError("Error in Reg Key-Setting ", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Decrypts the license file text with a key derived from the shared LicManager's request key
    ''' and customer ID. It then deserializes the result into both shared license file fields.
    ''' CheckKey and CheckVersion read only the "used" copy.
    ''' </summary>
    Public Sub CheckLicFile(ByRef LC As String)
        Try

            ' Cleared first, so a failed decryption or deserialization leaves both fields Nothing
            ' instead of keeping an earlier file's data.
            _CurrentLicFileInfo = Nothing
            _UsedLicFileInfo = Nothing

            ' Uses the shared instance, not Me, so IsActivated or Activate must have set
            ' LicManager before this runs.
            Dim key As Object = LicManager.LicenceInfo.CreateLicenseRequestKey

            Dim LicKey_1 As String = LicManager.LicenceInfo.GetLicKey1(key)

            Dim encryptoServiceProvider As Object = Security.Cryptography.GetCrypto(LicKey_1, LicenseManager.LicManager.LicenceInfo.CustomerID_Crypt)

            ' decrypt LC

            Dim tx As String = Security.Cryptography.Decrypt(LC, encryptoServiceProvider)


            If String.IsNullOrEmpty(tx) = False Then

                ' Deserialized twice from the same text. This gives each shared field its own
                ' result of the deserializer call.
                _CurrentLicFileInfo = xml_Serializer.Deserializer(tx, GetType(Manager.LicFileInfo), True)
                _UsedLicFileInfo = xml_Serializer.Deserializer(tx, GetType(Manager.LicFileInfo), True)

            Else
                Logging.TraceError("Lizenzinformation ungültig!")
            End If


        Catch ex As Exception
            Logging.TraceError("Lizenzinformation ungültig!", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Filled by CheckLicFile and reset by IsActivated. Nothing here means no valid license file,
    ''' and then CheckKey returns 0 and CheckVersion returns 0.
    ''' </summary>
    Protected Shared _UsedLicFileInfo As Manager.LicFileInfo
    Protected Shared _CurrentLicFileInfo As Manager.LicFileInfo
    Friend Shared ReadOnly Property CurrentLicFileInfo As Manager.LicFileInfo
        Get
            Return _CurrentLicFileInfo
        End Get
    End Property

    ''' <summary>
    ''' Set by Activate before the wizard runs. When true, ActivatePerWebRequest also requests a
    ''' license file, and SetActivationKey reports when none was received.
    ''' </summary>
    Public NeedLicFile As Boolean = False
    ''' <summary>
    ''' Reloads the stored settings and re-reads the license file into the shared fields. It only
    ''' does this while a shared manager exists and the stored license file text is non-empty.
    ''' Errors are only logged.
    ''' </summary>
    Public Shared Sub Reload()

        Try
            If LicManager IsNot Nothing Then
                SyteTra.Settings.CommonSettings.Load()
                If String.IsNullOrEmpty(SyteTra.Settings.CommonSettings.Settings.LC) = False Then
                    LicManager.CheckLicFile(SyteTra.Settings.CommonSettings.Settings.LC)

                End If

            End If


        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sums ValidAmount over every license file element whose DB_Key matches ignoring case. For
    ''' example, two elements with key "abc" and amounts 2 and 3 give 5. No file or no match gives
    ''' 0.
    ''' </summary>
    Public Shared Function CheckKey(ByVal Key As String) As Integer
        Dim ValidAmounts As Integer = 0

        If _UsedLicFileInfo IsNot Nothing Then
            For Each Element As Manager.LicFileElement In _UsedLicFileInfo.ListOfLicFileElements
                If Element.DB_Key.ToUpper = Key.ToUpper Then
                    ValidAmounts += Element.ValidAmount
                End If
            Next
        End If
        Return ValidAmounts

    End Function

    ''' <summary>
    ''' Returns 1 when any element named "Version…" with a positive amount meets the minimum,
    ''' otherwise 0.
    ''' </summary>
    Public Shared Function CheckVersion(ByVal MinimumVersion As String) As Integer
        If _UsedLicFileInfo Is Nothing Then
            Logging.TraceWarning("CheckVersion invalid - CurrentLicFileInfo Is Nothing!")
        Else

            For Each Element As Manager.LicFileElement In _UsedLicFileInfo.ListOfLicFileElements
                If Element.Name.StartsWith("Version", StringComparison.OrdinalIgnoreCase) Then
                    ' "Version" has seven characters, so the rest of the name, trimmed, is the
                    ' licensed version text.
                    Dim Name As String = Trim(Element.Name.Substring(7))
                    Name &= "99999999999"
                    ' This is a string comparison. The appended nines let a shorter licensed
                    ' version cover longer minimums: "Version 5" becomes "599999999999", which
                    ' sorts after "5.2" because '9' follows '.', while "Version 4" does not.
                    If Name >= MinimumVersion Then
                        If Element.ValidAmount > 0 Then
                            Return 1
                        End If
                    End If
                End If
            Next
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Returns True only when NewVersion is higher at the first dot-separated position where the
    ''' two versions differ. Either string being blank gives False.
    ''' </summary>
    Public Shared Function IsNewVersion(ByVal CurrentVersion As String, ByVal NewVersion As String) As Boolean
        Dim result As Boolean = False
        If Trim(CurrentVersion) = "" Or Trim(NewVersion) = "" Then Return False


        Dim SplittedV_1() As String, SplittedV_2() As String
        SplittedV_1 = Split(CurrentVersion, ".")
        SplittedV_2 = Split(NewVersion, ".")

        ' The shorter version is padded with "0" parts. For example, "1.2" against "1.2.1"
        ' compares 1.2.0 with 1.2.1, and the last part decides, giving True.
        Dim Maximum As Integer = Math.Max(SplittedV_1.Length, SplittedV_2.Length)
        If SplittedV_1.Length < Maximum Then
            Dim i As Integer = SplittedV_1.Length
            ReDim Preserve SplittedV_1(Maximum - 1)
            For l As Integer = i To Maximum - 1
                SplittedV_1(l) = "0"
            Next
        End If
        If SplittedV_2.Length < Maximum Then
            Dim i As Integer = SplittedV_2.Length
            ReDim Preserve SplittedV_2(Maximum - 1)
            For l As Integer = i To Maximum - 1
                SplittedV_2(l) = "0"
            Next
        End If

        For i As Integer = 0 To Maximum - 1
            ' Val turns non-numeric parts into 0, so "1.a" compares like "1.0". Equal versions end
            ' the loop with result still False.
            Dim diffe As Double = Val(SplittedV_2(i)) - Val(SplittedV_1(i))
            If diffe < 0 Then result = False : Exit For
            If diffe = 0 Then Continue For
            If diffe > 0 Then result = True : Exit For
        Next

        Return result
    End Function

    ''' <summary>
    ''' Compares the major, minor, build and fourth parts in order. An "x" in VersionToCompare skips
    ''' that part, and Ignore_Build skips the third part. Errors are logged and give False.
    ''' </summary>
    Public Shared Function Is_VersionGreaterThan(ByVal Version As String, ByVal VersionToCompare As String, ByVal Ignore_Build As Boolean) As Boolean

        Try
            ' A missing comparison version means any version with a positive major part is
            ' greater.
            If String.IsNullOrEmpty(VersionToCompare) Then VersionToCompare = "0.0.0.0"

            Dim v1() As String = Version.ToLower.Split(".")
            Dim v2() As String = VersionToCompare.ToLower.Split(".")

            If v1.Length = 0 Or v2.Length = 0 Then Return True

            ' For example, "2.1.5" against "2.x" has an equal major part and a skipped minor part,
            ' and no third part to compare, so the result is False.
            If v1.Length > 0 AndAlso v2.Length > 0 AndAlso v2(0) <> "x" AndAlso Val(v1(0)) > Val(v2(0)) Then Return True
            If v1.Length > 0 AndAlso v2.Length > 0 AndAlso v2(0) <> "x" AndAlso Val(v1(0)) < Val(v2(0)) Then Return False
            If v1.Length > 1 AndAlso v2.Length > 1 AndAlso v2(1) <> "x" AndAlso Val(v1(1)) > Val(v2(1)) Then Return True
            If v1.Length > 1 AndAlso v2.Length > 1 AndAlso v2(1) <> "x" AndAlso Val(v1(1)) < Val(v2(1)) Then Return False
            ' "2.1.5" against "2.1.3" returns True here, but with Ignore_Build set it falls
            ' through and returns False.
            If v1.Length > 2 AndAlso v2.Length > 2 AndAlso Ignore_Build = False AndAlso v2(2) <> "x" AndAlso Val(v1(2)) > Val(v2(2)) Then Return True
            If v1.Length > 2 AndAlso v2.Length > 2 AndAlso Ignore_Build = False AndAlso v2(2) <> "x" AndAlso Val(v1(2)) < Val(v2(2)) Then Return False
            ' The fourth part is only checked for being greater, so equal or lower values end in
            ' False.
            If v1.Length > 3 AndAlso v2.Length > 3 AndAlso v2(3) <> "x" AndAlso Val(v1(3)) > Val(v2(3)) Then Return True


        Catch ex As Exception
            Logging.TraceError(ex)
        End Try


        Return False

    End Function

    ''' <summary>
    ''' Uses ProductEnum.Unknown for callers that only know the numeric product id.
    ''' </summary>
    Public Shared Function IsActivated(ByVal productId As Int32, Optional ByVal CID As String = "", Optional ByVal NeedLicFile As Boolean = False) As ActivationModes

        Return IsActivated(Setup.Configuration.ProductEnum.Unknown, productId, CID, NeedLicFile)

    End Function

    ''' <summary>
    ''' Replaces the shared LicManager and checks its stored license. A positive Check result maps
    ''' to Demo, zero to NotActivated, and a negative result to Activated. When NeedLicFile is set,
    ''' a missing or unreadable license file forces NotActivated.
    ''' </summary>
    Public Shared Function IsActivated(ByVal product As Setup.Configuration.ProductEnum, ByVal productId As Int32, Optional ByVal CID As String = "", Optional ByVal NeedLicFile As Boolean = False) As ActivationModes
        Dim config As New Setup.Configuration(product, productId)

        If String.IsNullOrEmpty(CID) Then CID = config.GetAppSetting("CID")

        ' This shared instance is what CheckLicFile, Reload and the activation wizard work on.
        ' Activate sets it back to Nothing when it finishes.
        LicManager = New LicenseManager(productId, config.ActivationSubKeyName, CID)

        'if CID is Empty then Not Activated.
        If String.IsNullOrEmpty(LicManager.CID) Then
            Return ActivationModes.NotActivated
        End If


        ' The shared license file info is cleared after Check. It is only reloaded when the result
        ' is non-zero and license file text is stored.
        Dim ResultcCode As Integer = LicManager.Check
        _CurrentLicFileInfo = Nothing
        _UsedLicFileInfo = Nothing
        If ResultcCode <> 0 And String.IsNullOrEmpty(Settings.CommonSettings.Settings.LC) = False Then   'Aktivierung überprüfen
            LicManager.CheckLicFile(Settings.CommonSettings.Settings.LC)
        End If
        ' The license file requirement is tested before the Check result, so it also overrides a
        ' Demo result.
        If NeedLicFile And _UsedLicFileInfo Is Nothing Then
            Return ActivationModes.NotActivated
        ElseIf ResultcCode > 0 Then
            Return ActivationModes.Demo
        ElseIf ResultcCode = 0 Then
            Return ActivationModes.NotActivated
        Else

            Return ActivationModes.Activated
        End If

    End Function

    ''' <summary>
    ''' Passes ProductEnum.Unknown with the numeric product id.
    ''' </summary>
    Public Shared Function Activate(ByVal productId As Int32, ByVal item As String, ByVal NeedLicFile As Boolean, Optional ByVal NeedProcessElevated As Boolean = True) As Boolean
        Return Activate(Setup.Configuration.ProductEnum.Unknown, productId, item, NeedLicFile, NeedProcessElevated)
    End Function

    ''' <summary>
    ''' Accepts either a plain customer ID or "ACTIVATE" optionally followed by "=" and an ID. If
    ''' elevation is needed, the process is restarted elevated; otherwise the activation wizard is
    ''' shown. The return is False only when the product ends up not activated.
    ''' </summary>
    Public Shared Function Activate(ByVal product As Setup.Configuration.ProductEnum, ByVal productId As Int32, ByVal item As String, ByVal NeedLicFile As Boolean, Optional ByVal NeedProcessElevated As Boolean = True) As Boolean
        Dim ret As Boolean = True
        Dim config As New Setup.Configuration(product, productId)

        Dim ActivatingProcess As Boolean = False
        Dim CID As Object = config.GetAppSetting("CID")

        ' For example, "ACTIVATE=12345" becomes "=12345" after removing eight characters, and then
        ' "12345". A bare "ACTIVATE" keeps the CID from the configuration.
        If item.ToUpper.StartsWith("ACTIVATE") Then
            'Aktivierungstyp2: ACTIVATE={CID}
            Dim cid_Tmp As String = item.Substring(8)
            cid_Tmp = cid_Tmp.Replace("=", "")
            If String.IsNullOrEmpty(cid_Tmp.Trim) = False Then
                CID = cid_Tmp
            End If
            ActivatingProcess = True
        Else
            CID = item
        End If


        ' Called for its side effect: it creates the shared LicManager that the wizard below
        ' needs.
        Dim tes As ActivationModes = IsActivated(product, config.ProductId, CID, NeedLicFile)

        If tes = ActivationModes.Activated Then
        End If


        'If Not Elevated.. restart Process as Admin.
        If Not Setup.UacHelper.IsProcessElevated And NeedProcessElevated Then

            ' The elevated copy gets "ACTIVATE=" plus the original item, so it takes the ACTIVATE
            ' branch above when it starts.
            If item.ToUpper.StartsWith("ACTIVATE=") = False Then
                item = "ACTIVATE=" & item
            End If
            Setup.UacHelper.StartElevatedProcess(IO.Path.Combine(config.AppPath, config.AppName), item)

            ' Re-checked with the CID from the configuration. Through CBool, both Activated and
            ' Demo count as success.
            ret = CBool(IsActivated(product, config.ProductId))
            LicManager = Nothing
            Return ret
        End If

        Trace.TraceInformation(item)
        'If Not Activated Then show Wizzard:
        LicManager.NeedLicFile = NeedLicFile
        ' The wizard works on the shared manager. Its CustomerID_Crypt afterwards holds the
        ' customer ID used for the final check.
        WIZ_Activation.Show_Wizzard(LicManager)
        CID = LicManager.LicenceInfo.CustomerID_Crypt


        'Prüfen ob Aktivierung geklappt hat:
        If IsActivated(product, config.ProductId, CID, NeedLicFile) = ActivationModes.NotActivated Then
            MessageBox.Show("Leider können Sie dieses Produkt nicht länger nutzen." & vbCrLf & "Falls die dieses Produkt dennoch benutzen möchten, führen Sie die Aktivierung durch.", "Demo abgelaufen", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            ret = False
        Else
            ' The customer ID is only persisted when the new check is not NotActivated.
            config.UpdateMsiProperty("CID", CID)
            config.SaveAppSetting("CID", CID)
        End If
        ' Cleared so a later CheckLicFile or Reload cannot use this manager after activation ends.
        LicManager = Nothing
        Return ret
    End Function


End Class
End Namespace
