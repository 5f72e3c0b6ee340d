Imports System.Net.NetworkInformation
Imports System.Security.Cryptography

Namespace Licensing
Public Class LicInfo

    ''' <summary>
    ''' Results of LoadLicenseKeyAtClient that LicenseManager.Check tells apart: 0 for a valid
    ''' key with an amount (no licence limit), 16 for a valid key without amount (demo, counted
    ''' from the key's date).
    ''' </summary>
    Public Enum LicenseStateDef
        NoLicense = 0
        DemoMode = 16
    End Enum

    ''' <summary>
    ''' The six address bytes of the machine this licence is bound to. A successful
    ''' LoadLicenseKeyAtClient or a fallback to GetMAC replaces the array. LoadLicenseRequestKey
    ''' overwrites it byte by byte in place.
    ''' </summary>
    Private m_Mac As Byte() = New Byte(5) {}
    Private m_CustomerID As Integer = 0
    Private m_ItemID As Integer = 0
    Private m_Amount As Short = 0
    ''' <summary>
    ''' Days after the fixed base date used by GetDateByte. It is set from bytes 6–7 of a full key,
    ''' or to today for a key that holds only the customer ID.
    ''' </summary>
    Private m_LicDate As Short
    ''' <summary>
    ''' Days a key without an amount stays usable after its date; checked in LoadLicenseKeyAtClient.
    ''' </summary>
    Private m_RunOutDays As Short = 45
    ''' <summary>
    ''' True only after LoadLicenseKeyAtClient reaches its final checks, that is, on the results 0
    ''' and 16.
    ''' </summary>
    Private m_Valid As Boolean = False

    ''' <summary>
    ''' Every read also saves the application settings, so MACAddress and the key builders trigger a
    ''' save too.
    ''' </summary>
    Public ReadOnly Property MAC() As Byte()
        Get
            'Sicherung Speichern
            My.Settings.Save()
            Return m_Mac
        End Get
    End Property

    Public ReadOnly Property MACAddress As String
        Get
            Dim S As String = ""

            For Each Y As Byte In MAC
                ' Each byte becomes two upper-case hex digits followed by a space, e.g. {&H0A,
                ' &HFF} gives "0A FF" after the trim.
                S &= Right("0" & Hex(Y), 2) & " "
            Next

            Return S.Trim
        End Get
    End Property

    Property CustomerID As Integer
        Get
            Return m_CustomerID
        End Get
        Set(value As Integer)
            m_CustomerID = value
        End Set
    End Property

    Property CustomerID_Crypt As String
        Get
            ' Four ID bytes encode to five bytes, which is eight key characters. This is the short
            ' key form that LoadLicenseKeyAtClient handles in its Else branch.
            Return LicKeyGen.GetLicKey(BitConverter.GetBytes(CustomerID))
        End Get
        Set(value As String)
            Try
                ' If decoding fails or gives too few bytes, the exception is swallowed and the
                ' previous customer ID stays.
                m_CustomerID = BitConverter.ToInt32(LicKeyGen.GetByteKey(value), 0)
            Catch ex As Exception

            End Try
        End Set
    End Property

    Property ItemID As Short
        Get
            Return m_ItemID
        End Get
        Set(value As Short)
            m_ItemID = value
        End Set
    End Property

    Property Amount As Short
        Get
            Return m_Amount
        End Get
        Set(value As Short)
            m_Amount = value
        End Set
    End Property


    ReadOnly Property LicDate() As Date
        Get
            ' Inverse of GetDateByte: the stored day count is added back onto the same base date.
            Return CDate("09.01.1969").AddDays(m_LicDate)
        End Get
    End Property

    ReadOnly Property RunningDays As Short
        Get
            ' Whole days since the key date, negative if the key date lies after today.
            Return Math.Round(Today.Subtract(LicDate).TotalDays)
        End Get
    End Property

    Property RunOutDays As Short
        Get
            Return m_RunOutDays
        End Get
        Set(value As Short)
            m_RunOutDays = value
        End Set
    End Property

    ReadOnly Property IsCustomeridValid() As Boolean
        Get
            Select Case CustomerID
                ' Inclusive range: 10000 and 900000 both pass.
                Case 10000 To 900000 : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    ReadOnly Property IsLicenseValid() As Boolean
        Get
            Return m_Valid
        End Get
    End Property

    ''' <summary>
    ''' Takes the customer ID at bytes 2–5 and the MAC at bytes 8–13 of a full key. It re-encodes
    ''' them as MAC followed by ID. A short or unreadable key gives a fixed fallback string.
    ''' </summary>
    Public Function GetLicKey1(ByVal LicKey As String) As String
        Try
            If LicKey = "" Then LicKey = CustomerID_Crypt

            Dim Bytes() As Byte = LicKeyGen.GetByteKey(LicKey)
            If Bytes.Length > 6 Then

                Dim CustomerIDx As Object = BitConverter.ToInt32(Bytes, 2)
                Dim MAC(5) As Byte
                For A As Integer = 0 To MAC.Length - 1
                    MAC(A) = Bytes(8 + A)
                Next

                Dim BA As New ArrayList
                AddBytes(BA, MAC)
                AddBytes(BA, BitConverter.GetBytes(CustomerIDx))

                Return LicKeyGen.GetLicKey(CType(BA.ToArray(GetType(Byte)), Byte()))

            Else
                Return "123456789012345"
            End If

        Catch ex As Exception
            Return "123456789012345"
        End Try
    End Function


    ''' <summary>
    ''' Checks run in a fixed order and the first failure returns its code. The codes are 1
    ''' (customer differs), 10 (ID out of range), 2 (date after today), 3 (MAC not on this machine),
    ''' 4 (item differs), 9 (checksum), 15 (demo expired). On success it returns 16 for a demo or 0
    ''' for a licence. The Else branch returns -1, and any exception returns -2.
    ''' </summary>
    Public Function LoadLicenseKeyAtClient(ByVal LicKey As String) As Integer '0=Licence ok, -1 Fukt Ok, -2 Error, else Error Code
        Try
            m_Valid = False
            If LicKey = "" Then LicKey = CustomerID_Crypt

            Dim Bytes() As Byte = LicKeyGen.GetByteKey(LicKey)

            If Bytes.Length > 6 Then

                'Lizenz Key
                Dim CustomerIDx As Object = BitConverter.ToInt32(Bytes, 2)
                ' The date must be set before RunningDays is read two lines below.
                m_LicDate = BitConverter.ToUInt16(Bytes, 6)
                If Not CustomerIDx = CustomerID Then Return 1
                If Not IsCustomeridValid Then Return 10
                If RunningDays < 0 Then Return 2

                Dim MAC(5) As Byte
                For A As Integer = 0 To MAC.Length - 1
                    MAC(A) = Bytes(8 + A)
                Next
                If Not CheckMac(MAC) Then Return 3

                Dim ItemIDx As Object = BitConverter.ToUInt16(Bytes, 14)
                If Not ItemIDx = ItemID Then Return 4
                Amount = BitConverter.ToUInt16(Bytes, 16)

                ' Bytes 0–17 are summed against the stored checksum byte at index 18, matching
                ' what CreateLicenseKey appends.
                Dim CS1 As Object = CSum(Bytes, 17)
                Dim CS2 As Byte = Bytes(18)
                If Not CS1 = CS2 Then Return 9

                ' Example: with RunOutDays 45 and Amount 0, a key dated 50 days ago returns 15. At
                ' 40 days it passes and returns 16.
                If RunningDays > RunOutDays And Amount < 1 Then Return 15

                m_Valid = True
                If Amount = 0 Then Return 16

                ' Only a licensed key (nonzero amount) adopts the key's MAC; demo results keep the
                ' previous one.
                m_Mac = MAC

                Return 0
            Else
                ' A short key carries only the customer ID at offset 0. Here the range is checked
                ' before the comparison, the reverse of the full-key order.
                Dim CustomerIDx As Object = BitConverter.ToInt32(Bytes, 0)
                If Not IsCustomeridValid Then Return 10
                If Not CustomerIDx = CustomerID Then Return 1
                ' The date is set to today, so RunningDays reads 0 after this result.
                m_LicDate = BitConverter.ToUInt16(GetDateByte(), 0)
                Return -1
            End If

        Catch ex As Exception
            Return -2
        End Try

    End Function



    ''' <summary>
    ''' Layout is LicID (2), CustomerID (4), MAC (6), ItemID (2), 14 bytes in all.
    ''' LoadLicenseRequestKey reads these offsets back.
    ''' </summary>
    Public Function CreateLicenseRequestKey() As String
        Dim BA As New ArrayList
        Dim RandomBytes(1) As Byte
        Using Rng As New RNGCryptoServiceProvider
            Rng.GetBytes(RandomBytes)
        End Using
        ' Two random bytes give 0–65535; Mod 32000 keeps the value in 0–31999 so it fits a Short.
        Dim LicID As Short = CShort(BitConverter.ToUInt16(RandomBytes, 0) Mod 32000)

        ' If the stored MAC is not found on this machine, the first suitable local adapter is used
        ' instead.
        If Not CheckMac(m_Mac) Then
            m_Mac = GetMAC(0)
        End If

        AddBytes(BA, BitConverter.GetBytes(LicID))
        AddBytes(BA, BitConverter.GetBytes(CustomerID))
        AddBytes(BA, MAC)
        AddBytes(BA, BitConverter.GetBytes(ItemID))

        Return LicKeyGen.GetLicKey(CType(BA.ToArray(GetType(Byte)), Byte()))

    End Function


    Public Function LoadLicenseRequestKey(ByVal LicKey As String) As Byte()

        Dim Bytes() As Byte = LicKeyGen.GetByteKey(LicKey)
        If Bytes.Length > 6 Then

            CustomerID = BitConverter.ToInt32(Bytes, 2)
            For A As Integer = 0 To m_Mac.Length - 1
                m_Mac(A) = Bytes(6 + A)
            Next
            m_ItemID = BitConverter.ToUInt16(Bytes, 12)
        Else
            CustomerID = BitConverter.ToInt32(Bytes, 0) 'Only CustomerID
        End If

        Return Bytes

    End Function

    'Generates the Licence Answer key only
    Public Function CreateLicenseAnswerKey(ByVal RequestKey As String) As String
        ' Loading the request also sets CustomerID, the MAC and ItemID on this instance. The
        ' answer is the request's two LicID bytes followed by the current Amount, 4 bytes in all.
        Dim Bytes() As Byte = Me.LoadLicenseRequestKey(RequestKey)
        Dim BA As New ArrayList
        BA.Add(Bytes(0))
        BA.Add(Bytes(1))
        LicInfo.AddBytes(BA, BitConverter.GetBytes(Amount))
        Return LicKeyGen.GetLicKey(CType(BA.ToArray(GetType(Byte)), Byte()))

    End Function

    ''' <summary>
    ''' Only the LicID bytes of the request are compared. CustomerID, MAC and ItemID come from this
    ''' instance, so the request must be loaded first. Amount is taken from the answer.
    ''' </summary>
    Public Function CreateLicenseKey(ByVal RequestKey As String, ByVal AnswerKey As String) As String

        Dim Bytes() As Byte = LicKeyGen.GetByteKey(RequestKey)
        Dim VBytes() As Byte = LicKeyGen.GetByteKey(AnswerKey)

        If Bytes.Length = 0 Then
            Return "Kein Aktivierungcode"
        End If
        If VBytes.Length = 0 Then
            Return "Kein Validierungscode"
        End If

        ' A mismatched answer yields an empty string rather than a message.
        If Not VBytes(0) = Bytes(0) Then Return ""
        If Not VBytes(1) = Bytes(1) Then Return ""

        Amount = BitConverter.ToInt16(VBytes, 2)

        Dim BA As New ArrayList
        Randomize()
        ' A fresh LicID in 0–31999; it is not the request's LicID.
        Dim LicID As Short = CShort(Int(Rnd() * 32000))

        AddBytes(BA, BitConverter.GetBytes(LicID))
        AddBytes(BA, BitConverter.GetBytes(CustomerID))
        AddBytes(BA, GetDateByte)
        AddBytes(BA, MAC)
        AddBytes(BA, BitConverter.GetBytes(ItemID))
        AddBytes(BA, BitConverter.GetBytes(Amount))

        ' The 18 bytes (indices 0–17) are summed and the low byte is appended as byte 18.
        Dim CS As Byte = CSum(CType(BA.ToArray(GetType(Byte)), Byte()), 17)
        BA.Add(CS)
        Return LicKeyGen.GetLicKey(CType(BA.ToArray(GetType(Byte)), Byte()))

    End Function


    ''' <summary>
    ''' Sums indices 0 through RemoveByte inclusive and keeps the low byte. Example: a sum of 300
    ''' (&amp;H12C) gives &amp;H2C = 44.
    ''' </summary>
    Public Shared Function CSum(ByVal Key() As Byte, ByVal RemoveByte As Integer) As Byte
        Dim xsum As Long = 0
        For A As Integer = 0 To RemoveByte
            xsum = xsum + Key(A)
        Next
        Dim bytes() As Byte = BitConverter.GetBytes(xsum)
        Return bytes(0)
    End Function


    ''' <summary>
    ''' The first pass accepts only interfaces that are up; the second accepts any status. Both skip
    ''' empty addresses and return the first match in enumeration order, or Nothing if none match.
    ''' </summary>
    Public Shared Function GetMAC(ByVal Nb As Integer) As Byte()
        Dim X As PhysicalAddress
        Dim I As Integer = 0

        For Each NI As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces

            If NI.OperationalStatus = OperationalStatus.Up Then

                Select Case NI.NetworkInterfaceType
                    Case NetworkInterfaceType.Ethernet, NetworkInterfaceType.Ethernet3Megabit, NetworkInterfaceType.FastEthernetT, NetworkInterfaceType.FastEthernetFx, NetworkInterfaceType.Wireless80211, NetworkInterfaceType.GigabitEthernet
                        X = NI.GetPhysicalAddress
                        If NI.GetPhysicalAddress.ToString = "" Then GoTo Weiter
                        Return X.GetAddressBytes
Weiter:
                End Select
            End If
        Next

        For Each NI As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
            Select Case NI.NetworkInterfaceType
                Case NetworkInterfaceType.Ethernet, NetworkInterfaceType.Ethernet3Megabit, NetworkInterfaceType.FastEthernetT, NetworkInterfaceType.FastEthernetFx, NetworkInterfaceType.Wireless80211, NetworkInterfaceType.GigabitEthernet
                    X = NI.GetPhysicalAddress
                    If NI.GetPhysicalAddress.ToString = "" Then GoTo Weiter2
                    Return X.GetAddressBytes
Weiter2:
            End Select
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' Interfaces of any status count. Only the first six bytes are compared, so MAC must hold at
    ''' least six.
    ''' </summary>
    Public Shared Function CheckMac(ByVal MAC() As Byte) As Boolean

        Dim X As PhysicalAddress

        For Each NI As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
            Select Case NI.NetworkInterfaceType

                Case NetworkInterfaceType.Ethernet, NetworkInterfaceType.Ethernet3Megabit, NetworkInterfaceType.FastEthernetT, NetworkInterfaceType.FastEthernetFx, NetworkInterfaceType.Wireless80211, NetworkInterfaceType.GigabitEthernet

                    X = NI.GetPhysicalAddress
                    If Not X.ToString = "" Then
                        Dim XXA As Byte() = X.GetAddressBytes
                        Dim OK As Boolean = True
                        For A As Integer = 0 To 5
                            If Not XXA(A) = MAC(A) Then OK = False
                        Next
                        If OK Then Return True
                    End If

            End Select
        Next
        Return False
    End Function


    ''' <summary>
    ''' Whole days since the base date as a Short, in machine byte order (2 bytes).
    ''' </summary>
    Public Shared Function GetDateByte() As Byte()
        Dim D As Short = Math.Round(Today.Subtract(CDate("09.01.1969")).TotalDays)
        Return BitConverter.GetBytes(D)
    End Function


    ''' <summary>
    ''' Appends each byte in order; the list is the buffer the callers turn into a Byte array.
    ''' </summary>
    Public Shared Sub AddBytes(ByRef A As ArrayList, ByVal Bytes As Byte())
        For Each Y As Byte In Bytes
            A.Add(Y)
        Next
    End Sub

End Class
End Namespace
