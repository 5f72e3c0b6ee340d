/*
 * Relays a user's client-capabilities controller events to its own subscribers and passes
 * capability requests through, recording any error on the user. A changed-capabilities
 * notification carrying a list is split into one CapabilitiesChanged event per entry, while a
 * capabilities-set notification is forwarded with its XML document. GetClientCapabilityXML_AVChat
 * builds a PIDF presence document stating audio and video support. GetEvents must run before any
 * event reaches subscribers, and CleanUp detaches the same handlers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Jallavik.Shared.Common;
using NLog;
using UCServerConnector.Controller;
using UCServerConnector.Model;


namespace UCServerConnector
{
    public class ClientCapabilities
    {
        #region public events and delegates

        public delegate void CapabilitiesChangedEvent(object sender, ClientCapabilityData e);
        public delegate void CapabilitiesSetEvent(Object sender, XDocument xDocument);

        public event CapabilitiesChangedEvent CapabilitiesChanged;
        public event CapabilitiesSetEvent CapabilitiesSet;
        #endregion


        #region internal methods

        internal ClientCapabilities(User user)
        {
            m_User = user;
        }       

		#endregion

        #region public methods

        /// <summary>
        /// Unlike GetEvents in AVCall and Activity, this has no exception handling: a missing
        /// client or controller throws to the caller. Each call adds the handlers again.
        /// </summary>
        public void GetEvents()
        {
            m_User._Client._ClientCapabilitiesController.CapabilitiesChanged += new ClientCapabilitiesController.CapabilitiesChangedEvent(CapabilitiesChangedEvt);
            m_User._Client._ClientCapabilitiesController.CapabilitiesSet += new ClientCapabilitiesController.CapabilitiesSetEvent(SetCapabilitiesEvt);
        }

        /// <summary>
        /// Delegates with the same target and method compare equal, so these new instances remove
        /// the handlers added by GetEvents.
        /// </summary>
        internal void CleanUp()
        {
            m_User._Client._ClientCapabilitiesController.CapabilitiesChanged -= new ClientCapabilitiesController.CapabilitiesChangedEvent(CapabilitiesChangedEvt);
            m_User._Client._ClientCapabilitiesController.CapabilitiesSet -= new ClientCapabilitiesController.CapabilitiesSetEvent(SetCapabilitiesEvt);
        }

        private void SetCapabilitiesEvt(object o, XDocument capabilityXML)
        {
            OnSetCapabilitiesEvent(capabilityXML);
        }

        /// <summary>
        /// Each entry of the list becomes its own CapabilitiesChanged event, raised in list order
        /// with this wrapper as sender.
        /// </summary>
        private void CapabilitiesChangedEvt(object o, ClientCapabilitiesList e)
        {
            foreach (var item in e.capabilitiesList)
            {
               OnCapabilitiesChangedEvent(item);
            }
        }

        private void OnCapabilitiesChangedEvent(ClientCapabilityData capabilityData)
        {
            CapabilitiesChangedEvent tmp = CapabilitiesChanged;
            if (tmp != null)
            {
                tmp(this, capabilityData);
            }
        }

        private void OnSetCapabilitiesEvent(XDocument capabilityXML)
        {
            CapabilitiesSetEvent tmp = CapabilitiesSet;
            if (tmp != null)
            {
                tmp(this, capabilityXML);
            }
        }

        public bool SetClientCapabilities(string xmlContentDatas)
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._ClientCapabilitiesController.SetClientCapabilities(
                xmlContentDatas,
                out errorInfo
                );

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }



            return returnValue;
        }

        /// <summary>
        /// Example: with bUseAudio true and bUseVideo false, the result is a presence root holding
        /// one tuple with id AVChat, an empty status and a servcaps element whose audio and video
        /// children carry the two flags as text through ToLowerTrimmedString.
        /// </summary>
        public XDocument GetClientCapabilityXML_AVChat(bool bUseAudio, bool bUseVideo, string sEntityId = null)
        {
            XDocument outDoc = new XDocument(new XDeclaration("1.0", "UTF-8", "yes"));



            XNamespace pidf = "urn:ietf:params:xml:ns:pidf";
            XNamespace pidfcaps = "urn:ietf:params:xml:ns:pidf:caps";

            // A null, empty or whitespace entity id falls back to the user's own contact id.
            if (string.IsNullOrWhiteSpace(sEntityId))
            {
                sEntityId = m_User.sContactId;
            }

            XElement xmlPresence = new XElement(pidf + "presence");            
            xmlPresence.SetAttributeValue("entity", sEntityId);
            // The default namespace and the caps prefix are declared explicitly on the root
            // element.
            xmlPresence.SetAttributeValue("xmlns", pidf.NamespaceName);
            xmlPresence.SetAttributeValue(XNamespace.Xmlns + "caps", pidfcaps.NamespaceName);

            outDoc.Add(xmlPresence);

            XElement tupleelement = new XElement(pidf + "tuple");
            tupleelement.SetAttributeValue("id", "AVChat");
            xmlPresence.Add(tupleelement);

            XElement statusElement = new XElement(pidf + "status");
            tupleelement.Add(statusElement);

            XElement servicecapsElement = new XElement(pidfcaps + "servcaps");
            servicecapsElement.SetAttributeValue(XNamespace.Xmlns + "caps", pidfcaps.NamespaceName);
            tupleelement.Add(servicecapsElement);

            XElement audioElement = new XElement(pidfcaps + "audio");
            audioElement.SetValue(bUseAudio.ToLowerTrimmedString());
            servicecapsElement.Add(audioElement);

            XElement videoElement = new XElement(pidfcaps + "video");
            videoElement.SetValue(bUseVideo.ToLowerTrimmedString());
            servicecapsElement.Add(videoElement);

            return outDoc;
        }

        public bool AskServerForCapabilities()
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._ClientCapabilitiesController.AskServerForClientCapabilities(out errorInfo);

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }

            return returnValue;
        }

        /// <summary>
        /// The same normalization of contactID is used for the request and for matching the result.
        /// A true result with a null capabilityData means the request succeeded but returned no
        /// entry for that contact, so callers must check both.
        /// </summary>
        public bool GetCapabilities(string contactID, out ClientCapabilityData capabilityData)
        {
            var contactIDs = new List<string>();
            contactIDs.Add(contactID.ToLowerTrimmedString());

            capabilityData = null;
            // This initial list is replaced by the out argument of the call below.
            var capabilityDatas = new List<ClientCapabilityData>();

            if (GetCapabilities(contactIDs, out capabilityDatas))
            {
                if (capabilityDatas != null)
                {
                    capabilityData = capabilityDatas.FirstOrDefault(c => c.sContactID == contactID.ToLowerTrimmedString());
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// clientCapabilityDatas holds whatever the controller assigns; LastError changes only when
        /// the call fails.
        /// </summary>
        public bool GetCapabilities(List<string> contactIDs, out List<ClientCapabilityData> clientCapabilityDatas)
        {
            ErrorInfo errorInfo;

            var returnValue = m_User._Client._ClientCapabilitiesController.GetCapabilities(contactIDs, out clientCapabilityDatas, out errorInfo);

            if (!returnValue)
            {
                m_User.LastError = errorInfo;
            }

            return returnValue;
        }
		#endregion

        #region private members

        private readonly User m_User;

        #endregion

        #region private static members

        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        #endregion
    }
}
