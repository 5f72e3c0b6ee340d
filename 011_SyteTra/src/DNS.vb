' Queries SRV records through a native DNS query wrapper and turns the unmanaged linked list it
' returns into managed host/port records. It also builds the machine's host name qualified with
' its DNS domain. GetSrvRecords works only on NT platforms and bypasses the resolver cache. It
' returns an empty list for the 9003 status and logs any other failure. After logging it returns
' whatever records were already collected, and it frees the native list whenever a pointer was
' obtained.
Imports System.Net.NetworkInformation
Imports System.Net

Public Class Dns
    Public Class SrvRecord
        Public Property Host As String
        Public Property Port As Short
        Public Overrides Function ToString() As String
            Return String.Format("{0}:{1}", Host, Port)
        End Function
    End Class

    Public Shared Function GetSrvRecords(ByVal needle As String) As List(Of SrvRecord)
        Dim p As New IntPtr
        Dim next_p As New IntPtr
        Dim res As New List(Of SrvRecord)
        Try
            Dim retVal As Integer = 0
            If Not Environment.OSVersion.Platform = PlatformID.Win32NT Then Throw New NotSupportedException
            retVal = SyteTra.WinAPI.DnsApi.DnsQuery(needle, WinAPI.DnsApi.QueryTypes.DNS_TYPE_SRV, WinAPI.DnsApi.QueryOptions.DNS_QUERY_BYPASS_CACHE, 0, p, 0)
            If retVal <> 0 Then
                'Found zero, return empty list 
                If retVal = 9003 Then Return res
                Throw New Exception(retVal.ToString)
            End If
            next_p = p
            Dim rSrv As WinAPI.DnsApi.SRVRecord
            ' Each node's pNext leads to the next record. Only nodes whose wType is 33 are kept,
            ' but every node is still followed, so mixed record types in the answer are skipped
            ' rather than ending the walk.
            While Not next_p.Equals(IntPtr.Zero)
                rSrv = Runtime.InteropServices.Marshal.PtrToStructure(next_p, GetType(WinAPI.DnsApi.SRVRecord))
                If rSrv.wType = 33 Then res.Add(New SrvRecord With {.Host = Runtime.InteropServices.Marshal.PtrToStringAuto(rSrv.pNameTarget), .Port = rSrv.wPort})
                next_p = rSrv.pNext
            End While

        Catch ex As Exception
            Logging.TraceError(ex)
        Finally
            ' This runs on success, on the empty-result return and after logged errors, so the
            ' native list is released on every path that received one.
            If Not p.Equals(IntPtr.Zero) Then SyteTra.WinAPI.DnsApi.DnsRecordListFree(p, 1)
        End Try
        Return res
    End Function

    Public Shared ReadOnly Property GetLocalDomainName As String
        Get
            Dim _Domain As String = IPGlobalProperties.GetIPGlobalProperties.DomainName
            Dim _Hostname As String = System.Net.Dns.GetHostName()
            Dim Fullname As String = ""
            ' Example: host "pc1" and domain "corp.local" give "pc1.corp.local". When no domain is
            ' set, Contains("") is True, so the bare host name is returned without a trailing dot.
            If Not _Hostname.Contains(_Domain) Then
                Fullname = _Hostname & "." & _Domain
            Else
                Fullname = _Hostname
            End If
            Return Fullname
        End Get
    End Property

End Class
