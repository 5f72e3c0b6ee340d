/*
 * Binds the public properties of a configuration class that carry an ERegKeyName attribute to
 * values under HKEY_LOCAL_MACHINE\SOFTWARE\JALLAVIK\<element>, or under the Wow6432Node branch on
 * 64-bit systems when a single hive is requested. The constructor loads every bound property and,
 * if any value is missing or unreadable, writes the current values back to create them. Two
 * instances are kept: the live one returned by GetConfig, which callers edit, and a snapshot taken
 * after each fully successful load or save. bHasChanged compares the two property by property,
 * Save writes only when they differ, and Reset copies the snapshot back over the live instance.
 */
using System;
using System.Collections.Generic;
using Microsoft.Win32;
using System.Reflection;
using NLog;

namespace Jallavik.Shared.Common
{
    /// <summary>
    /// The new() constraint lets the constructor create both the live instance and the snapshot.
    /// </summary>
    public sealed class ERegistryManager<TRegConfigClass> where TRegConfigClass : new()
    {
        // static value for calling LogManager.
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        private const string m_sProductRoot = "JALLAVIK";
        /// <summary>
        /// Lock object for the bUseSingleRegistryHive setter. The constructor creates it before the
        /// setter first runs, since locking on null throws.
        /// </summary>
        private object _syncRoot;
        private string m_sProductRootElement = "ERegistryManagerGeneric";
        private TRegConfigClass m_RegConfigClass;
        /// <summary>
        /// Snapshot of the last fully successful load or save; it is compared against the live
        /// instance.
        /// </summary>
        private TRegConfigClass m_RegConfigClassOrg;
        /// <summary>
        /// Computed lazily on first registry access and then cached. A later change to
        /// bUseSingleRegistryHive therefore does not move a path that has already been computed.
        /// </summary>
        private string m_sRegistryBasePath = string.Empty;
        private bool m_bUseSingleRegistryHive = true;
        /// <summary>
        /// Only writes take the lock; reads return the field directly.
        /// </summary>
        public bool bUseSingleRegistryHive
        {
            get
            {
                return m_bUseSingleRegistryHive;
            }
            set
            {
                lock (_syncRoot)
                {
                    m_bUseSingleRegistryHive = value;
                }
            }
        }

        /// <summary>
        /// Indicates whether the current configuration differs from the original one.
        /// </summary>
        public bool bHasChanged
        {
            // A key present in the live instance but absent from the snapshot counts as a change.
            // Values are compared with Equals on the boxed objects, so 5 equals 5 and "a" equals
            // "a".
            get
            {
                try
                {
                    var propDest = GetPropertyDictionary(m_RegConfigClass);
                    var propOrg = GetPropertyDictionary(m_RegConfigClassOrg);

                    foreach (var prop in propDest)
                    {
                        // check Values
                        // check if property exists in both lists - if not return true for hasChanged
                        if (!propOrg.ContainsKey(prop.Key))
                        {
                            return true;
                        }
                        PropertyInfo piDest = prop.Value;
                        object dest_val = piDest.GetValue(m_RegConfigClass, null);

                        PropertyInfo piOrg = propOrg[prop.Key];
                        object org_val = piOrg.GetValue(m_RegConfigClassOrg, null);

                        if (!dest_val.Equals(org_val))
                        {
                            // change detected
                            return true;
                        }

                    }
                    return false;
                }
                catch (Exception ex)
                {
                    m_Log.ErrorException("Error in calculating HasChanged", ex);
                    // Any exception while comparing is logged and reported as a change, so Save
                    // will then attempt a write.
                    return true;
                }
            }
        }
        /// <summary>
        /// Constructor ...
        /// </summary>
        public ERegistryManager(string productRootElement, bool useSameHive = true)
        {
            // A null, empty or whitespace-only name is rejected. Otherwise the name is trimmed and
            // becomes the last segment of the registry path.
            if (string.IsNullOrWhiteSpace(productRootElement))
            {
                throw new ArgumentNullException(productRootElement, "productRootElement must not be null or empty");
            }
            _syncRoot = new object();
            m_sProductRootElement = productRootElement.Trim();

            m_RegConfigClass = new TRegConfigClass();
            m_RegConfigClassOrg = new TRegConfigClass();

            // Set before LoadFromRegistry because the first registry access computes and caches
            // the base path from this flag.
            bUseSingleRegistryHive = useSameHive;
            // A false load means at least one value was missing or unreadable. Saving then writes
            // the current values (the loaded ones plus class defaults for the rest) and creates
            // missing keys. Write failures here are only logged, so construction still succeeds.
            if (!LoadFromRegistry())
            {
                m_Log.Warn("Can't read Registry Values");
                try
                {
                    this.SaveToRegistry();
                }
                catch (Exception ex)
                {
                    m_Log.ErrorException("Can't write Registry Values", ex);
                }
            }
        }
        #region public Subs

