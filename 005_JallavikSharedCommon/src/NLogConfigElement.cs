/*
 * Holds NLog levels keyed by logger-name pattern for one target, and writes them as logger rule
 * elements into an NLog rules element. UpdateRules optionally clears that element, then asks
 * GetXElementLoggerPattern for one logger element per stored pattern. Each element carries the
 * pattern, a minimum level and this target's name. Because UpdateRules passes alwaysLogErrors as
 * true, a pattern set to Off is still written, with level Error.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using NLog;

namespace Jallavik.Shared.Common
{
    internal class NLogConfigElement
    {
        private string m_sLogTargetName;
        private Dictionary<string, LogLevel> m_LogComponents;
        private System.Xml.Linq.XNamespace m_nsType = null;
        private System.Xml.Linq.XNamespace m_nsXsi = null;

        /// <summary>
        /// liefert den eigenen Targetnamen, NACH der Instanzierung des Objektes
        /// </summary>
        public string sLogTargetName
        {
            get { return this.m_sLogTargetName; }
        }

        internal NLogConfigElement(string sTargetName)
        {
            // Trim throws on a null target name. The trimmed name becomes the writeTo value of
            // every generated rule.
            m_sLogTargetName = sTargetName.Trim();
            m_LogComponents = new Dictionary<string, LogLevel>();
            m_nsType = XNamespace.Get(@"http://www.w3.org/2001/XMLSchema-instance");
            m_nsXsi = XNamespace.Get(@"http://www.nlog-project.org/schemas/NLog.xsd");
        }

        internal LogLevel GetNLogLevelFromString(string sNLogLevel)
        {
            // NLog's LogLevel.FromString matches level names such as "Debug" or "Info", and throws
            // for names it does not know.
            LogLevel result = NLog.LogLevel.FromString(sNLogLevel);
            return result;
        }

        internal void UpdateRules(ref System.Xml.Linq.XElement xElementRulesRoot, bool bRemoveExistingRules = true)
        {
            if (bRemoveExistingRules)
            {
                // XElement.RemoveAll removes the element's attributes as well as its child
                // elements.
                xElementRulesRoot.RemoveAll();
            }

            foreach (KeyValuePair<string, LogLevel> kPair in m_LogComponents)
            {
                // m_nsXsi holds the NLog schema namespace, so each new logger element is created
                // in that namespace.
                XElement xElementNewLoggerPattern = GetXElementLoggerPattern(m_nsXsi, kPair.Key, true);
                if (xElementNewLoggerPattern != null)
                {
                    xElementRulesRoot.Add(xElementNewLoggerPattern);
                }
            }
        }

        private XElement GetXElementLoggerPattern(XNamespace xNamespace, string sLoggerComponentPatternKey, bool alwaysLogErrors = false)
        {
            LogLevel levelToCheck = GetComponentLogging(sLoggerComponentPatternKey);
            // Example: a pattern stored as Off, or not stored at all, produces minlevel="Error"
            // when alwaysLogErrors is true, and no element when it is false.
            if (levelToCheck.Equals(LogLevel.Off))
            {
                if (!alwaysLogErrors)
                    return null;
                else
                    levelToCheck = LogLevel.Error;
            }

            XElement tempElement = new XElement(xNamespace + "logger");
            tempElement.SetAttributeValue("name", sLoggerComponentPatternKey);
            tempElement.SetAttributeValue("minlevel", levelToCheck.ToString());
            tempElement.SetAttributeValue("writeTo", this.sLogTargetName);

            return tempElement;
        }

        /// <summary>
        /// Liefert das NLOG Logging-Level für das angefragte Komponenten-Pattern falls nicht zugewiesen wird der Wert Off zurückgegeben
        /// </summary>
        /// <param name="sLoggerComponentPatternKey">Der default-Key(Ein wildcardmatch) für die Komponente</param>
        /// <returns></returns>
        public LogLevel GetComponentLogging(string sLoggerComponentPatternKey)
        {
            LogLevel result = LogLevel.Off;
            // The dictionary uses the default ordinal comparer, so patterns that differ only in
            // case are separate keys. A pattern that was never added yields Off.
            if (m_LogComponents.ContainsKey(sLoggerComponentPatternKey))
            {
                result = m_LogComponents[sLoggerComponentPatternKey];
            }

            return result;
        }
    }
}
