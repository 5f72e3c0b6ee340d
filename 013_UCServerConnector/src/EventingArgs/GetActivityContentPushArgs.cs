using System;
using UCServerConnector.Model;

namespace UCServerConnector.EventingArgs
{
    public class GetActivityContentPushArgs : EventArgs
    {
        private string m_strAccept;
        private string m_strFrom;
        private string m_strContentURL;

        /// <summary>
        /// gives details to the event
        /// </summary>
        private OptionalParameters m_optionalParameters = new OptionalParameters();

        /// <summary>
        /// The parameters passed in replace the field's empty default, so a null argument leaves it
        /// null.
        /// </summary>
        internal GetActivityContentPushArgs(string strAccept, string strFrom, string strContentURL, OptionalParameters optionalParameters)
        {
            m_strAccept = strAccept;
            m_strFrom = strFrom;
            m_strContentURL = strContentURL;
            m_optionalParameters = optionalParameters;
        }

        /// <summary>
        /// Is user currently online
        /// </summary>
        public string Accept
        {
            get { return m_strAccept; }
        }

        /// <summary>
        /// Who pushed the content
        /// </summary>
        public string AddrFrom
        {
            get { return m_strFrom; }
        }

        /// <summary>
        /// Where are the contents
        /// </summary>
        public string ContentURL
        {
            get { return m_strContentURL; }
        }
    }
}