        /// <summary>
        /// Reset the changes to the registry settings 
        /// </summary>
        public void Reset()
        {
            // Discards edits by copying the snapshot values into the live instance; the registry
            // itself is not touched.
            SyncFromOrginal();
        }

        /// <summary>
        /// Records the configuration in the registry
        /// </summary>
        /// <returns></returns>
        public bool Save()
        {
            // Returns false both when nothing changed and when any write failed. A true result
            // also means SaveToRegistry refreshed the snapshot.
            if (bHasChanged)
            {
                bool bResult = false;
                bResult = this.SaveToRegistry();
                if (bResult)
                {
                    return true;
                }
            }
            return false;
        }

        #endregion
        /// <summary>
        /// Holt die aktuell verwendete Konfiguration
        /// </summary>
        /// <returns></returns>
        public TRegConfigClass GetConfig()
        {
            // Returns the live instance itself, so edits made through it are exactly what
            // bHasChanged and Save see.
            return m_RegConfigClass;
        }

        #region private methods

        /// <summary>
        /// Kopiert die Werte von einem Objekt in das andere
        /// </summary>
        private void SyncConfiguration(TRegConfigClass sourceClass, TRegConfigClass targetClass)
        {
            // Both instances are created with new TRegConfigClass(), so they share one property
            // set and propTarget holds every key found in propSource.
            var propSource = GetPropertyDictionary(sourceClass);
            var propTarget = GetPropertyDictionary(targetClass);

            foreach (var prop in propSource)
            {
                PropertyInfo pi_source = prop.Value;

                object val_source = pi_source.GetValue(sourceClass, null);
                propTarget[prop.Key].SetValue(targetClass, val_source, null);
            }
        }

        /// <summary>
        /// Synchronisiert die orginalen Werte (nach dem auslesen aus der Registry)
        /// </summary>
        private void SyncToOrginal()
        {
            SyncConfiguration(m_RegConfigClass, m_RegConfigClassOrg);
        }

        /// <summary>
        /// Synchronisiert die orginalen Werte (nach dem auslesen aus der Registry)
        /// </summary>
        private void SyncFromOrginal()
        {
            SyncConfiguration(m_RegConfigClassOrg, m_RegConfigClass);
        }

        /// <summary>
        /// Each property's current value is passed by reference as object, so TryGetRegistryValue
        /// picks its bool, int or string branch from that runtime value. A property still holding
        /// null receives the raw registry object instead.
        /// </summary>
        private bool LoadFromRegistry()
        {
            bool bResult = true;
            try
            {

                var propDest = GetPropertyDictionary(m_RegConfigClass);
                foreach (var prop in propDest)
                {

                    PropertyInfo pi = prop.Value;
                    object val = pi.GetValue(m_RegConfigClass, null);

                    ERegKeyName key = new ERegKeyName(prop.Key);
                    bool bLoaded = TryGetRegistryValue(key.sSubKey, key.sName, ref val);
                    if (bLoaded == true)
                    {
                        pi.SetValue(m_RegConfigClass, val, null);
                    }
                    // Every remaining property is still attempted after a failure, and the result
                    // is true only if all of them loaded.
                    bResult &= bLoaded;
                }

                // The snapshot is updated only when every value loaded. A partial load leaves it
                // at the class defaults, so bHasChanged may then report a change.
                if (bResult)
                {
                    // if loading is without error - copy values to the original settings
                    SyncToOrginal();
                }
            }

            catch (Exception ex)
            {
                // An exception, for example from a failed conversion or a duplicate key in
                // GetPropertyDictionary, is logged and reported as a failed load.
                bResult = false;
                m_Log.ErrorException("Error in LoadFromRegistry", ex);
            }
            return bResult;
        }

