/*
 * Holds a list of licensed feature items, either from a caller's list or built from a server
 * result by filtering key/value entries and converting each one that passes into a
 * LicenseFeatureItem.
 */
using System.Collections.Generic;
using ENetCLRLib;
using ENetASNLibV4;

namespace UCServerConnector.Model
{
    public class LicensedFeatureCount
    {
        /// <summary>
        /// Returns the stored list itself, so changes made through it show up in this object.
        /// </summary>
        public List<LicenseFeatureItem> GetFeatureCountInfo
        {
            get
            {
                return m_licenseCount;
            }
        }
        /// <summary>
        /// Starts empty so the result-based constructor can append to it directly.
        /// </summary>
        List<LicenseFeatureItem> m_licenseCount = new List<LicenseFeatureItem>();
        /// <summary>
        /// Keeps the caller's list reference in place of the default empty list.
        /// </summary>
        public LicensedFeatureCount(List<LicenseFeatureItem> items)
        {
            m_licenseCount = items;
        }
        internal LicensedFeatureCount(AsnGetLicensedFeatureCountResult asnGetLicensedFeatureCount)
        {
            if (asnGetLicensedFeatureCount.licensedFeatures != null)
            {
                if (asnGetLicensedFeatureCount.licensedFeatures.elements != null)
                {
                    foreach (var feature in asnGetLicensedFeatureCount.licensedFeatures.elements)
                    {
                        E_LICENSE_FEATURES eResult;
                        long lValue = 0;
                        // Entries with a null key or a key outside 0 to 5 are dropped; key 3 adds
                        // an item, key 7 adds nothing.
                        if (feature.key != null && feature.key.mValue >= 0  && feature.key.mValue <= 5 )
                        {
                            eResult = (E_LICENSE_FEATURES)(int)feature.key.mValue;

                            // A missing value leaves the count at 0, so key 3 with no value yields
                            // an item with count 0.
                            if (feature.value_ != null)
                            {
                                lValue = feature.value_.mValue;
                            }
                            m_licenseCount.Add(new LicenseFeatureItem(eResult, lValue));
                        }
                    }
                }
            }
        }
    }

}
