/*
 * Immutable pair of a licensed feature and its count, set once in the constructor and exposed
 * through read-only properties.
 */
using ENetCLRLib;
using ENetASNLibV4;

namespace UCServerConnector.Model
{
    public class LicenseFeatureItem
    {
        private E_LICENSE_FEATURES m_feature;
        private long m_count;

        public E_LICENSE_FEATURES Feature
        {
            get { return m_feature; }
        }

        public long Count
        {
            get { return m_count; }
        }

        public LicenseFeatureItem(E_LICENSE_FEATURES feature, long count)
        {
            m_feature = feature;
            m_count = count;
        }
    }
}
