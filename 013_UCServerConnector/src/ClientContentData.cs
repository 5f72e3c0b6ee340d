using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using NLog;
using UCServerConnector.Model;


namespace UCServerConnector
{
    /// <summary>
    /// This class is used by the controller to describe the whole client content
    /// it is normally accessed by the clientokntroller only. The client controller
    /// sorts the respective items depending on the group.
    /// </summary>
    internal class ClientContentData
    {
        #region internal properties

        /// <summary>
        /// Version defaults to "1" and revision to empty until SetDataMembers reads a document.
        /// </summary>
        public string XmlVersion
        {
            get { return m_sXmlVersion; }
            private set { m_sXmlVersion = value; }
        }

        public string XmlRevision
        {
            get { return m_sXmlRevision; }
            private set { m_sXmlRevision = value; }
        }

        public List<ContactGroupCluster> GroupLists
        {
            get { return _groupLists; }
        }

        public List<ContactGroup> Groups
        {
            get { return _groups; }
        }

        public List<ClientContentContact> Contacts
        {
            get { return _contacts; }
        }

        #endregion

        #region private members

        private readonly List<ContactGroupCluster> _groupLists = new List<ContactGroupCluster>();

        private readonly List<ContactGroup> _groups = new List<ContactGroup>();

        private readonly List<ClientContentContact> _contacts = new List<ClientContentContact>();

        private string m_sXmlVersion = "1";

        // Dieser Revision-String darf auf keinen Fall im Log mitgeloggt werden, da das das Report-Programm verhauen wuerde.
        private string m_sXmlRevision = string.Empty;

        #endregion

        #region internal methods

        internal ClientContentData()
        {
            XmlRevision = string.Empty;
            XmlVersion = "1";
        }

        /// <summary>
        /// Takes the caller's lists directly, so later changes to them show through these
        /// properties.
        /// </summary>
        internal ClientContentData(
            List<ContactGroupCluster> groupLists,
            List<ContactGroup> groups,
            List<ClientContentContact> contacts)
            : this()
        {
            _groupLists = groupLists;
            _groups = groups;
            _contacts = contacts;
        }

        /// <summary>
        /// This method parses the XML content of the byte array and sets the version and revision members
        /// from the attributes of the content element.
        /// </summary>
        internal void SetDataMembers(byte[] bytes)
        {
            XDocument xmlContentDoc = null;

            if (bytes != null)
            {
                var memStream = new System.IO.MemoryStream(bytes);
                xmlContentDoc = XDocument.Load(memStream);
            }

            if (xmlContentDoc == null)
                return;

            // A missing attribute yields an empty string, so an existing value is overwritten with
            // empty.
            XmlRevision = GetXmlRootAttributeValue(xmlContentDoc, "revision");
            XmlVersion = GetXmlRootAttributeValue(xmlContentDoc, "version");
        }

        /// <summary>
        /// Writes nothing for any logger.
        /// </summary>
        internal void WriteDataMembers4Log(string sLoggerPrefixMessage, Logger logger)
        {
            // Logging Jobs have to be canceled for performance risks.
            if (logger == null)
                return;
        }

        #endregion

        #region private methods

        /// <summary>
        /// This method returns an attribute that belongs to an XML root element.
        /// </summary>
        /// <param name="xmlContentDoc">Represent the parsed whole contact/content document.</param>
        /// <param name="sAttributeName">Represents the name of the searched element attribute.</param>
        /// <returns>String - Attribute value of root element</returns>
        /// <remarks>The method will return by default 'string.empty'.</remarks>
        private string GetXmlRootAttributeValue(XDocument xmlContentDoc, string sAttributeName)
        {
            var ret = string.Empty;

            if (xmlContentDoc == null)
                return ret;

            // Scans every element named "content" with no namespace at any depth, not only the
            // root, and takes the first attribute whose local name matches, ignoring case;
            // attributes of an element in a namespace are never seen.
            var attributeDescendents = xmlContentDoc.Descendants("content").Attributes().ToList();
            foreach (var attribute in attributeDescendents)
            {
                if (attribute.Name.LocalName.Equals(sAttributeName, System.StringComparison.InvariantCultureIgnoreCase))
                {
                    ret = attribute.Value;
                    break;
                }
            }
            return ret;
        }

        #endregion
    }
}
