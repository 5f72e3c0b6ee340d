using System;
using System.Collections.Generic;
using UCServerConnector.Model;

namespace UCServerConnector.EventingArgs
{
    public class STUNandTURNDataEventArgs : EventArgs
    {
        private List<STUNandTURNData> m_StunAndTurnConfigDataList;

        /// <summary>
        /// gives details to the event
        /// </summary>
        private OptionalParameters m_optionalParameters;

        /// <summary>
        /// The list is kept by reference, not copied.
        /// </summary>
        internal STUNandTURNDataEventArgs(List<STUNandTURNData> configData, OptionalParameters optionalParameters)
        {
            m_StunAndTurnConfigDataList = configData;
            m_optionalParameters = optionalParameters;
        }

        /// <summary>
        /// gives details to the event
        /// </summary>
        internal OptionalParameters OptionalParameters
        {
            get { return m_optionalParameters; }
        }


        /// <summary>
        /// transfer config data list
        /// </summary>
        public List<STUNandTURNData> ConfigDataList
        {
            get { return m_StunAndTurnConfigDataList; }
        }
    }
}
