/*
 * Writes formatted entries to a Windows event log, under the source and log name passed to the
 * constructor. Init registers the source if it does not exist yet, then sets up a
 * System.Diagnostics.EventLog bound to it. Info, Warn, Error and Exception all pass through
 * WriteEventLogEntry, which formats the text and writes it while holding a lock on that EventLog.
 * Exit deletes the whole log by name.
 */
using System;

namespace Jallavik.Shared.Common
{
    public class MSWinEventLog
    {
        private string m_EventSourceName = String.Empty;
        private string m_EventLogName = String.Empty;
        private System.Diagnostics.EventLog m_EventLog = null;

        public MSWinEventLog(string sourceName, string logName)
        {
            if (String.IsNullOrWhiteSpace(sourceName))
                throw new ArgumentNullException("sourceName");

            if (string.IsNullOrWhiteSpace(logName))
                throw new ArgumentNullException("logName");
            
            // Init runs inside the constructor, so any exception from checking or creating the
            // event source escapes the constructor, and no instance is created.
            Init(sourceName, logName);
        }

        private void Init(string sourceName, string logName)
        {
            this.m_EventLogName = logName;
            this.m_EventSourceName = sourceName;

            // The source is registered only once. Later instances with the same source name reuse
            // the existing registration, even if a different logName is passed.
            if (!System.Diagnostics.EventLog.SourceExists(this.m_EventSourceName))
            {
                System.Diagnostics.EventLog.CreateEventSource(m_EventSourceName, m_EventLogName);
            }

            this.m_EventLog = new System.Diagnostics.EventLog();
            this.m_EventLog.Source = this.m_EventSourceName;
            this.m_EventLog.MaximumKilobytes = 1024;
            this.m_EventLog.ModifyOverflowPolicy(System.Diagnostics.OverflowAction.OverwriteAsNeeded, 1);  //lösche wenn notwendig einträge nach einem tag
        }

        public bool Exit()
        {
            if (!System.Diagnostics.EventLog.SourceExists(m_EventSourceName))
                return false;

            // Returns false when the source is missing. Otherwise it deletes the log and returns
            // whether the log still exists afterwards, so true means the log is still there.
            System.Diagnostics.EventLog.Delete(m_EventLogName);
            bool ok_status = System.Diagnostics.EventLog.Exists(m_EventLogName);
            return ok_status;
        }

        public void Info(string fmt, params object[] parameter)
        {
            WriteEventLogEntry(System.Diagnostics.EventLogEntryType.Information, fmt, parameter);

        }

        public void Error(string fmt, params object[] parameter)
        {
            this.WriteEventLogEntry(System.Diagnostics.EventLogEntryType.Error, fmt, parameter);
        }

        public void Warn(string fmt, params object[] parameter)
        {
            this.WriteEventLogEntry(System.Diagnostics.EventLogEntryType.Warning, fmt, parameter);
        }

        public void Exception(Exception ex, string fmt, params object[] parameter)
        {
            // The exception text becomes part of the format string, so braces in the message or
            // stack trace are doubled to be kept as literal text.
            string new_fmt = string.Format("{0}\r\nException:\r\n{1}\r\n\r\nStacktrace:\r\n{2}\r\n\r\n", fmt,
                (ex.Message ?? String.Empty).Replace("{", "{{").Replace("}", "}}"),
                (ex.StackTrace ?? String.Empty).Replace("{", "{{").Replace("}", "}}"));
            // The caller's parameters are applied to the combined format, so placeholders in fmt
            // still resolve while the escaped exception text stays literal.
            WriteEventLogEntry(System.Diagnostics.EventLogEntryType.Error, new_fmt, parameter);
        }

        private void WriteEventLogEntry(System.Diagnostics.EventLogEntryType entryType, string fmt, params object[] parameter)
        {
            if (this.m_EventLog == null)
            {
                return;
            }
            string text;
            // Locking the shared EventLog instance serializes formatting and writing when several
            // threads log through one object.
            lock (this.m_EventLog)
            {
                text = fmt;
                // Only a null array skips formatting. A params call with no extra arguments passes
                // an empty array, so fmt must then still be a valid format string, or
                // string.Format throws FormatException.
                if (parameter != null)
                {
                    text = string.Format(fmt, (object[])parameter);
                }
                this.m_EventLog.WriteEntry(text, entryType);
            }
        }
    }
}
