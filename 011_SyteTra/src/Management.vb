' Wraps WMI access to Windows machines. The constructor keeps a user, password and domain, which
' GetManagementScope turns into NTLM connection options for a machine's root\cimv2 namespace.
' RunQuery runs a query against such a scope. The shared StartService uses none of that state: it
' relaunches the program elevated if needed and starts a local service.
Imports System.Management

Public Class Management

    Dim m_domain As String = ""
    Dim m_user As String = ""
    Dim m_password As String = ""

    ''' <summary>
    ''' Frame 1 of a new stack trace is the method that read this property, so the prefix names the
    ''' caller, e.g. "Management::RunQuery | ".
    ''' </summary>
    Private ReadOnly Property TracePrefix() As String
        Get
            Dim tMethodBase As System.Reflection.MethodBase = New System.Diagnostics.StackTrace().GetFrame(1).GetMethod
            Return String.Format("{0}::{1} | ", tMethodBase.DeclaringType.Name, tMethodBase.Name)
        End Get
    End Property

    Public Sub New(ByVal user As String, ByVal password As String, ByVal domain As String)
        m_domain = domain
        m_user = user
        m_password = password

    End Sub

    Private Function GetManagementScope(ByVal computer As String) As ManagementScope

        Dim options As New ConnectionOptions
        options.Username = m_user
        options.Password = m_password
        ' The domain is passed as an NTLM authority, and the one-second timeout keeps a connection
        ' to an unreachable machine from blocking for long.
        options.Authority = String.Format("ntlmdomain:{0}", m_domain)
        options.Timeout = TimeSpan.FromSeconds(1)

        Return New ManagementScope(String.Format("\\{0}\root\cimv2", computer), options)
    End Function

    ''' <summary>
    ''' Returns Nothing when building or running the query throws, after tracing the message with
    ''' the caller prefix, so callers must check for Nothing.
    ''' </summary>
    Private Function RunQuery(ByVal managementScope As ManagementScope, ByVal query As String) As ManagementObjectCollection

        Dim queryCollection As ManagementObjectCollection = Nothing
        Dim objectSearch As ManagementObjectSearcher = Nothing

        Try
            objectSearch = New ManagementObjectSearcher(managementScope, New ObjectQuery(query))
            queryCollection = objectSearch.Get()

        Catch ex As Exception
            Trace.TraceError("{0},{1}", TracePrefix, ex.Message)
        Finally
            If objectSearch IsNot Nothing Then
                objectSearch.Dispose()
            End If
        End Try

        Return queryCollection
    End Function

    Public Shared Sub StartService(ByVal serviceName As String)
        ' ##########################################################################################
        If Not SyteTra.Setup.UacHelper.IsProcessElevated Then
            SyteTra.Setup.UacHelper.StartElevatedProcess(Reflection.Assembly.GetEntryAssembly.Location, String.Format("StartService=""{0}""", serviceName))
            Return
        End If
        ' ##########################################################################################

        Try
            Trace.TraceInformation("ServiceName = {0}", serviceName)


            ' The name is trimmed and its backslashes and single quotes are escaped for the WMI
            ' object path, so " My'Svc " becomes Win32_Service.Name='My\'Svc'. Only a service
            ' whose state matches "Stopped", ignoring case, is started.
            Dim oService As New ManagementObject("root\CIMV2", String.Format("Win32_Service.Name='{0}'", serviceName.Trim.Replace("\", "\\").Replace("'", "\'")), Nothing)
            If oService.GetPropertyValue("State").ToUpper() = "Stopped".ToUpper Then
                Dim inputArgs As Object = Nothing
                Dim iRes As ManagementBaseObject = oService.InvokeMethod("StartService", inputArgs, Nothing)
                Trace.TraceInformation("ReturnValue: {0}", iRes.Item("ReturnValue"))
            End If

        Catch ex As ManagementException
            Trace.TraceWarning("An error occured while trying to execute the WMI method: " & ex.Message)
        Catch ex As Exception
            Trace.TraceError(ex.Message)

        End Try
    End Sub

End Class
