/*
 * Holds the settings for a file log (folder, level and number of archives to keep) and sets
 * bHasChanged whenever a setter actually changes a value. GetLogfileTarget builds an NLog
 * FileTarget from these settings on its first call and returns that same object afterwards. The
 * path and history must therefore be set before that first call.
 */
using System;
using System.Collections.Generic;
using NLog;
using NLog.Targets;
using System.IO;

namespace Jallavik.Shared.Common
{
    class NLogConfigManager
    {

        const string m_NLogTargetName = "LogFile";
        const string m_NLogTargetFilenameMobileService = "log_${shortdate}";
        const string m_NLogTargetAdminFilenameMobileService = "AdminLog_${shortdate}";
        const string m_NLogTargetFileExt = ".txt";
        const string m_NLogTargetArchiveFileExt = "_{######}.txt";

        const string m_NLogPatternMobileService = "RestWebService.*";
        const string m_NLogPatternMobileServiceAdmin = "Jallavik.ProCall.MobileService.Admin.*";

        const string m_NLogPatternMiddleware = "UCServerConnector.*";
        const string m_NLogPatternProtocol = "ENetCLRLib.*";

        private bool m_bHasChanged = false;
        private bool m_bHasReaded = false;

        private string m_sLogfilePath;
        private LogLevel m_LogLevel;
        private int m_nLogKeepHistory;

        /// <summary>
        /// Alle angemeldeten (i.d.R.) ProCall Komponenten
        /// </summary>
        private Dictionary<string, LogLevel> m_LogComponents;

        private FileTarget m_logfileTarget;

        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        public NLogConfigManager()
        {
            m_LogComponents = new Dictionary<string, LogLevel>();
        }

        public bool bHasChanged
        {
            get { return m_bHasChanged; }
        }

        public bool bHasReaded
        {
            get { return m_bHasReaded; }
        }

        public string NLogFilepath
        {
            get { return m_sLogfilePath; }
            set 
            {
                try
                {
                    if (String.IsNullOrWhiteSpace(value))
                    {
                        throw new ArgumentNullException();
                    }
                    // Trims the value and makes it absolute, resolving relative names against the
                    // current directory. A blank value throws ArgumentNullException, which is
                    // logged and rethrown like any error from GetFullPath.
                    var sNLogfilePath = Path.GetFullPath(value.Trim());
                    // A value that normalises to the current path flags no change.
                    if (sNLogfilePath != m_sLogfilePath)
                    {
                        m_sLogfilePath = sNLogfilePath;
                        m_bHasChanged = true;
                    }
                }
                catch (Exception ex)
                {
                    m_Log.ErrorException("Error while updating NLogFilepath Config", ex);
                    throw;
                }
            }
        }

        public int NLogKeepHistory
        {
            get { return m_nLogKeepHistory; }
            set
            {
                // The comparison happens before the substitution. Setting 0 or -5 while the
                // current value is 90 stores 90 and still flags a change, while setting 0 while
                // the field is still 0 is ignored.
                if (value != m_nLogKeepHistory)
                {
                    if (value <= 0)
                    {
                        value = 90;
                    }
                    m_nLogKeepHistory = value;
                    m_bHasChanged = true;
                }
            }
        }

        public LogLevel NLogLevel
        {
            get
            {
                return m_LogLevel;
            }
            set
            {
                // Only a different level flags a change.
                if (value != m_LogLevel)
                {
                    m_LogLevel = value;
                    m_bHasChanged = true;
                }
            }
        }

        public LogLevel GetNLogLevelFromString(string sNLogLevel)
        {
            // Name parsing is left to NLog's LogLevel.FromString, so "Debug" gives LogLevel.Debug.
            LogLevel ll = LogLevel.FromString(sNLogLevel);
            return ll;
        }

        public string GetNLogLevelString(string sPrefix)
        {
            // A prefix "Level: " with level Info gives "Level: Info".
            var sResult = sPrefix + NLogLevel.ToString();
            return sResult;
        }

        private FileTarget GetLogfileTarget()
        {
            // Created once. Later changes to NLogFilepath or NLogKeepHistory do not reach an
            // existing target.
            if( m_logfileTarget == null )
            {
                m_logfileTarget = new FileTarget();
                m_logfileTarget.Name = m_NLogTargetName;
                // The file is reopened for each write, and concurrent writes are enabled.
                m_logfileTarget.KeepFileOpen = false;
                m_logfileTarget.ConcurrentWrites = true;

                m_logfileTarget.Layout = "${level} ${longdate} ${threadid} ${callsite} ${message} ${exception:format=Message,StackTrace} *** ${stacktrace}";

                // shortdate
                m_logfileTarget.FileName = string.Format("{0}\\{1}{2}", NLogFilepath, m_NLogTargetFilenameMobileService, m_NLogTargetFileExt);
                // With path C:\Logs the active file is C:\Logs\log_${shortdate}.txt and archives
                // are C:\Logs\log_${shortdate}_{######}.txt. NLog replaces the hashes with a
                // six-digit sequence number.
                m_logfileTarget.ArchiveFileName = string.Format("{0}\\{1}{2}", NLogFilepath, m_NLogTargetFilenameMobileService, m_NLogTargetArchiveFileExt);
                m_logfileTarget.ArchiveNumbering = ArchiveNumberingMode.Sequence;
                // With daily archiving this caps the archive count at the NLogKeepHistory value
                // current when the target is first built.
                m_logfileTarget.MaxArchiveFiles = NLogKeepHistory;
                m_logfileTarget.ArchiveEvery = FileArchivePeriod.Day;
            }
            return m_logfileTarget;
        }

        internal string GetPathToNLogConfig()
        {
            // Resolves the current AppDomain's configuration file, for example the .exe.config
            // next to the program, to an absolute path.
            var sExePath = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
            return Path.GetFullPath(sExePath);
        }
    }
}
