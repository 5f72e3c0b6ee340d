namespace UCServerConnector
{
    /// <summary>Result codes of the connector's own checks.</summary>
    public enum E_CODE : long
    {
        UNKNOWN = -1,
        ERROR = -2,
        INVALIDPARAMETER = -3
    }

    /// <summary>Detail codes of a failed connect or log-on.</summary>
    public enum E_CODE_CONNECT : long
    {
        CONNECTIONFAILED = 1,
        INVALIDLOGIN = 2
    }

    public enum E_FATAL : long
    {
        E_FATAL_GENERAL_ERROR = 1
    }

    /// <summary>Log-on errors a server reports in detail.</summary>
    public enum E_LOGONERROR : long
    {
        ANONYMOUSLOGINNOTSUPPORTED = 100,
        ANONYMOUSREFUSEDNORESOURCES = 101
    }

    /// <summary>How an ErrorInfo from the protocol is to be read.</summary>
    public enum E_PROTOCOL_ERROR_TYP : long
    {
        PROTOCOL_ERROR_TYP_NONE,
        ERRORSTATUS
    }

    /// <summary>Direction of a journal entry.</summary>
    public enum E_JOURNAL_ORIGIN : long
    {
        INBOUND,
        OUTBOUND
    }

    public enum E_APPSPUSH_OPERATION : long
    {
        UNREGISTER_PUSH,
        REGISTER_PUSH
    }

    /// <summary>Answer to a request for a large profile image.</summary>
    public enum E_USERPROFILE_REQUEST_RESULT : long
    {
        E_RESULT_SUCCESS,
        E_RESULT_UP_TO_DATE,
        E_RESULT_NO_RESULT
    }

    /// <summary>Whether a line was added to or removed from the user's lines.</summary>
    public enum E_CTI_ADDREMOVE_MODES : long
    {
        addremoveAdded,
        addremoveRemoved
    }
}
