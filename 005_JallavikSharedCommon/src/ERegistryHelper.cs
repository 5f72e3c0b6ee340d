/*
 * Reads and writes single registry values of type bool, int or string under a chosen hive, and
 * hands out one shared instance through GetInstance. SaveRegistryValue and TryGetRegistryValue
 * each map the RegistryHive argument to its root key and open an existing subkey, writable for
 * saving and read-only for reading. Both return false when the hive or subkey is unavailable, and
 * neither creates missing keys. Bools are stored as DWORD 1 or 0 and read back as true only for
 * "1", ints travel as DWORD, and strings as REG_SZ.
 */
using System;
using Microsoft.Win32;

namespace Jallavik.Shared.Common
{
    public class ERegistryHelper
    {
        /// <summary>
        /// Private, so instances come only from GetInstance.
        /// </summary>
        private ERegistryHelper() { }

        /// <summary>
        /// Volatile so that the unlocked null check in GetInstance sees a fully published instance.
        /// </summary>
        static private volatile ERegistryHelper _Instance;
        static private volatile object _syncLock = new Object();

        /// <summary>
        /// Diese Methode liefert die einzige Instanz dieser Klasse zurück
        /// </summary>
        public static ERegistryHelper GetInstance()
        {
            // Das Schlüsselwort lock stellt sicher, dass immer nur ein Thread in diesen Codeabschnitt gelangt.
            // Solange dieser Thread auf irgendeine Art blockiert wird, können keine anderen Threads den Code ausführen.
            if (_Instance == null)
            {
                lock (_syncLock)
                {
                    // Checked again inside the lock because another thread may have created the
                    // instance between the first check and acquiring the lock.
                    if (_Instance == null)
                    {
                        _Instance = new ERegistryHelper();
                    }
                }
            }
            return _Instance;
        }

        public bool SaveRegistryValue<T>(string sRegKeyFull, string sParamKey, T paramValue, RegistryHive registryHive = RegistryHive.LocalMachine)
        {
            RegistryKey rkRoot = null;
            // Only the six listed hives resolve to a root. Any other RegistryHive value leaves
            // rkRoot null, and the method returns false without touching the registry.
            switch (registryHive)
            {
                case RegistryHive.LocalMachine:
                    rkRoot = Registry.LocalMachine;
                    break;
                case RegistryHive.Users:
                    rkRoot = Registry.Users;
                    break;
                case RegistryHive.ClassesRoot:
                    rkRoot = Registry.ClassesRoot;
                    break;
                case RegistryHive.CurrentUser:
                    rkRoot = Registry.CurrentUser;
                    break;
                case RegistryHive.CurrentConfig:
                    rkRoot = Registry.CurrentConfig;
                    break;
                case RegistryHive.PerformanceData:
                    rkRoot = Registry.PerformanceData;
                    break;
                default:
                    break;
            }
            if (rkRoot == null)
            {
                return false;
            }
            // Opened writable. A subkey that does not exist yields null and false, because this
            // method never creates keys.
            RegistryKey rk = rkRoot.OpenSubKey(sRegKeyFull, true);
            if (rk == null)
            {
                return false;
            }

            // Stays false when T is none of bool, int or string, so a long or a double is not
            // written, yet the key is still flushed and closed.
            bool bReturnValue = false;
            // Bool ?
            if (paramValue is Boolean)
            {
                // true becomes 1 and false becomes 0, which matches the "1" test in
                // TryGetRegistryValue.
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

            // Flush pushes the write to storage before the handle is released.
            rk.Flush();
            rk.Close();
            return bReturnValue;
        }

        public bool TryGetRegistryValue<T>(string sRegKeyFull, string sParamKey, ref T paramValue, RegistryHive registryHive = RegistryHive.LocalMachine)
        {
            RegistryKey rkRoot = null;
            switch (registryHive)
            {
                case RegistryHive.LocalMachine:
                    rkRoot = Registry.LocalMachine;
                    break;
                case RegistryHive.Users:
                    rkRoot = Registry.Users;
                    break;
                case RegistryHive.ClassesRoot:
                    rkRoot = Registry.ClassesRoot;
                    break;
                case RegistryHive.CurrentUser:
                    rkRoot = Registry.CurrentUser;
                    break;
                case RegistryHive.CurrentConfig:
                    rkRoot = Registry.CurrentConfig;
                    break;
                case RegistryHive.PerformanceData:
                    rkRoot = Registry.PerformanceData;
                    break;
                default:
                    break;
            }
            if (rkRoot == null)
            {
                return false;
            }
            RegistryKey rk = rkRoot.OpenSubKey(sRegKeyFull, false);
            if (rk == null)
            {
                return false;
            }
            // Null means the value name is absent. The opened key is closed before returning
            // false.
            Object o = rk.GetValue(sParamKey);
            if (o == null)
            {
                rk.Close();
                return false;
            }
            
            String sParamValue = o.ToString();
            rk.Close();

            // The branch is chosen by the runtime value currently held in paramValue, so the
            // caller must pass an initialised value. A null string falls through all three tests
            // to the final generic conversion.
            if (paramValue is Boolean)
            {
                // Only the exact text "1" is true. A DWORD of 1 yields "1", while a DWORD of 2 or
                // the string "true" gives false.
                Boolean bValue = o.ToString() == "1";
                paramValue = (T)Convert.ChangeType(bValue, typeof(T));
                return true;
            }
            if (paramValue is Int32)
            {
                int nValue = 0;
                // A DWORD reads back as a boxed int whose text parses. A string value such as
                // "abc" fails the parse, which returns false and leaves paramValue unchanged.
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
            // Convert.ChangeType converts the raw registry object and throws if it cannot. When T
            // is object, the boxed value comes back unchanged.
            paramValue = (T)Convert.ChangeType(o, typeof(T));
            return true;
        }
    }
}
