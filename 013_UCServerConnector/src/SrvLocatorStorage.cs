/*
 * Process-wide cache of UCAddressInformation entries, keyed by lower-cased, trimmed host name. The
 * cache is reached through a lazily created singleton. LoadUCAddressInformation reads one entry
 * per line from SrvLocator.conf in a given directory and merges them into the dictionary.
 * SaveUCAddressInformation writes every entry back using its ToString form. SrvLocator looks
 * entries up with GetUCAddressInformation and adds results through
 * InsertOrUpdateUCAddressInformation. Every dictionary access is done under the dictionary's
 * SyncRoot.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Jallavik.Shared.Common;
using NLog;

namespace UCServerConnector
{
    /// <summary>
    /// Private constructor plus the Instance property make this a single shared instance per
    /// process.
    /// </summary>
    public sealed class SrvLocatorStorage
    {
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        private const String m_sStorageFileName = "SrvLocator.conf";
        /// <summary>
        /// Keys come from the host name: ToLowerTrimmedString on load and lookup, ToLower on
        /// insert.
        /// </summary>
        private Dictionary<String, UCAddressInformation> m_UCAddressInformations = new Dictionary<String, UCAddressInformation>();

        private static volatile SrvLocatorStorage m_Instance = null;
        private static readonly Object _syncroot = new Object();


        private SrvLocatorStorage()
        {
        }


        /// <summary>
        /// Double-checked locking: the volatile field gives a cheap check without the lock, and the
        /// second check inside the lock keeps two threads from both creating an instance.
        /// </summary>
        public static SrvLocatorStorage Instance
        {
            get
            {
                if (m_Instance == null)
                {
                    lock (_syncroot)
                    {
                        if (m_Instance == null)
                            m_Instance = new SrvLocatorStorage();
                    }
                }

                return m_Instance;
            }
        }
        //=========================================================================

        public void LoadUCAddressInformation(String sPath)
        {
            try
            {
                // it is OK not to have a directory ...
                if (!Directory.Exists(sPath))
                {
                    // A missing directory is not an error: the method logs at Info level and
                    // leaves the cache unchanged.
                    m_Log.Info("Error while reading UCAddressInformation: Path not found [{0}]", sPath);
                    return;
                }

                // The path is built with a backslash separator, e.g. sPath "C:\\cfg" gives
                // "C:\\cfg\\SrvLocator.conf".
                var sFile = sPath + "\\" + m_sStorageFileName;

                // not required...
                var lines = new List<String>();
                // A missing file just leaves the line list empty, so nothing is added to the
                // cache.
                if (File.Exists(sFile))
                {
                    // The file is read fully before the dictionary lock is taken, so no file I/O
                    // happens while the lock is held.
                    var rd = new StreamReader(sFile, Encoding.Default);
                    while (!rd.EndOfStream)
                    {
                        var sconnect = rd.ReadLine();
                        lines.Add(sconnect);
                    }

                    rd.Close();
                }

                // Loading merges into the existing dictionary and never clears it, so entries
                // already in memory stay.
                lock (((ICollection)m_UCAddressInformations).SyncRoot)
                {
                    foreach (var line in lines)
                    {
                        var ai = new UCAddressInformation();
                        // Each line is parsed by UCAddressInformationFromString, the reading side
                        // of the ToString format that SaveUCAddressInformation writes. The entry
                        // is marked as coming from storage.
                        ai.UCAddressInformationFromString(line);
                        ai.bIsInStorage = true;

                        if (String.IsNullOrWhiteSpace(ai.sHostName))
                        {
                            m_Log.Warn("Empty hostname will be ignored! [{0}] [File={1}]", line, sFile);
                            continue;
                        }

                        var key = ai.sHostName.ToLowerTrimmedString();
                        // On duplicate host names the first line read wins, e.g. "Srv" and " srv "
                        // both map to key "srv" and the second is logged and skipped.
                        if (m_UCAddressInformations.ContainsKey(key))
                        {
                            m_Log.Error("Duplicate hostname will be ignored [{0}]! [File={1}]", key, sFile);
                        }
                        else
                        {
                            m_UCAddressInformations.Add(key, ai);
                        }
                    }
                }


            }
            catch (Exception ex)
            {
                var sError = String.Format("Error while loading UCAddressInformation [Path={0}]: {1}", sPath, ex.Message);
                m_Log.ErrorException(sError, ex);
            }
        }

        /// <summary>
        /// Writes the whole cache to SrvLocator.conf, one ToString line per entry. The directory
        /// must already exist, otherwise nothing is written.
        /// </summary>
        public void SaveUCAddressInformation(String sPath)
        {
            try
            {
                // is required...
                if (!Directory.Exists(sPath))
                {
                    m_Log.Info("Error while writing UCAddressInformation: Path not found [{0}]", sPath);
                    return;
                }

                var lines = new List<String>();

                // Copies the lines out under the lock, so the file is written without holding the
                // dictionary.
                lock (((ICollection)m_UCAddressInformations).SyncRoot)
                {
                    foreach (var ai in m_UCAddressInformations.Values)
                    {
                        lines.Add(ai.ToString());
                    }
                }

                // StreamWriter on a path overwrites an existing file, so entries removed from
                // memory do not survive a save.
                var wr = new StreamWriter(sPath + "\\" + m_sStorageFileName);
                foreach (var line in lines)
                {
                    wr.Write(line + Environment.NewLine);
                }
                wr.Close();
            }
            catch (Exception ex)
            {
                var sError = String.Format("Error while saving UCAddressInformation [Path={0}]: {1}", sPath, ex.Message);
                // Save errors, like a missing directory, are logged at Info level only and never
                // thrown to the caller.
                m_Log.InfoException(sError, ex);
            }
        }

        /// <summary>
        /// On a hit, the ref parameter is replaced by a new instance built from the stored entry
        /// and marked bIsInStorage; on a miss the caller's object is left as it was.
        /// </summary>
        public bool GetUCAddressInformation(ref UCAddressInformation addressInformation)
        {
            // Blank or missing host names are never looked up and count as a miss.
            if (String.IsNullOrWhiteSpace(addressInformation.sHostName))
                return false;

            lock (((ICollection)m_UCAddressInformations).SyncRoot)
            {
                var key = addressInformation.sHostName.ToLowerTrimmedString();
                if (m_UCAddressInformations.ContainsKey(key))
                {
                    addressInformation = new UCAddressInformation(m_UCAddressInformations[key]);
                    addressInformation.bIsInStorage = true;

                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("AddressInformation found for [{0}:{1}/{2}]", addressInformation.sHostName, addressInformation.iPort, addressInformation.sIPAddress);

                    return true;
                }

                if (m_Log.IsDebugEnabled)
                    m_Log.Debug("AddressInformation NOT found for [{0}:{1}/{2}]", addressInformation.sHostName, addressInformation.iPort, addressInformation.sIPAddress);

                return false;
            }
        }

        public bool InsertOrUpdateUCAddressInformation(UCAddressInformation addressInformation)
        {
            // Entries that are not valid or carry an error are refused with false, so failed
            // resolutions never reach the cache.
            if (addressInformation.bIsValid == false || addressInformation.bHasError == true)
            {
                return false;
            }

            lock (((ICollection)m_UCAddressInformations).SyncRoot)
            {
                // add or update server connect
                String key = addressInformation.sHostName.ToLower();

                if (m_UCAddressInformations.ContainsKey(key))
                {
                    // key with new value
                    addressInformation.bIsInStorage = true;
                    // Replaces the stored entry with the caller's object itself, after marking it
                    // bIsInStorage.
                    m_UCAddressInformations[key] = addressInformation;

                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("AddressInformation UPDATE for [{0}:{1}/{2}]", addressInformation.sHostName, addressInformation.iPort, addressInformation.sIPAddress);
                }
                else
                {
                    // key with new value
                    addressInformation.bIsInStorage = true;
                    m_UCAddressInformations.Add(key, addressInformation);

                    if (m_Log.IsDebugEnabled)
                        m_Log.Debug("AddressInformation ADD for [{0}:{1}/{2}]", addressInformation.sHostName, addressInformation.iPort, addressInformation.sIPAddress);

                }

                // Reports whether the key is present after the write, which is true on both the
                // update and the add path.
                return m_UCAddressInformations.ContainsKey(key);

            }
        }

        //=========================================================================
    }
}
