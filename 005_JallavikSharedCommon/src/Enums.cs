namespace Jallavik.Shared.Common
{
    /// <summary>
    /// State of a connection (transport, framing) and of a UC client. The callers use several
    /// spellings; spellings of the same state are members of the same value.
    /// </summary>
    public enum E_STATUSTYP
    {
        /// <summary>No connection (a new client, or one whose connection is gone).</summary>
        DISCONNECTED = 0,
        STATUS_INIT = DISCONNECTED,
        DISCON = DISCONNECTED,

        /// <summary>Connected, not logged in.</summary>
        CONNECTED = 1,
        STATUS_ONEWAY = CONNECTED,
        CONOK = CONNECTED,
        ST_LOGGEDOUT = CONNECTED,

        /// <summary>Connected after StartTLS.</summary>
        TLSCONNECTED = 2,

        /// <summary>Data is being received and framed.</summary>
        PROCESSING = 3,

        STOPPING = 4,

        DISCONNECTING = 5,
        STATUS_DISCONNECT = DISCONNECTING,

        CLOSED = 6,

        ERROR = 7,
        E_STATUSTYP_ERROR = ERROR,

        /// <summary>Connected and logged in.</summary>
        STATUS_ONLINE = 8,
        ST_LOGGEDIN = STATUS_ONLINE,
        ST_CONNECTED = STATUS_ONLINE,
    }

    /// <summary>
    /// Where an error came from. Spellings of the same source are members of the same value.
    /// </summary>
    public enum E_ERRORSOURCE
    {
        None = 0,
        ERRORSOURCE_UNKNOWN = None,
        OTHER = None,

        /// <summary>The calling application or this client library.</summary>
        Application = 1,
        ERRORSOURCE_APP = Application,
        ERRORSOURCE_CLIENT = Application,
        ERROR_CLIENT = Application,
        ES_CLIENT = Application,
        LOCAL = Application,
        E_ERRORSOURCE_LOCAL = Application,
        E_ERRORSOURCE_INTERNAL = Application,
        PUBLIC = Application,
        WRAPPER = Application,
        PROT_ERROR_UCSERVERCONNECTOR = Application,

        /// <summary>The ROSE/ASN.1 protocol layer.</summary>
        PROTOCOL = 2,
        PROTOCOL_ERROR = PROTOCOL,
        ERRORSOURCE_PROTOCOL = PROTOCOL,
        ERRORSOURCE_ROSE = PROTOCOL,
        E_ERRORSOURCE_ROSE = PROTOCOL,
        E_ERROR_SOURCE_ASNROSEPROTOCOL = PROTOCOL,
        PROT_ERROR_ASN1_DEFAULT = PROTOCOL,
        PRIVATE = PROTOCOL,

        /// <summary>The server (backend) answered with an error.</summary>
        SERVER = 3,
        ERRORSOURCE_SERVER = SERVER,
        ERRSRC_SERVER = SERVER,
        Backend = SERVER,

        MediaManagerLib = 4,

        NETDBPROXY = 5,
    }

    /// <summary>
    /// Result of a ROSE operation. The values are the result codes of SnaccROSEBase
    /// (ROSE_NOERROR, ROSE_TE_*, ROSE_ERROR), so a returned long can be cast to this enum.
    /// </summary>
    public enum E_PROTOCOLERROR : long
    {
        /// <summary>ROSE_NOERROR: the result arrived.</summary>
        E_PROTOCOLERROR_NONE = 0,
        NOERROR = 0,
        SUCCESS = 0,
        ok = 0,
        ERR_OK = 0,
        PROTOCOL_OK = 0,
        PROT_NOT_ERROR = 0,
        PTCL_NO_ERROR = 0,
        PROTOERR_SUCCESS = 0,
        PROTOCOLERROR_NOERROR = 0,
        PROTOCOLERROR_SUCCESS = 0,
        PROTOCOL_ERROR_NO_ERROR = 0,
        E_PROTOCOLERROR_NET_NOERROR = 0,

        /// <summary>ROSE_TE_TRANSPORTFAILED</summary>
        E_PROTOCOLERROR_TRANSPORT_FAILED = 0x0001,
        /// <summary>ROSE_TE_SHUTDOWN</summary>
        E_PROTOCOLERROR_USER_SHUTDOWN = 0x0002,
        /// <summary>ROSE_TE_TIMEOUT</summary>
        E_PROTOCOLERROR_TIMEOUT = 0x0003,

        /// <summary>ROSE_ERROR: the peer answered with a ReturnError PDU.</summary>
        E_PROTOCOLERROR_REQUEST_ERROR = 0x1000,
        E_PROTOCOLERROR_ROSE = 0x1000,
        E_PROTOCOLERROR_ERROROBJECT = 0x1000,
        ERROR_PEER_REPORTED = 0x1000,
        ERR_ASN1 = 0x1000,
        errorROSE = 0x1000,
        SERVICE_ERROR = 0x1000,
        PTCL_ROSE_ERROR = 0x1000,
        PROT_PROC_REMOTE_ERROR = 0x1000,
        PROTOCOLERROR_ROSE = 0x1000,
        PROTOCOLERROR_ERRORRESPONSE = 0x1000,
        PROTOCOLERROR_asnRejectProvider = 0x1000,
        PROTOCOL_INITIALISATION_ERROR = 0x1000,
        PROTOCOL_ERROR_CALLSETUP_FAILED = 0x1000,
    }

    /// <summary>Result of NetworkTools.IsValidServerOrIpAddress.</summary>
    public enum E_ServerOrIpValid
    {
        invalidValue,
        validIPv4,
        validIPv6,
        validServerName
    }

    /// <summary>Address families NetworkTools.IsPortInUse tries.</summary>
    public enum E_IpAddressFamily
    {
        IPv4,
        IPv6,
        Both
    }

    /// <summary>Result of SIPManager.CheckSIPUri.</summary>
    internal enum E_CHECK_SIPURI_RESULT
    {
        NO_URI,
        NO_PROTOCOL,
        COMPLETE
    }
}
