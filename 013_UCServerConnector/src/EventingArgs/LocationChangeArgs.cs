/*
 * Reports a location change by storing the location id, its LocationInformation2 data and the
 * optional parameters exactly as passed. Only assembly code can build it or read the parameters,
 * through the internal property.
 */
using System;
using UCServerConnector.Model;

namespace UCServerConnector.EventingArgs
{
    public class LocationChangeArgs : EventArgs
    {
        private string m_sLocationId;
        private LocationInformation2 m_LocationInformation;

        /// <summary>
        /// gives details to the event
        /// </summary>
        private OptionalParameters m_optionalParameters;

        /// <summary>
        /// No argument is checked, so any field may come back null.
        /// </summary>
        internal LocationChangeArgs(string locationId, LocationInformation2 location, OptionalParameters optionalParameters)
        {
            m_sLocationId = locationId;
            m_LocationInformation = location;
            m_optionalParameters = optionalParameters;
        }

        /// <summary>
        /// gives details to the event
        /// </summary>
        internal OptionalParameters OptionalParameters
        {
            get { return m_optionalParameters; }
        }

        public string LocationId
        {
            get { return m_sLocationId; }
        }

        public LocationInformation2 LocationInformation2
        {
            get { return m_LocationInformation; }
        }
    }
}