        /// <summary>
        ///  Save the configuration to the registry
        /// </summary>
        /// <returns></returns>
        private bool SaveToRegistry()
        {
            bool bResult = true;
            var propDest = GetPropertyDictionary(m_RegConfigClass);
            foreach (var prop in propDest)
            {
                PropertyInfo pi = prop.Value;

                object val = pi.GetValue(m_RegConfigClass, null);

                ERegKeyName key = new ERegKeyName(prop.Key);
                // The &= keeps writing the remaining properties after one fails. A property whose
                // value is none of bool, int or string counts as a failure.
                bResult &= (this.SaveRegistryValue(key.sSubKey, key.sName, val));
            }

            // The snapshot is taken only after every write succeeded, so a partial save keeps
            // bHasChanged true.
            if (bResult)
            {
                // if saving is without error - copy values to the original settings
                SyncToOrginal();
            }
            return bResult;
        }

        /// <summary>
        /// Holt die Ressourcen Informationen von der Klasse und erstellt eine Liste
        /// </summary>
        /// <returns></returns>
        private Dictionary<string, PropertyInfo> GetPropertyDictionary(TRegConfigClass regConfigClass)
        {
            // Only properties carrying an ERegKeyName attribute are included, and the first such
            // attribute supplies each key.
            Dictionary<string, PropertyInfo> propertyDictionary = new Dictionary<string, PropertyInfo>();
            try
            {
                // get type
                Type fiType = regConfigClass.GetType();

                foreach (PropertyInfo pi in fiType.GetProperties())
                {
                    object[] attrs2 = pi.GetCustomAttributes(typeof(ERegKeyName), false);
                    if (attrs2.Length > 0)
                    {
                        var vc = attrs2[0] as ERegKeyName;
                        if (vc != null)
                        {
                            var sKey = vc.GetKeyForElement();
                            // Add throws when two properties produce the same key. The exception
                            // is logged and rethrown to the caller.
                            propertyDictionary.Add(sKey, pi);
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                m_Log.ErrorException("Error in GetPropertyDictionary", ex);
                throw;
            }
            return propertyDictionary;
        }

        private string GetRegistryBasePath()
        {
            // Default operating system is 32-Bit; 
            //                      Registry entry: HKLM\SOFTWARE\ProductRootName\sProductRootElement)
            m_sRegistryBasePath = string.Format("SOFTWARE\\{0}\\{1}", m_sProductRoot, m_sProductRootElement);
            // With element "Foo" the path is SOFTWARE\JALLAVIK\Foo, or
            // SOFTWARE\Wow6432Node\JALLAVIK\Foo when the OS is 64-bit and a single hive is
            // requested. The result is also stored in m_sRegistryBasePath.
            if (Environment.Is64BitOperatingSystem && bUseSingleRegistryHive)
            {
                // OS = 64-Bit und bUseSingleRegistryHive == true -> use 32bit hive:
                //                      Registry entry: HKLM\SOFTWARE\Wow6432Node\ProductRootName\sProductRootElement)
                m_sRegistryBasePath = string.Format("SOFTWARE\\Wow6432Node\\{0}\\{1}", m_sProductRoot, m_sProductRootElement);
            }

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("GetRegistryBasePath returns [{0}]", m_sRegistryBasePath);
            }
            return m_sRegistryBasePath;
        }

        /// <summary>
        /// Makes sure a key exists under HKEY_LOCAL_MACHINE. The name is prefixed with SOFTWARE\ or
        /// the Wow6432Node branch unless it already starts with SOFTWARE\, so the prefix is not
        /// doubled.
        /// </summary>
        private void GenerateRegistryBasePath(string sRegKeyName)
        {

            // Prepare Basepath - prefer 32-bit path under 64-Bit Systems
            string sRegBasePath = "SOFTWARE\\";

            if (Environment.Is64BitOperatingSystem && bUseSingleRegistryHive)
            {
                // Prepare Basepath for 64-Bit - we allways use the 32 Bit Hive
                sRegBasePath = "SOFTWARE\\Wow6432Node\\";
            }
            // Search for key in x64 & x32 bit  - if sRegKeyName is already a complete registry path...
            if (sRegKeyName.IndexOf("SOFTWARE\\") == 0)
            {
                // clear basepath
                sRegBasePath = string.Empty;
            }

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("GenerateRegistryBasePath will use [{0}\\{1}]", sRegBasePath, sRegKeyName);
            }

            // check whether the key already exists
            RegistryKey rkConcreteKey = Registry.LocalMachine.OpenSubKey(sRegBasePath + sRegKeyName, false);
            // An existing key needs nothing, so the read-only handle is closed and the method
            // returns.
            if (rkConcreteKey != null)
            {
                rkConcreteKey.Close();
                return;
            }

            // If the parent cannot be opened for writing, nothing is created and the caller's next
            // open fails. CreateSubKey creates every missing key along the relative path.
            RegistryKey rkParent = Registry.LocalMachine.OpenSubKey(sRegBasePath, true);
            if (rkParent != null)
            {
                rkParent.CreateSubKey(sRegKeyName);
                rkParent.Flush();
                rkParent.Close();
            }
        }

        /// <summary>
        /// Fügt einen Registry Value <paramref name="paramValue"/> in einem determinierten Key <paramref name="sRegSubKey"/>/<paramref name="sParamKey"/> hinzu.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="sRegSubKey">subkey der als Basis dienen soll.</param>
        /// <param name="sParamKey">Schlüsselname der verwendet werden soll.</param>
        /// <param name="paramValue">Wert der gespeichert werden soll.</param>
        /// <returns></returns>
        private bool SaveRegistryValue<T>(string /*Nullable*/ sRegSubKey, string sParamKey, T paramValue)
        {
            // The base path is computed once on first use and shared with TryGetRegistryValue.
            if (string.IsNullOrWhiteSpace(m_sRegistryBasePath))
            {
                m_sRegistryBasePath = GetRegistryBasePath();
            }

            // schaue nach ob bereits der Startwert in der Registry existiert - ggf. mit dem OS-Verzeichnis verbinden
            string sRegKeyFull = m_sRegistryBasePath;
            // A null subkey targets the base path itself. A subkey starting with exactly
            // "SOFTWARE\" (case-sensitive) is used as a full path. Anything else is appended, so
            // "Net" becomes SOFTWARE\JALLAVIK\Foo\Net.
            if (sRegSubKey != null)
            {
                if (sRegSubKey.IndexOf("SOFTWARE\\") == 0)
                {
                    sRegKeyFull = sRegSubKey;
                }
                else
                {
                    sRegKeyFull = string.Format("{0}\\{1}", m_sRegistryBasePath, sRegSubKey);
                }
            }

            RegistryKey rk = Registry.LocalMachine.OpenSubKey(sRegKeyFull, true);
            if (rk == null)
            {
                m_Log.Warn("Can't find registry key [{0}] for param [{1}]", sRegKeyFull, sParamKey);
                // schaue nach ob bereits der Startwert in der Registry existiert - evt. aus dem OS-Verzeichnis lesen
                GenerateRegistryBasePath(sRegKeyFull);
                // Reopened after GenerateRegistryBasePath tried to create the key. Since
                // sRegKeyFull already starts with SOFTWARE\, it is created as given.
                rk = Registry.LocalMachine.OpenSubKey(sRegKeyFull, true);
            }
            
            if (rk == null)
            {
                m_Log.Error("Can't Open registry key [{0}] for param [{1}]", sRegKeyFull, sParamKey);
                return false;
            }

            // Stays false for types other than bool, int and string, in which case nothing is
            // written.
            bool bReturnValue = false;
            // Bool ?
            if (paramValue is Boolean)
            {
                int nValue = (Boolean)(Object)paramValue == true ? 1 : 0;
                rk.SetValue(sParamKey, nValue, RegistryValueKind.DWord);
                bReturnValue = true;
            }
            // Int ?
            if (paramValue is Int32)
            {
                int nValue = (Int32)(Object)paramValue;
                rk.SetValue(sParamKey, nValue, RegistryValueKind.DWord);
                bReturnValue = true;
            }
            // String ?
            if (paramValue is String)
            {
                string sValue = (String)(Object)paramValue;
                rk.SetValue(sParamKey, sValue, RegistryValueKind.String);
                bReturnValue = true;
            }

            rk.Flush();
            rk.Close();
            return bReturnValue;
        }

        /// <summary>
        /// Reads from HKEY_LOCAL_MACHINE using the same path rules as SaveRegistryValue, but never
        /// creates keys.
        /// </summary>
        private bool TryGetRegistryValue<T>(string /*Nullable*/ sRegSubKey, string sParamKey, ref T paramValue)
        {
            if(string.IsNullOrWhiteSpace(m_sRegistryBasePath))
            {
                m_sRegistryBasePath = GetRegistryBasePath();
            }
            // schaue nach ob bereits der Startwert in der Registry existiert - ggf. mit dem OS-Verzeichnis verbinden
            string sRegKeyFull = m_sRegistryBasePath;
            if (sRegSubKey != null)
            {
                if (sRegSubKey.IndexOf("SOFTWARE\\") == 0)
                {
                    sRegKeyFull = sRegSubKey;
                }
                else
                {
                    sRegKeyFull = string.Format("{0}\\{1}", m_sRegistryBasePath, sRegSubKey);
                }
            }

            // Optionen
            RegistryKey rk = Registry.LocalMachine.OpenSubKey(sRegKeyFull, false);
            // A missing key is not created here. LoadFromRegistry then reports failure, and the
            // constructor falls back to saving.
            if (rk == null)
            {
                m_Log.Error("Can't Open registry key [{0}] for param [{1}]", sRegKeyFull, sParamKey);
                return false;
            }

            Object o = rk.GetValue(sParamKey);
            if (o == null)
            {
                m_Log.Warn("Can't find registry key [{0}/{1}]", m_sRegistryBasePath, sParamKey);
                rk.Close();
                return false;
            }
            
            String sParamValue = o.ToString();
            rk.Close();


            // LoadFromRegistry passes T as object, so ChangeType to object returns the boxed bool
            // unchanged. Only the stored text "1" gives true.
            if (paramValue is Boolean)
            {
                Boolean bValue = o.ToString() == "1";
                paramValue = (T)Convert.ChangeType(bValue, typeof(T));
                return true;
            }
            // Text that does not parse as an int returns false, and the property keeps its current
            // value.
            if (paramValue is Int32)
            {
                int nValue = 0;
                if (Int32.TryParse(sParamValue, out nValue))
                {
                    paramValue = (T)Convert.ChangeType(nValue, typeof(T));
                    return true;
                }
                return false;
            }
            if (paramValue is String)
            {
                paramValue = (T)Convert.ChangeType(o, typeof(T));
                return true;
            }
            // Reached when the passed value was null or of another type. The raw registry object
            // is returned, for example a string for REG_SZ or an int for a DWORD.
            paramValue = (T)Convert.ChangeType(o, typeof(T));
            return true;
        }
        #endregion //  private methods
    }
}
