/*
 * Keeps one user's client content in memory: an XML document of contacts and favorite groups that
 * is held on a server. GetXmlContent fetches the document over ASN.1 protocol calls only while
 * m_reloadXML is set. After a fetch it repairs missing structure and rebuilds the contact and
 * group-list dictionaries. FillFavoriteCache, run through Init, turns the same document into the
 * favorite cache that the query methods read. Edit methods change m_XmlContent in place under
 * m_asnXMLGetSetObject and send the whole document back; a successful write, like a server push,
 * runs PerformMyUpdateClientContentAction, which drops the cache, refetches, rebuilds and raises
 * UpdateClientContent with before and after snapshots.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Com.Garlabex.Asn1.Runtime;
using ENetASNLibV4;
using ENetCLRLib;
using Jallavik.Shared.Common;
using NLog;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;
using ControllerBase=UCServerConnector.Controller.ControllerBase;
using E_PROTOCOLERROR = Jallavik.Shared.Common.E_PROTOCOLERROR;
using NetDatabaseContact=UCServerConnector.Model.NetDatabaseContact;
using UCServerConnector.Caching;

namespace UCServerConnector.Controller
{
    /// <summary>
    /// Bound to one Client by the base constructor. Three locks guard its state: _syncroot around
    /// the dictionary rebuild and cleanup, m_asnXMLGetSetObject around each read-modify-write of
    /// the XML document, and the SyncRoot of m_CachedFavorites around the favorite cache. Monitor
    /// locks are re-entrant, so methods that already hold m_asnXMLGetSetObject can call
    /// GetXmlContent, GetItemInGroup or the inner ModifyContact, which take it again on the same
    /// thread.
    /// </summary>
    internal class ClientContentController : ControllerBase
    {
        /// <summary>
        /// Error detail the server sends when the content file is missing. GetClientXMLContent
        /// compares roseError.iErrorDetail with it and, for a FileErrorCode of 0 or 2, answers with
        /// a new default document instead of an error.
        /// </summary>
        private const int ENETERR_FILEMISSING = -42;

        #region Properties

        #region CurrentXmlRevision
        /// <summary>
        /// Root "revision" attribute of the last loaded document, set by CheckXmlData on each
        /// fetch; a server push then overwrites it with the revision the push carries. Empty until
        /// the first load.
        /// </summary>
        public string CurrentXmlRevision { get; private set; } 
        #endregion

        #region CurrentXmlVersion
        /// <summary>
        /// Root "version" attribute of the last loaded document. It is "1" until a load, and
        /// string.Empty after a load whose content element lacks the attribute, because
        /// GetXmlRootAttributeValue falls back to that.
        /// </summary>
        public string CurrentXmlVersion { get; private set; } 
        #endregion

        /// <summary>
        /// Raised by OnUpdateClientContent at the end of PerformMyUpdateClientContentAction while
        /// m_asnXMLGetSetObject is still held, so edits from other threads wait until the handlers
        /// return.
        /// </summary>
        public event UpdateClientContentEvent UpdateClientContent;

        #endregion

        #region Private Properties

        /// <summary>
        /// Group lists by their ID, rebuilt by FillGrouplistData after each fetch; when two
        /// grouplist elements share an ID the first one is kept.
        /// </summary>
        private Dictionary<string, ContactGroupList> m_ContactGroupLists = new Dictionary<string, ContactGroupList>(); 
        /// <summary>
        /// Contacts keyed by lower-cased store id, or by contact id when the store id is blank;
        /// rebuilt by FillContactData after each fetch, keeping the first contact per key.
        /// </summary>
        private Dictionary<string, ClientContentContact> m_ContactDatas = new Dictionary<string, ClientContentContact>();
        /// <summary>
        /// The working document. Edit methods change it in place and the bool overload of
        /// SetClientXmlContent sends it. GetXmlContent replaces it through its out argument only
        /// while m_reloadXML is set, and CleanFavoriteCache sets it to null.
        /// </summary>
        private XDocument m_XmlContent = new XDocument();

        /// <summary>
        /// Favorite cache. AddContactToFavoriteCache and UpdateContactInFavoriteCache key it by the
        /// lower-cased contact id, and the case-insensitive comparer lets callers look up with any
        /// casing. Most reads and writes take its SyncRoot; GetFavoriteFromCache and the list
        /// readers hand out clones.
        /// </summary>
        private Dictionary<string, ClientContentContact> m_CachedFavorites = new Dictionary<string, ClientContentContact>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Taken by Init so that the bInitDone check and the cache build happen as one step.
        /// </summary>
        private object m_favoriteCacheLockObject = new object();
        /// <summary>
        /// Guards each read-modify-write of m_XmlContent and the whole refresh in
        /// PerformMyUpdateClientContentAction, so a push cannot swap the document between an edit's
        /// read and its write.
        /// </summary>
        private object m_asnXMLGetSetObject;
        /// <summary>
        /// Set by Init only when FillFavoriteCache ends without an error. CleanUp resets it, and so
        /// does each refresh before it rebuilds, so the next query rebuilds the cache.
        /// </summary>
        private bool bInitDone;

        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Starts true so the first GetXmlContent fetches from the server. GetXmlContent clears it
        /// after a successful fetch, and PerformMyUpdateClientContentAction sets it again before
        /// rebuilding.
        /// </summary>
        private bool m_reloadXML = true;

        #endregion

        #region Constructor

        /// <summary>
        /// Subscribes to the server's content-change notifications; CleanUp removes the same
        /// handler. Revision and version hold placeholder values until the first load.
        /// </summary>
        internal ClientContentController(Client client) : base(client)
        {
            m_asnXMLGetSetObject = new object();
            CurrentXmlRevision = string.Empty;
            CurrentXmlVersion = "1";
            m_Connection.protocol.MyUpdateClientContent += protocol_MyUpdateClientContent;
        }

        #endregion

        #region SetClientXmlContent

        /// <summary>
        /// Sends the whole document to the server in one blocking call and reports success only for
        /// E_PROTOCOLERROR_NONE. A ROSE error builds error4User from the server's error structure;
        /// any other code builds a SERVER-source error that carries the library's error string. It
        /// touches neither the caches nor m_reloadXML. The bool overload wraps it and runs the
        /// refresh.
        /// </summary>
        private bool SetClientXmlContent(XDocument xDocument, out ErrorInfo error4User)
        {
            AsnSetClientXMLContentArgument argument = new AsnSetClientXMLContentArgument();
            AsnSetClientXMLContentResult result = new AsnSetClientXMLContentResult();
            AsnRequestError roseError = new AsnRequestError();

            // XDocument.ToString gives the formatted markup without the XML declaration; that
            // string is what is sent, as UTF-8 bytes.
            byte[] b = System.Text.Encoding.UTF8.GetBytes(xDocument.ToString());

            error4User = null;

            argument.content = new AsnXMLClientContent();
            argument.content.osXMLContent = new Asn1OctetString(b);
            argument.content.osXMLContentDescription = new Asn1OctetString();
            argument.content.optionalParams = null;

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnSetClientXMLContent: {0}", m_Client.ToLogString());
            }
            long err = m_Connection.protocol.Invoke_asnSetClientXMLContent(argument, result, roseError, -1);
            switch ((E_PROTOCOLERROR)err)
            {
                case E_PROTOCOLERROR.E_PROTOCOLERROR_NONE:

                    m_Log.Info("SetClientXmlContent for user [{0}] succeeded", m_Client.sUserName);
                    return true;
                case E_PROTOCOLERROR.E_PROTOCOLERROR_ROSE:                 
                    error4User = new ErrorInfo(((E_PROTOCOLERROR)err), roseError);
                    m_Log.Error("SetClientXmlContent for user [{0}] update Error: {1}", m_Client.sUserName, error4User.GetError4Log());
                    break;
                default:
                    error4User = new ErrorInfo(err, err, "ROSE_Error: " + SnaccROSEBase.GetErrorString(err), E_ERRORSOURCE.SERVER);
                    m_Log.Error("SetClientXmlContent for user [{0}] update Error: {1}", m_Client.sUserName, error4User.GetError4Log());                   
                    break;
            }
            return false;
        }
        #endregion

        #region GetClientXMLContent

        /// <summary>
        /// Fetches the document from the server. On success it loads the returned bytes; when the
        /// server sends none, xDocument stays null and the method still returns true. A ROSE error
        /// whose detail is ENETERR_FILEMISSING with a FileErrorCode of 0 or 2 becomes a default
        /// document and success. Every other failure returns false with error4User set.
        /// </summary>
        private bool GetClientXMLContent(out XDocument xDocument, out ErrorInfo error4User)
        {
            error4User = null;
            xDocument = null;
            AsnGetClientXMLContentArgument argument = new AsnGetClientXMLContentArgument();
            AsnGetClientXMLContentResult result = new AsnGetClientXMLContentResult();
            result.content = new AsnXMLClientContent();
            result.content.osXMLContent = new Asn1OctetString();
            result.content.osXMLContentDescription = new Asn1OctetString();
            result.content.optionalParams = new AsnOptionalParameters();

            AsnRequestError roseError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
            {
                m_Log.Debug("asn1Call Invoke_asnGetClientXMLContent: {0}", m_Client.ToLogString());               
            }
            long lRes = m_Connection.protocol.Invoke_asnGetClientXMLContent(argument, result, roseError, -1);
            switch ((E_PROTOCOLERROR)lRes)
            {
                case E_PROTOCOLERROR.E_PROTOCOLERROR_NONE:

                    m_Log.Info("GetClientXmlContent for user [{0}] loaded", m_Client.sUserName);
                    // XDocument.Load takes the encoding from the bytes themselves; a malformed
                    // document throws here, and the exception leaves the method.
                    byte[] eintrag = result.content.osXMLContent.mValue;
                    if (eintrag != null)
                    {
                        MemoryStream stream = new MemoryStream(eintrag);
                        xDocument = XDocument.Load(stream);
                    }
                    return true;
                case E_PROTOCOLERROR.E_PROTOCOLERROR_ROSE:
                    error4User = new ErrorInfo(((E_PROTOCOLERROR)lRes), roseError);
                    // Only the file-missing detail gets the recovery path below; other ROSE errors
                    // are logged and the method returns false.
                    if (roseError.iErrorDetail != null && roseError.iErrorDetail.mValue == ENETERR_FILEMISSING)
                    {

                        if (m_Log.IsDebugEnabled)
                        {
                            m_Log.Debug("GetClientXmlContent for user [{0}] Error: {1}", m_Client.sUserName, error4User.GetError4Log());
                        }
                        if (roseError.optionalParams != null)
                        {
                            OptionalParameters optionalParams = new OptionalParameters(roseError.optionalParams);
                            OptionalParam param = null; 
                            // Contains is checked first, so a missing FileErrorCode leaves param
                            // null and the method falls through to return false with the ROSE
                            // error.
                            if (optionalParams.Contains("FileErrorCode"))
                            {
                                param = optionalParams["FileErrorCode"];
                            }
                            

                            if (param != null)
                            {
                                OptionalParamValue value = param.value;
                                if (value != null)
                                {
                                    bool bVal = false;
                                    long lVal = (long)value.GetElement();
                                    // Codes other than those two leave bVal false, so the ROSE
                                    // error built above is returned with false.
                                    switch (lVal)
                                    {
                                        case 0: //FileDoesNotExist => not loaded yet. Create new!
                                        case 2://FileIsEmpty => something of the formated content is missing
                                            bVal = true;
                                            break;
                                    }
                                    if (bVal)
                                    {
                                        m_Log.Info("empty or invalid XmlContentFile - creating default empty XDocument {0}", m_Client.ToLogString());
                                        // Builds a default document with a content root (version
                                        // 2, editable, revision 1) and an empty contactdata. It
                                        // also holds two editable group lists, Favorites with id
                                        // 100 and Contacts with id 200, each with one unnamed
                                        // group, so CheckXmlData finds nothing to repair.
                                        XDeclaration declaration = new XDeclaration("1.0", "UTF-8", "yes");
                                        xDocument = new XDocument(declaration);
                                        xDocument.Add(new XElement("content",
                                                                   new XAttribute("version", "2"),
                                                                   new XAttribute("iseditable", "1"),
                                                                   new XAttribute("revision", "1"),
                                                                   new XElement("contactlist", new XElement("contactdata")),
                                                                   new XElement("grouplist", new XAttribute("name", "Favorites"),
                                                                                new XAttribute("id", "100"),
                                                                                new XAttribute("iseditable", "1"),
                                                                                new XElement("group",
                                                                                             new XAttribute("name", ""),
                                                                                             new XAttribute("id", "g:G780"),
                                                                                             new XAttribute("iseditable", "1"),
                                                                                             new XAttribute("autorefresh", "0"),
                                                                                             new XAttribute("orderby", ""))
                                                                       ),
                                                                   new XElement("grouplist", new XAttribute("name", "Contacts"),
                                                                                new XAttribute("id", "200"),
                                                                                new XAttribute("iseditable", "1"),
                                                                                new XElement("group",
                                                                                             new XAttribute("name", ""),
                                                                                             new XAttribute("id", "g:G781"),
                                                                                             new XAttribute("iseditable", "1"),
                                                                                             new XAttribute("autorefresh", "0"),
                                                                                             new XAttribute("orderby", ""))
                                                                       )
                                                                   )
                                                      );
                                        // The ROSE error set above is cleared so GetXmlContent
                                        // treats this as a normal load and goes on to
                                        // CheckXmlData.
                                        error4User = null;
                                        if (m_Log.IsDebugEnabled)
                                        {
                                            m_Log.Debug("GetXMLContent newCreated: {0} {1}", xDocument.ToString(), m_Client.ToLogString());
                                        }
                                        return true;
                                    }

                                }
                            }
                        }
                    }
                    else
                    {
                        m_Log.Error("GetClientXmlContent Error {0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    }

                    break;
                default:
                    error4User = new ErrorInfo(lRes, lRes, "ROSE_Error: " + SnaccROSEBase.GetErrorString(lRes), E_ERRORSOURCE.SERVER);
                    m_Log.Error("GetClientXmlContent ROSE_Error {0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    break;
            }
            return false;
        }
        #endregion

        #region DocumentFixes

        /// <summary>
        /// Reads revision and version from the content element. It then makes sure the document has
        /// a content root, a contactlist with an empty contactdata, and the grouplist with id 100
        /// holding one group. A missing list 200 is not added here. The ref parameter is never
        /// reassigned; repairs change the passed document in place.
        /// </summary>
        private void CheckXmlData(ref XDocument xmlDocument)
        {
            CurrentXmlRevision = GetXmlRootAttributeValue(xmlDocument, "revision");
            CurrentXmlVersion = GetXmlRootAttributeValue(xmlDocument, "version");

            // SingleOrDefault throws InvalidOperationException when the document holds more than
            // one content element.
            var contentRoot = xmlDocument.Descendants("content").Select(element => element).SingleOrDefault();
            if (contentRoot == null)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("ClientContent[{0}] ({1}): add element [content]", m_Client.ID, m_Client.sUserName);
                }
                // The element is added at document level; an XDocument allows one root element, so
                // this succeeds only while the document has none yet.
                xmlDocument.Add(new XElement("content", new XAttribute("version", "2"), new XAttribute("iseditable", "1"), new XAttribute("revision", "1")));
            }
            // Queried again so contentRoot refers to the element just added; if there is still no
            // content element, the repairs stop here.
            contentRoot = xmlDocument.Descendants("content").Select(element => element).SingleOrDefault();
            if (contentRoot == null)
            {
                m_Log.Error("ClientContent[{0}] ({1}): add element [content] failed.", m_Client.ID, m_Client.sUserName);
                return;
            }

            // Only contactlist is checked; an existing contactlist without contactdata is left as
            // it is.
            var contactListElement = xmlDocument.Descendants("content").Descendants("contactlist").Select(element => element).SingleOrDefault();
            if (contactListElement == null)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("ClientContent[{0}] ({1}): add element [content.contactlist]", m_Client.ID, m_Client.sUserName);
                }
                contentRoot.Add(new XElement("contactlist", new XElement("contactdata")));
            }
            // Looks for the grouplist with id "100" anywhere below content, the Favorites list of
            // the default document.
            var favoritGroup = GetGroupListElement(xmlDocument, "100");
            if (favoritGroup == null)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("ClientContent[{0}] ({1}): add element [content.grouplist.favorites]", m_Client.ID, m_Client.sUserName);
                }
                contentRoot.Add(new XElement("grouplist", new XAttribute("name", "Favorites"), new XAttribute("id", "100"), new XAttribute("iseditable", "1"),
                                             new XElement("group", new XAttribute("name", ""), new XAttribute("id", "g:G780"), new XAttribute("iseditable", "1"), new XAttribute("autorefresh", "0"), new XAttribute("orderby", ""))
                                             ));
            }
        }
        #endregion

        #region FillDatastructure

        /// <summary>
        /// Runs both rebuilds under _syncroot, the lock CleanUp also takes, so the dictionaries are
        /// not cleared halfway through a rebuild.
        /// </summary>
        private void FillDatastructure(XDocument xmlContentDoc)
        {
            lock (_syncroot)
            {
                FillContactData(xmlContentDoc);
                FillGrouplistData(xmlContentDoc);
            }
        }


        /// <summary>
        /// Clears m_ContactDatas and refills it from the first contactdata element. Each contact is
        /// keyed by its store id, or by its contact id when the store id is blank, lower-cased; for
        /// example store id "" and contact id "Abc" give the key "abc". A second contact with the
        /// same key is skipped, and a document without contactdata leaves the dictionary empty.
        /// </summary>
        private void FillContactData(XDocument xmlContentDoc)
        {
            lock (((ICollection)m_ContactDatas).SyncRoot)
            {
                m_ContactDatas.Clear();
                var contactData = xmlContentDoc.Descendants("content").Descendants("contactdata").FirstOrDefault();
                if (contactData == null)
                {
                    return;
                }
                var contacts = contactData.Descendants("contact").ToList();
                foreach (var contact in contacts)
                {
                    var favorite = new ClientContentContact(contact);
                    string storeId = favorite.sStoreID;
                    if (string.IsNullOrWhiteSpace(storeId))
                    {
                        storeId = favorite.sContactId;
                    }
                    // Requires at least one of the two ids; with both null, ToLower throws.
                    string sLowerStoreID = storeId.ToLower();
                    if (!m_ContactDatas.ContainsKey(sLowerStoreID))
                    {
                        if (m_Log.IsDebugEnabled)
                        {
                            m_Log.Debug("Add ContactData [{0}] for {1}", storeId, m_Client.ToLogString());
                        }
                        m_ContactDatas.Add(sLowerStoreID, favorite);
                    }
                }

            }
        }

        /// <summary>
        /// Clears m_ContactGroupLists and adds one ContactGroupList per grouplist element below
        /// content, keyed by its ID; a repeated ID keeps the first list.
        /// </summary>
        private void FillGrouplistData(XDocument xmlContentDoc)
        {
            lock (((ICollection)m_ContactGroupLists).SyncRoot)
            {
                m_ContactGroupLists.Clear();
                var groupLists = xmlContentDoc.Descendants("content").Descendants("grouplist").Select(contactGroups => contactGroups);
                foreach (XElement groupList in groupLists)
                {
                    ContactGroupList list = new ContactGroupList(groupList, true, true);
                    string ID = list.ID;
                    if (!m_ContactGroupLists.ContainsKey(ID))
                    {
                        if (m_Log.IsDebugEnabled)
                        {
                            m_Log.Debug("Add ContactGrouplist [{0}] for user [{1}] ({2})", ID, m_Client.ID, m_Client.sUserName);
                        }
                        m_ContactGroupLists.Add(ID, list);
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Builds the favorite cache once per load. The check and the build both happen under
        /// m_favoriteCacheLockObject, so concurrent first callers do not build it twice. If
        /// FillFavoriteCache throws or cannot load the content, bInitDone stays false and the next
        /// public call tries again.
        /// </summary>
        private void Init()
        {
            lock (m_favoriteCacheLockObject)
            {
                if(bInitDone) return;
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("Init");
                }
                // The dictionary is created here if it is missing, before it is filled.
                if (m_CachedFavorites == null)
                {
                    m_CachedFavorites = new Dictionary<string, ClientContentContact>(StringComparer.OrdinalIgnoreCase);
                }
                ErrorInfo error4User = null;
                try
                {
                    FillFavoriteCache(out error4User);
                    // FillFavoriteCache overwrites error4User with the document load result, so a
                    // failed rights fetch followed by a good load still counts as done.
                    bInitDone = (error4User == null);
                }
                catch (Exception ex)
                {
                    string sErrorString = "Initialization Error in FillFavoriteCache: ";
                    if (error4User != null)
                    {
                        sErrorString += error4User.ToString();
                    }
                    m_Log.ErrorException(sErrorString, ex);
                }

            }
        }

        #region CleanUp

        protected internal override void CleanUp()
        {
            lock (_syncroot)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("CleanUp Enter");
                }
                m_Connection.protocol.MyUpdateClientContent -= protocol_MyUpdateClientContent;

                if (m_CachedFavorites != null)
                {
                    m_CachedFavorites.Clear();
                }
                if (m_ContactDatas != null)
                {
                    m_ContactDatas.Clear();
                }
                if (m_ContactGroupLists != null)
                {
                    m_ContactGroupLists.Clear();
                }
                base.CleanUp();
                bInitDone = false;
            }
        }
        #endregion


        /// <summary>
        /// Runs the refresh on the thread that raises the push event and passes the server's new
        /// revision and optional parameters on.
        /// </summary>
        private void protocol_MyUpdateClientContent(object sender, AsnMyUpdateClientContentArgument argument)
        {
            PerformMyUpdateClientContentAction(argument);
        }

        
        #region PerformMyUpdateClientContentAction

        /// <summary>
        /// Refreshes everything after a content change, either from a server push (argument set) or
        /// after this controller's own successful write (argument null). It snapshots groups and
        /// favorites, marks the document for reload, empties the cache, rebuilds it through Init,
        /// snapshots again and reports the difference. The old snapshots must be taken before
        /// CleanFavoriteCache empties the cache and nulls the document.
        /// </summary>
        private void PerformMyUpdateClientContentAction(AsnMyUpdateClientContentArgument argument)
        {
            ClientContentData oldValues = null, newValues = null;
            ClientContentGroupData oldGroup = null, newGroup = null;
            AsnOptionalParameters optionalParams = null;
            lock (m_asnXMLGetSetObject)
            {
                // When m_reloadXML is false, as after a successful fetch, GetGroupList reads the
                // current in-memory document, including edits that were just sent.
                oldValues = GetClientContentData();
                oldGroup = GetClientContentGroupData();

                // Set before the cache is emptied, so the GetXmlContent call inside
                // FillFavoriteCache refetches instead of returning the null document.
                m_reloadXML = true;
                // CleanFavoriteCache empties m_CachedFavorites and sets m_XmlContent to null.
                // FillFavoriteCache, run by Init, refetches the document and refills the
                // dictionary, so Init must follow directly.
                CleanFavoriteCache();
                //re-init cashedFavorites
                bInitDone = false;

                // If the refetch fails, bInitDone stays false, and the snapshots below retry the
                // load through GetGroupList. Without a document they report no groups and no
                // contacts.
                Init();

                // Clears the ETag search results kept by the cache manager, so GetClientContacts
                // cannot answer a follow-up query with favorites from before the change.
                if (m_cacheManager != null)
                {
                    m_cacheManager.CleanupCache();
                }

                if (argument != null)
                {
                    // The pushed revision replaces the one CheckXmlData just read. A local write,
                    // with argument null, keeps the revision of the reloaded document and passes
                    // no optional parameters.
                    CurrentXmlRevision = ((Asn1CharString)argument.u8sNewRevision).mValue;
                    optionalParams = argument.optionalParams;
                }

                newValues = GetClientContentData();
                newGroup = GetClientContentGroupData();

                MyUpdateClientContentArgument e = new MyUpdateClientContentArgument(CurrentXmlRevision, oldValues,
                                                                                    newValues,
                                                                                    new OptionalParameters(
                                                                                        optionalParams));
                // When the client stores events, each stored event carries a clone of the user's
                // own contact taken at this point.
                if (m_Client._bStoreEvents)
                {
                    UCServerConnector.Model.Contact para_userModel = (UCServerConnector.Model.Contact) m_Client._MyContactController._Contact.Clone();
                    List<UCServerConnector.Model.ClientContentContact> contactsFavoriten_Alt = e.oldValues.Contacts;
                    List<UCServerConnector.Model.ClientContentContact> contactsFavoriten_Neu =  e.newValues.Contacts;
                    if (!IsEquals(contactsFavoriten_Alt, contactsFavoriten_Neu))
                    {
                        MyContactFavoriteListeChangeArgs para_MyContactFavoriteListeChangeArgs = new MyContactFavoriteListeChangeArgs(CurrentXmlRevision, contactsFavoriten_Alt, contactsFavoriten_Neu, new OptionalParameters(optionalParams));
                        
                        m_Client.AddEvent(para_userModel, para_MyContactFavoriteListeChangeArgs, E_UCEVENTSTORE_ARG_TYPE.MyUpdateClientContentEventArgs);
                    }

                    // The group change is stored only when the two group snapshots differ by
                    // Equals.
                    if (!newGroup.Equals(oldGroup))
                    {
                        MyContactGroupsChangeArgs para_cgr = new MyContactGroupsChangeArgs(CurrentXmlRevision, oldGroup, newGroup, new OptionalParameters(optionalParams));

                        m_Client.AddEvent(para_userModel, para_cgr, E_UCEVENTSTORE_ARG_TYPE.MyUpdateClientGroupChangeEventArgs);
                    }
                }
                // Raised whether or not events are stored, and still inside the lock.
                OnUpdateClientContent(e);
            }
        }

        bool IsEquals(List<UCServerConnector.Model.ClientContentContact> obj1, List<UCServerConnector.Model.ClientContentContact> obj2)
        {
            return false;
        }

        
        /// <summary>
        /// Builds a snapshot of the current content: one cluster per group list, clones of all
        /// their groups and clones of every cached favorite, so it holds no objects owned by the
        /// cache. It reads through GetGroupList and GetGroups, which call Init and GetXmlContent
        /// and can therefore start a fetch.
        /// </summary>
        private ClientContentData GetClientContentData()
        {
            ErrorInfo errorReadClientXML = null;

            List<ContactGroupCluster> contactGroupClusters = new List<ContactGroupCluster>();
            List<ContactGroup> contactGroups = new List<ContactGroup>();
            List<ContactGroupList> contactGroupLists = GetGroupList(out errorReadClientXML);
            // A failed read gives no group lists, and the data then has no groups.
            if (contactGroupLists != null)
            {
                foreach (ContactGroupList groupList in contactGroupLists)
                {
                    ContactGroupCluster contactGroupCluster = new ContactGroupCluster(groupList.ID, groupList.Name);
                    contactGroupClusters.Add(contactGroupCluster);
                    List<ContactGroup> groups = GetGroups(groupList, out errorReadClientXML);
                    foreach (ContactGroup group in groups)
                    {
                        contactGroups.Add((ContactGroup)group.Clone());
                    }
                }
            }

            List<ClientContentContact> contacts = new List<ClientContentContact>();
            // Copies the favorites under the cache lock; after CleanFavoriteCache without a
            // successful rebuild, this list is empty.
            lock (((ICollection)m_CachedFavorites).SyncRoot)
            {
                foreach (KeyValuePair<string, ClientContentContact> pair in m_CachedFavorites)
                {
                    contacts.Add((ClientContentContact)pair.Value.Clone());
                }
            }
            return new ClientContentData(contactGroupClusters, contactGroups, contacts);
        }

        /// <summary>
        /// The group part of GetClientContentData without the contacts;
        /// PerformMyUpdateClientContentAction compares two of these to decide whether to store a
        /// group change event.
        /// </summary>
        private ClientContentGroupData GetClientContentGroupData()
        {
            ErrorInfo errorReadClientXML = null;

            List<ContactGroupCluster> contactGroupClusters = new List<ContactGroupCluster>();
            List<ContactGroup> contactGroups = new List<ContactGroup>();
            List<ContactGroupList> contactGroupLists = GetGroupList(out errorReadClientXML);
            // A failed read gives no group lists, and the data then has no groups.
            if (contactGroupLists != null)
            {
                foreach (ContactGroupList groupList in contactGroupLists)
                {
                    ContactGroupCluster contactGroupCluster = new ContactGroupCluster(groupList.ID, groupList.Name);
                    contactGroupClusters.Add(contactGroupCluster);
                    List<ContactGroup> groups = GetGroups(groupList, out errorReadClientXML);
                    foreach (ContactGroup group in groups)
                    {
                        contactGroups.Add((ContactGroup) group.Clone());
                    }
                }
            }
            ClientContentGroupData contentGroupData = new ClientContentGroupData(contactGroupClusters, contactGroups);
            return contentGroupData;
        }

        /// <summary>
        /// The delegate is copied to a local first, so a handler removed on another thread between
        /// the null check and the call cannot cause a NullReferenceException.
        /// </summary>
        private void OnUpdateClientContent(MyUpdateClientContentArgument e)
        {
            UpdateClientContentEvent local = UpdateClientContent;
            if (local != null)
            {
                local(this, e);
            }
        }
        #endregion

        #region GetXmlContent
        /// <summary>
        /// Returns the in-memory document and fetches it only while m_reloadXML is set. A
        /// successful fetch repairs the document, clears the flag and rebuilds the contact and
        /// group-list dictionaries. A failed fetch leaves m_XmlContent null, because
        /// GetClientXMLContent assigns its out argument null first, and the flag stays set so the
        /// next call retries. Without a fetch the error is null.
        /// </summary>
        private XDocument GetXmlContent(out ErrorInfo errorReadClientXML)
        {
            lock (m_asnXMLGetSetObject)
            {
                errorReadClientXML = null;
                if (m_reloadXML && GetClientXMLContent(out m_XmlContent, out errorReadClientXML))
                {
                    CheckXmlData(ref m_XmlContent);
                    m_reloadXML = false;
                    FillDatastructure(m_XmlContent);
                }
            }
            return m_XmlContent;
        } 
        #endregion

        /// <summary>
        /// Cache keys are lower-cased and compared ignoring case, so the store id matches as given.
        /// </summary>
        internal byte[] GetImageData(string sStoreId)
        {
            // Returns the bytes stored under the "jpegPhoto" optional parameter of a cached
            // favorite. It returns null when the id is not cached or the favorite has no optional
            // parameters. Unlike GetFavorite it does not call Init, so before the first build it
            // finds nothing.
            lock(((ICollection)m_CachedFavorites).SyncRoot)
            {
                if (m_CachedFavorites.ContainsKey(sStoreId))
                {
                    var contact = m_CachedFavorites[sStoreId];
                    if (contact != null && contact.optionalParams != null)
                    {
                        return contact.optionalParams.GetByteArrayParam("jpegPhoto");    
                    }               
                }
            }
            return null;
        }
        #region ModifyContact

        /// <summary>
        /// Replaces a contact's element with new XML built from the given contact and sends the
        /// document. Returns false only when the load fails; if no matching element exists, nothing
        /// is written and the result is true. The outer ModifyContact calls this while holding
        /// m_asnXMLGetSetObject, which works because the lock is re-entrant.
        /// </summary>
        internal bool ModifyContact(NetDatabaseContact contact, out ErrorInfo error4User)
        {
            bool bResult = false;
            lock (m_asnXMLGetSetObject)
            {
                error4User = null;
                var xmlContentDoc = GetXmlContent(out error4User);
                if (error4User != null)
                    return false;
                var xmlContact = GetContactElement(xmlContentDoc, contact);
                if (xmlContact != null)
                {
                    // Requires an id attribute on the element found; without one, Value throws.
                    // The id is passed by ref to contact.GetXmlContent, so the replacement can
                    // carry the same store id that group items point at.
                    string storeID = xmlContact.Attribute("id").Value;
                    xmlContact.Remove();
                    // SingleOrDefault throws when the document holds more than one contactdata
                    // element below contactlist.
                    var contentNode = xmlContentDoc.Descendants("content").Descendants("contactlist").Descendants("contactdata").Select(xmlcontact => xmlcontact).SingleOrDefault(); //root
                    if (contentNode != null)
                    {
                        contentNode.Add(contact.GetXmlContent(ref storeID));
                        bResult = true;
                    }
                }
                return SetClientXmlContent(bResult, out error4User);
            }
        } 
        #endregion

        #region ModifyGroup

        /// <summary>
        /// Copies editability, name, sort order and autorefresh from contactGroup onto the group
        /// element with the same id in the given list, and sets expanded to "1" each time. A
        /// missing document returns false; a group that is not found returns true with nothing
        /// sent.
        /// </summary>
        internal bool ModifyGroup(ContactGroupList contactGroupList, ContactGroup contactGroup, out ErrorInfo error4User)
        {
            bool bResult = false;
            lock (m_asnXMLGetSetObject)
            {
                error4User = null;
                var xmlContentDoc = GetXmlContent(out error4User);
                if (xmlContentDoc == null)
                    return false;
                var group = GetGroupElement(xmlContentDoc, contactGroupList.ID, contactGroup.GroupId);
                if (group != null)
                {
                    group.SetAttributeValue("iseditable", contactGroup.IsEditable ? "1" : "0");
                    group.SetAttributeValue("name", contactGroup.GroupName);
                    group.SetAttributeValue("orderby", contactGroup.OrderBy);
                    group.SetAttributeValue("autorefresh", contactGroup.Autorefresh ? "1" : "0");
                    group.SetAttributeValue("expanded", "1");
                    bResult = true;
                }
                return SetClientXmlContent(bResult, out error4User);
            }
        } 
        #endregion

        #region RemoveGroup
        /// <summary>
        /// Removes the group element from the given list, then every contact that no group still
        /// references, and sends the document. A group that is not found returns true with nothing
        /// sent.
        /// </summary>
        internal bool RemoveGroup(ContactGroupList groupList, ContactGroup contactGroup, out ErrorInfo error4User)
        {
            bool bResult = false;
            lock (m_asnXMLGetSetObject)
            {
                error4User = null;
                var xmlContentDoc = GetXmlContent(out error4User);
                if (xmlContentDoc == null)
                    return false;
                var group = GetGroupElement(xmlContentDoc, groupList.ID, contactGroup.GroupId);
                
                if (group != null)
                {
                    group.Remove();
                    // Runs after the removal, so contacts that were only in this group no longer
                    // have an item pointing at them and are dropped from contactdata.
                    RemoveContactsWithoutGroup(xmlContentDoc);
                    bResult = true;
                }
                return SetClientXmlContent(bResult, out error4User);
            }
        } 
        #endregion

        #region AddGroup

        /// <summary>
        /// Adds a group to a list under a numeric id. A given GroupId is parsed from its fourth
        /// character on and rejected when any group in any list already uses that number. Without
        /// one, the new number is the highest existing number plus one. The number goes to
        /// contactGroup.GetXmlContent, which builds the element.
        /// </summary>
        internal bool AddGroup(ContactGroupList groupList, ref ContactGroup contactGroup, out ErrorInfo error4User)
        {
            bool bResult = false;
            int iMaxGroupID = 0;
            int iGroupID = 0;
            bool bGroupIDGiven = false;
            lock (m_asnXMLGetSetObject)
            {
                error4User = null;
                var xmlContentDoc = GetXmlContent(out error4User);
                if (xmlContentDoc == null)
                    return false;

                var contactGroups = xmlContentDoc.Descendants("content").Descendants("grouplist").Descendants("group").Select(favoritGroup => favoritGroup);
                if (!string.IsNullOrEmpty(contactGroup.GroupId))
                {
                    // Substring(3) needs a GroupId of at least three characters or it throws
                    // ArgumentOutOfRangeException; for "g:G785" it gives "785". A remainder that
                    // does not parse counts as no id given.
                    string sGroupIdNum = contactGroup.GroupId.Substring(3); //get [Num]
                    if (Int32.TryParse(sGroupIdNum, out iGroupID))
                    {
                        bGroupIDGiven = true;
                    }
                }
                foreach (XElement xmlGroup in contactGroups)
                {
                    // Scans the groups of all lists, not only the target list, so numbers stay
                    // unique across the whole document.
                    if (xmlGroup.Attribute("id") != null && !string.IsNullOrEmpty(xmlGroup.Attribute("id").Value))
                    {
                        string sId = xmlGroup.Attribute("id").Value; //g:G[Num]
                        string sIdNum = sId.Substring(3); //get [Num]
                        int iCurrId = 0;
                        if (Int32.TryParse(sIdNum, out iCurrId))
                        {
                            if (iCurrId > iMaxGroupID)
                            {
                                iMaxGroupID = iCurrId;
                            }
                        }
                        //Falls die übergebene ID bereits verwendet wurde, Fehler auslösen
                        if (bGroupIDGiven && iGroupID == iCurrId)
                        {
                            string sErrMesg = string.Format("Group {0}/{1} ({2}) already exists (same ID).", contactGroup.GroupClusterId, contactGroup.GroupId, contactGroup.GroupName);
                            error4User = new ErrorInfo(-11L, -2409L, sErrMesg);
                            m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                            return false;
                        }
                    }
                }
                //set maxid
                if (bGroupIDGiven)
                {
                    // A given number is used as is. Otherwise, with groups g:G780 and g:G781
                    // present, iMaxGroupID ends at 781 and the new group gets 782; a document
                    // without numbered groups gives 1.
                    iMaxGroupID = iGroupID;
                }
                else
                {
                    iMaxGroupID = iMaxGroupID + 1;
                }

                // Reads the id attribute of every grouplist, so a grouplist without one throws
                // here, and SingleOrDefault throws when two lists share the id. A list that is not
                // found returns true with nothing sent.
                var contentNode = xmlContentDoc.Descendants("content").Descendants("grouplist").Where(xmlgroup => xmlgroup.Attribute("id").Value == groupList.ID).SingleOrDefault();
                if (contentNode != null)
                {
                    contentNode.Add(contactGroup.GetXmlContent(iMaxGroupID, groupList.ID));
                    bResult = true;
                }
                return SetClientXmlContent(bResult, out error4User);
            }
        } 
        #endregion

        #region AddContact

        /// <summary>
        /// Adds a contact to a favorite group and returns it. It rejects a non-editable group and
        /// contacts lacking any of four identifying fields, and answers "already present" from the
        /// cache when the contact is in that group. Otherwise it replaces or adds the contact
        /// element, adds an item for it to the group and sends the document. The returned object is
        /// built from the input, not read back from the reloaded cache.
        /// </summary>
        internal ClientContentContact AddContact(NetDatabaseContact contact, ContactGroup contactGroup, out ErrorInfo error4User)
        {
            bool bResult = false;
            string sStoreID = "";
            if (contactGroup != null && !contactGroup.IsEditable)
            {
                string sErrMesg = string.Format("Die Gruppe {0}/{1} ({2}) darf nicht verändert werden.",
                                                contactGroup.GroupClusterId,
                                                contactGroup.GroupId,
                                                contactGroup.GroupName);
                error4User = new ErrorInfo(-11L, -2407L, sErrMesg);
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(error4User.GetError4Log());
                }
                return null;
            }
            // All four fields are required before any lookup; a missing one returns null with
            // error -2401 and nothing changed.
            if (string.IsNullOrEmpty(contact.sDisplayName) ||
                string.IsNullOrEmpty(contact.sEntryIDDB) ||
                string.IsNullOrEmpty(contact.sEntryID) ||
                string.IsNullOrEmpty(contact.sEntryIDStore))
            {
                error4User = new ErrorInfo(-6L, -2401L, "Die Properties: sDisplayName,sEntryIDDB,sEntryID und sEntryIDStore sind Pflichtfelder!");
                return null;
            }
            // The id from CreateContactId is used as the favorite-cache key and is matched without
            // regard to case.
            string idPropertySet = contact.CreateContactId();

            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
            {
                if (this.m_CachedFavorites.ContainsKey(idPropertySet))
                {
                    var favContact = this.m_CachedFavorites[idPropertySet];
                    // Membership is decided by ContactGroup's own equality on the cached
                    // favorite's group list.
                    if (favContact.groupIDs.Contains(contactGroup))
                    {
                        error4User = new ErrorInfo(-11L, -2406L, "User bereits vorhanden");
                        if (m_Log.IsDebugEnabled)
                        {
                            m_Log.Debug(error4User.GetError4Log());
                        }
                        // This path returns a clone of the cached favorite together with a
                        // non-null error4User, so callers must check both.
                        return (ClientContentContact)m_CachedFavorites[idPropertySet].Clone();
                    }
                }
            }
            
            
            // The edit runs under m_asnXMLGetSetObject, like the other edits, so a refresh
            // cannot replace or clear the document between the read and the write.
            lock (m_asnXMLGetSetObject)
            {
                bool groupIdIsUsed = true;

                error4User = null;
                XDocument xmlContentDoc = GetXmlContent(out error4User);

                if (error4User != null)
                {
                    return null;
                }
                //check contact with same entryid exist
                var contactElement = GetContactElement(xmlContentDoc, contact);
                // An element found by entry ids or SIP address is replaced, and its id is kept so
                // the group items that point at it stay valid.
                if (contactElement != null)
                {
                    var attr = contactElement.Attribute("id");
                    if (attr != null)
                    {
                        sStoreID = attr.Value;
                    }
                    contactElement.Remove(); //delete old contact ...we are change the contact
                }

                // Needs the same single contactdata element as ModifyContact; without one the
                // contact element is not added, but the group step still runs.
                var contentNode = xmlContentDoc.Descendants("content").Descendants("contactlist").Descendants("contactdata").Select(xmlcontact => xmlcontact).SingleOrDefault(); //root
                if (contentNode != null)
                {
                    contentNode.Add(contact.GetXmlContent(ref sStoreID));
                    bResult = true;
                }

                if (groupIdIsUsed)
                {
                    // GetXmlContent has already cleared m_reloadXML, so this searches the same
                    // edited document. The call also replaces error4User with the load result,
                    // which is null here.
                    var group = GetItemInGroup(contactGroup.GroupClusterId, contactGroup.GroupId, sStoreID, out error4User);
                    if (group == null)
                    {
                        var groups = xmlContentDoc.Descendants("content").Descendants("grouplist").Descendants("group").Select(
                                favoritGroup => new { favoritGroup, attribute = favoritGroup.Attribute("id") });
                        // Takes the first group with that id in any list, not only in the cluster
                        // named by GroupClusterId.
                        var groupElement = groups.Where(a => a.attribute != null && a.attribute.Value == contactGroup.GroupId).Select(a => a.favoritGroup).FirstOrDefault();
                        if (groupElement != null)
                        {
                            //search for group and add user
                            var favorite = new XElement("item");
                            favorite.SetAttributeValue("id", sStoreID);
                            groupElement.Add(favorite);
                            bResult = true; //store update for groupID
                        }
                        else
                        {
                            error4User = new ErrorInfo(-11L, -2408L, "Die Gruppe konnte nicht gefunden werden!");
                            if (m_Log.IsDebugEnabled)
                            {
                                m_Log.Debug(error4User.GetError4Log());
                            }
                            return null;
                        }
                    }
                    else
                    {
                        // The contact already has an item in this group. Nothing is sent, and the
                        // cached favorite for the store id is returned when present, together with
                        // the -2406 error.
                        error4User = new ErrorInfo(-11L, -2406L, "User bereits vorhanden");
                        if (m_Log.IsDebugEnabled)
                        {
                            m_Log.Debug(error4User.GetError4Log());
                        }
                        lock (((ICollection)this.m_CachedFavorites).SyncRoot)
                        {
                            if (this.m_CachedFavorites.ContainsKey(sStoreID))
                            {
                                return ((ClientContentContact)this.m_CachedFavorites[sStoreID].Clone());
                            }
                        }
                        return null;
                    }
                }

                // A successful send runs PerformMyUpdateClientContentAction before it returns, so
                // the cache lookup below sees the rebuilt favorites.
                if (SetClientXmlContent(bResult, out error4User))
                {
                    ClientContentContact cachedContact = null;
                    lock (((ICollection)this.m_CachedFavorites).SyncRoot)
                    {
                        if (this.m_CachedFavorites.ContainsKey(sStoreID))
                        {
                            cachedContact = (ClientContentContact)this.m_CachedFavorites[sStoreID].Clone();
                        }
                    }

                    // The result carries the cached favorite's groups when the store id is cached,
                    // and otherwise only the target group.
                    var quickResult = new ClientContentContact(sStoreID, (NetDatabaseContact)contact.Clone());
                    if (cachedContact != null)
                    {
                        quickResult.groupIDs.AddRange(cachedContact.groupIDs);
                    }
                    else
                    {
                        quickResult.groupIDs.Add(contactGroup);
                    }
                    return quickResult;
                }
            }

            return null;
        }
        #endregion

        #region AddContacts

        /// <summary>
        /// Batch form of AddContact with one load and one send. A first pass validates every
        /// contact and collects those already in the group: any invalid contact returns null before
        /// a change, and already-present ones are returned alone with error -2406 and no send. A
        /// second pass replaces or adds each element and its group item, and a third builds the
        /// results using storeIDs.
        /// </summary>
        internal List<ClientContentContact> AddContacts(List<NetDatabaseContact> contactList, ContactGroup contactGroup, out ErrorInfo error4User)
        {
            bool bResult = false;
            string sStoreID = "";
            List<string> storeIDs = new List<string>();
            error4User = null;
            List<ClientContentContact> result = new List<ClientContentContact>();
            if (contactGroup != null && !contactGroup.IsEditable)
            {
                string sErrMesg = string.Format("Die Gruppe {0}/{1} ({2}) darf nicht verändert werden.",
                                                contactGroup.GroupClusterId,
                                                contactGroup.GroupId,
                                                contactGroup.GroupName);
                error4User = new ErrorInfo(-11L, -2407L, sErrMesg);
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug(error4User.GetError4Log());
                }
                return null;
            }

            lock (m_asnXMLGetSetObject)
            {
                bool groupIdIsUsed = true;

                // Like AddContact, this runs under the m_asnXMLGetSetObject lock, here for the whole batch.
                XDocument xmlContentDoc = GetXmlContent(out error4User);

                if (error4User != null)
                {
                    return null;
                }

                foreach (NetDatabaseContact contact in contactList)
                {
                    if (string.IsNullOrEmpty(contact.sDisplayName) ||
                        string.IsNullOrEmpty(contact.sEntryIDDB) ||
                        string.IsNullOrEmpty(contact.sEntryID) ||
                        string.IsNullOrEmpty(contact.sEntryIDStore))
                    {
                        error4User = new ErrorInfo(-6L, -2401L, "Die Properties: sDisplayName,sEntryIDDB,sEntryID und sEntryIDStore sind Pflichtfelder!");
                        return null;
                    }
                    string idPropertySet = contact.CreateContactId();

                    lock (((ICollection)this.m_CachedFavorites).SyncRoot)
                    {
                        if (this.m_CachedFavorites.ContainsKey(idPropertySet))
                        {
                            var favContact = this.m_CachedFavorites[idPropertySet];
                            if (favContact.groupIDs.Contains(contactGroup))
                            {
                                error4User = new ErrorInfo(-11L, -2406L, "User bereits vorhanden");
                                if (m_Log.IsDebugEnabled)
                                {
                                    m_Log.Debug(error4User.GetError4Log());
                                }                                            
                                // Recorded but not yet fatal; the loop continues, so every
                                // already-present contact is reported together.
                                result.Add((ClientContentContact)m_CachedFavorites[idPropertySet].Clone());
                            }
                        }
                    }
                }
                
                if (error4User != null)
                {
                    // Here result holds only the already-present contacts, and none of the list is
                    // written.
                    return result;
                }

                foreach (NetDatabaseContact contact in contactList)
                {
                    // Each contact starts without a store id, so a new contact after an existing
                    // one gets an id of its own from GetXmlContent, which receives it by ref.
                    sStoreID = "";
                    //check contact with same entryid exist
                    var contactElement = GetContactElement(xmlContentDoc, contact);
                    if (contactElement != null)
                    {
                        var attr = contactElement.Attribute("id");
                        if (attr != null)
                        {
                            sStoreID = attr.Value;
                        }
                        contactElement.Remove(); //delete old contact ...we are change the contact
                    }

                    var contentNode = xmlContentDoc.Descendants("content").Descendants("contactlist").Descendants("contactdata").Select(xmlcontact => xmlcontact).SingleOrDefault(); //root
                    if (contentNode != null)
                    {
                        contentNode.Add(contact.GetXmlContent(ref sStoreID));
                        bResult = true;
                    }
                    // storeIDs runs parallel to contactList, one entry per contact in order, which
                    // the third pass relies on when it reads the ids back by index.
                    storeIDs.Add(sStoreID);

                    if (groupIdIsUsed)
                    {
                        // Each call reassigns error4User with the load result, which is null when
                        // no fetch is needed.
                        var group = GetItemInGroup(contactGroup.GroupClusterId, contactGroup.GroupId, sStoreID, out error4User);
                        if (group == null)
                        {
                            var groups = xmlContentDoc.Descendants("content").Descendants("grouplist").Descendants("group").Select(
                                    favoritGroup => new { favoritGroup, attribute = favoritGroup.Attribute("id") });
                            var groupElement = groups.Where(a => a.attribute != null && a.attribute.Value == contactGroup.GroupId).Select(a => a.favoritGroup).FirstOrDefault();
                            if (groupElement != null)
                            {
                                //search for group and add user
                                var favorite = new XElement("item");
                                favorite.SetAttributeValue("id", sStoreID);
                                groupElement.Add(favorite);
                                bResult = true; //store update for groupID
                            }
                            else
                            {
                                error4User = new ErrorInfo(-11L, -2408L, "Die Gruppe konnte nicht gefunden werden!");
                                if (m_Log.IsDebugEnabled)
                                {
                                    m_Log.Debug(error4User.GetError4Log());
                                }
                                return null;
                            }
                        }
                        else
                        {
                            // Unlike in AddContact this does not return: the already-present
                            // favorite is added to result and the loop goes on with the next
                            // contact.
                            error4User = new ErrorInfo(-11L, -2406L, "User bereits vorhanden");
                            if (m_Log.IsDebugEnabled)
                            {
                                m_Log.Debug(error4User.GetError4Log());
                            }
                            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
                            {
                                if (this.m_CachedFavorites.ContainsKey(sStoreID))
                                {
                                    result.Add((ClientContentContact)m_CachedFavorites[sStoreID].Clone());
                                }
                            }
                        }
                    }
                }

                if (error4User != null)
                {
                    return result;
                }
                // One send for the whole batch, followed by one refresh.
                if (SetClientXmlContent(bResult, out error4User))
                {
                    int iContact = 0;
                    foreach (NetDatabaseContact contact in contactList)
                    {
                        // Each returned entry uses the store id written for its own contact and
                        // the cached groups of that contact.
                        sStoreID = storeIDs[iContact++];
                        ClientContentContact cachedContact = null;
                        lock (((ICollection)this.m_CachedFavorites).SyncRoot)
                        {
                            if (this.m_CachedFavorites.ContainsKey(sStoreID))
                            {
                                cachedContact = (ClientContentContact)this.m_CachedFavorites[sStoreID].Clone();
                            }
                        }
                        var quickResult = new ClientContentContact(sStoreID, (NetDatabaseContact)contact.Clone());
                        if (cachedContact != null)
                        {
                            quickResult.groupIDs.AddRange(cachedContact.groupIDs);
                        }
                        else
                        {
                            quickResult.groupIDs.Add(contactGroup);
                        }
                        // These entries follow contactList order and come after any entries the
                        // loop above already added to result.
                        result.Add((ClientContentContact)quickResult.Clone());
                    }
                    return result;
                }
            }
            return null;
        }
        #endregion

        #region ModifyContact
        /// <summary>
        /// Updates a contact and makes sure it is in the given group. It loads the document and
        /// validates the four required fields. It then replaces the existing element through the
        /// bool ModifyContact, which already sends and refreshes, adds an item to the group and
        /// sends again. The result carries the store id and a clone of the input but no group ids.
        /// </summary>
        internal ClientContentContact ModifyContact(NetDatabaseContact contact, ContactGroup contactGroup, out ErrorInfo error4User)
        {
            bool bResult = false;
            string storeID = "";

            lock (m_asnXMLGetSetObject)
            {
                bool bModifyResult = true;
                error4User = null;
                var xmlContentDoc = GetXmlContent(out error4User);

                // The load is checked before the fields, unlike in AddContact, so a load error is
                // reported ahead of a validation error.
                if (error4User != null)
                {
                    return null;
                }
                if (string.IsNullOrEmpty(contact.sDisplayName) ||
                    string.IsNullOrEmpty(contact.sEntryIDDB) ||
                    string.IsNullOrEmpty(contact.sEntryID) ||
                    string.IsNullOrEmpty(contact.sEntryIDStore))
                {
                    error4User = new ErrorInfo(-6L, -2401L, "Die Properies: sDisplayName,sEntryIDDB,sEntryID und sEntryIDStore sind Pflichtfelder!");
                    return null;
                }
                //modify
                var xmlContact = GetContactElement(xmlContentDoc, contact);
                if (xmlContact != null)
                {
                    storeID = xmlContact.Attribute("id").Value;
                    // The inner ModifyContact already writes to the server and runs the refresh.
                    // The refresh reloads m_XmlContent, so the group item below goes into the
                    // reloaded document, the one SetClientXmlContent sends.
                    bModifyResult = ModifyContact(contact, out error4User);
                    // bResult is set even though the inner call has already sent, so the final
                    // SetClientXmlContent sends again and runs a second refresh.
                    bResult = true;
                }

                // Skipped when the inner ModifyContact failed; otherwise the item is added only
                // when the group does not already hold this store id.
                if (bModifyResult && GetItemInGroup(contactGroup.GroupClusterId, contactGroup.GroupId, storeID, out error4User) == null)
                {
                    // Every group must carry an id attribute here or Value throws, and
                    // SingleOrDefault throws when groups in different lists share the id.
                    var groupElement = m_XmlContent.Descendants("content").Descendants("grouplist").Descendants("group")
                        .Where(favoritGroup => favoritGroup.Attribute("id").Value == contactGroup.GroupId).SingleOrDefault();
                    if (groupElement != null)
                    {
                        //search for group and add user
                        var favorite = new XElement("item");
                        favorite.SetAttributeValue("id", storeID);
                        groupElement.Add(favorite);
                        bResult = true; //store update for groupID
                    }
                    else
                    {
                        error4User = new ErrorInfo(-11L, -2402L, "Die Gruppe konnte nicht gefunden werden!");
                        if (m_Log.IsDebugEnabled)
                        {
                            m_Log.Debug(error4User.GetError4Log());
                        }
                        return null;
                    }
                }

                if (SetClientXmlContent(bResult, out error4User))
                {
                    var quickResult = new ClientContentContact(storeID, (NetDatabaseContact)contact.Clone());
                    return quickResult;
                }
            }

            return null;
        } 
        #endregion

        #region RemoveContact

        /// <summary>
        /// Removes one contact from the given groups, or from all groups when contactGroups is
        /// null.
        /// </summary>
        internal bool RemoveContact(ClientContentContact contact, List<ContactGroup> contactGroups, out ErrorInfo error4User)
        {
            error4User = null;
            List<ClientContentContact> contacts = new List<ClientContentContact>() {contact};
            return RemoveContacts(contacts, contactGroups, out error4User);
        }
        /// <summary>
        /// Removes one contact from a single group by wrapping both in one-element lists.
        /// </summary>
        internal bool RemoveContact(ClientContentContact contact, ContactGroup contactGroup, out ErrorInfo error4User)
        {
            error4User = null;
            List<ClientContentContact> contacts = new List<ClientContentContact>() { contact };
            List<ContactGroup> contactGroups = new List<ContactGroup>() { contactGroup };
            return RemoveContacts(contacts, contactGroups, out error4User);
        }

        /// <param name="contactGroups">
        /// Wenn die Angabe der Groups nicht null ist, wird der Kontakt nur in der angegebenen Gruppe entfernt,
        /// d.h. er bleibt evtl. aktivem Favoriten bestehen. Dies ist notwendig, wenn die Favoriten aus verschiedenen
        /// Systemen (Directory, GroupUser, etc.) geupdated werden sollen.
        /// </param>
        internal bool RemoveContacts(List<ClientContentContact> contacts, List<ContactGroup> contactGroups, out ErrorInfo error4User)
        {
            // For each contact it finds the element by entry ids or SIP address and removes the
            // contact's item from every editable group with a listed id. It then removes the
            // element itself once no group references it. A contact that is not found stops with
            // false and error -2404 before anything is sent; otherwise one send covers all
            // contacts.
            bool bResult = false;
            lock (m_asnXMLGetSetObject)
            {
                var xmlContentDoc = GetXmlContent(out error4User);
                if (error4User != null)
                    return false;
                // Without given groups the contact is removed from all groups.
                if (contactGroups == null)
                {
                    // GetGroups collects the groups of every list, so the contact leaves every
                    // editable group.
                    contactGroups = GetGroups(out error4User);
                }
                
                foreach (ClientContentContact contact in contacts)
                {
                    var contactElement = GetContactElement(xmlContentDoc, contact.remoteContact);
                    if (contactElement == null)
                    {
                        error4User = new ErrorInfo(-11L, -2404L, "Der Favorit konnte nicht gefunden werden!");
                        return false;
                    }
                    var storeId = contactElement.Attribute("id");
                    if (storeId != null)
                    {
                        // Groups are matched by id in every list. A group whose iseditable is
                        // present and not "1", for example iseditable="0", is left alone; a group
                        // without the attribute counts as editable.
                        foreach (ContactGroup groupId in contactGroups)
                        {
                            var groupElements = new List<XElement>();
                            foreach (var xmlgroup in xmlContentDoc.Descendants("content").Descendants("grouplist").Descendants("group"))                           
                            {
                                var favoritGroupListID = xmlgroup.Attribute("id");
                                if (favoritGroupListID != null && favoritGroupListID.Value == groupId.GroupId)
                                {
                                    bool bAdd = true;
                                    var iseditableAttr = xmlgroup.Attribute("iseditable");
                                    if (iseditableAttr != null)
                                    {
                                        if (iseditableAttr.Value != "1")
                                        {
                                            bAdd = false;
                                        }
                                    }
                                    if (bAdd)
                                    {
                                        groupElements.Add(xmlgroup);
                                    }
                                }
                            }

                            // Gives, for each matching group, the list of its items whose id
                            // equals the contact's store id; these items are removed below.
                            var query =
                                groupElements
                                .Select(groupElement =>
                                        groupElement.Descendants("item").Select(
                                            itemElement => new { itemElement, xItemAttribute = itemElement.Attribute("id") }).Where(
                                                a => a.xItemAttribute != null && a.xItemAttribute.Value == storeId.Value).Select(a => a.itemElement).ToList());
                            foreach (var xmlItems in query.Where(xmlItem => xmlItem != null))
                            {
                                foreach (XElement item in xmlItems)
                                {
                                    item.Remove();
                                    bResult = true;
                                }
                            }
                        }

                        // Read again after the removals; GetGroups works on the same in-memory
                        // document, so it sees them.
                        List<ContactGroup> groups = GetGroups(out error4User);
                        //remove contact if not included in any group
                        bool bUsed = false;
                        foreach (ContactGroup group in groups)
                        {
                            var res = GetItemInGroup(group.GroupClusterId, group.GroupId, storeId.Value, out error4User);
                            if (res != null)
                            {
                                bUsed = true;
                                break;
                            }
                        }
                        // A contact still referenced by any group, including a non-editable group
                        // it could not be removed from, keeps its element.
                        if (!bUsed)
                        {
                            contactElement.Remove();
                            bResult = true;
                        }
                    }
                }
                return SetClientXmlContent(bResult, out error4User);
            }
        } 
        #endregion

        #region GetXmlRootAttributeValue
        /// <summary>
        /// Returns the first attribute of a content element whose name matches ignoring case, so
        /// "Revision" matches "revision". It returns string.Empty for a null document or no match.
        /// With several content elements, their attributes are searched in document order.
        /// </summary>
        private string GetXmlRootAttributeValue(XDocument xmlContentDoc, string sAttributeName)
        {
            string result = string.Empty;
            if (xmlContentDoc == null)
            {
                return result;
            }
            List<XAttribute> attributes = xmlContentDoc.Descendants("content").Attributes().ToList();
            foreach (XAttribute attribute in attributes)
            {
                if (attribute.Name.LocalName.Equals(sAttributeName, StringComparison.InvariantCultureIgnoreCase))
                {
                    result = attribute.Value;
                    break;
                }
            }
            return result;
        }
        #endregion

        #region GetItemInGroup
        /// <summary>
        /// Finds the item element with id contactId inside group groupId. A non-empty groupListId
        /// narrows the search to that list; an empty id, or one no list matches, searches groups
        /// with that id in all lists. Each group contributes at most one item, and the result is
        /// the value for the first matching group, or null.
        /// </summary>
        private XElement GetItemInGroup(string groupListId, string groupId, string contactId, out ErrorInfo error)
        {
            XDocument xmlContentDoc = GetXmlContent(out error);
            if (error != null)
            {
                return null;
            }
            XElement groupList = null;
            if (!string.IsNullOrEmpty(groupListId))
            {
                var favoritGroupLists = xmlContentDoc.Descendants("content").Descendants("grouplist")
                    .Select(favoritGroup => new { favoritGroup, attribute = favoritGroup.Attribute("id") });
                // SingleOrDefault throws when two grouplist elements carry the same id.
                groupList =
                    favoritGroupLists.Where(
                        a => a.attribute != null && a.attribute.Value == groupListId).Select(a => a.favoritGroup).SingleOrDefault();
            }
            List<XElement> groupElements;
            if (groupList != null)
            {
                var groupElemets = groupList.Descendants("group").Select(
                            favoritGroup => new { favoritGroup, attribute = favoritGroup.Attribute("id") });
                groupElements =
                    groupElemets.Where(
                        a => a.attribute != null && a.attribute.Value == groupId).Select(a => a.favoritGroup).ToList();
            }
            else
            {
                var groups = xmlContentDoc.Descendants("content").Descendants("grouplist").Descendants("group").Select(
                            favoritGroup => new { favoritGroup, attribute = favoritGroup.Attribute("id") });
                groupElements =
                    groups.Where(
                        a => a.attribute != null && a.attribute.Value == groupId).Select(a => a.favoritGroup).ToList();
            }
            // The inner SingleOrDefault throws when one group holds two items with the same id.
            var query = groupElements
                .Select(groupElement => groupElement.Descendants("item")
                                            .Select(itemElement => 
                                                                new
                                                                {
                                                                    itemElement, 
                                                                    xItemAttribute = itemElement.Attribute("id")
                                                                })
                                                .Where(a => a.xItemAttribute != null && a.xItemAttribute.Value == contactId)
                                                .Select(a => a.itemElement)
                                                .SingleOrDefault());

            var result = query.FirstOrDefault();
            return result;
        }
        #endregion

        #region GetGroups

        /// <summary>
        /// Lists the groups of every group list, each tagged with its list's ID. Returns null on a
        /// load error and an empty list when there are no groups.
        /// </summary>
        internal List<ContactGroup> GetGroups(out ErrorInfo error4User)
        {
            if (!bInitDone) Init();

            List<ContactGroup> lResult = new List<ContactGroup>();
            error4User = null;
            XDocument xmlContentDoc = GetXmlContent(out error4User);
            if (error4User != null)
            {
                return null;
            }
            List<ContactGroupList> contactGroupLists = GetGroupList(out error4User);
            if (error4User != null)
            {
                return null;
            }

            if (contactGroupLists == null)
            {
                return null;
            }
            foreach (ContactGroupList groupList in contactGroupLists)
            {
                var contactgroups = GetGroupListElements(xmlContentDoc, groupList.ID);
                if (contactgroups != null)
                {
                    foreach (var xmlLocGroup in contactgroups)
                    {
                        lResult.Add(new ContactGroup(xmlLocGroup, groupList.ID, false));
                    }
                }
            }
            return lResult;
        }
        /// <summary>
        /// Groups of one list only; null on a load error or when no grouplist in the document has
        /// that ID.
        /// </summary>
        internal List<ContactGroup> GetGroups(ContactGroupList groupList, out ErrorInfo error4User)
        {
            if (!bInitDone) Init();

            List<ContactGroup> lResult = new List<ContactGroup>();
            error4User = null;
            XDocument xmlContentDoc = GetXmlContent(out error4User);
            if (error4User != null)
            {
                return null;
            }

            var contactgroups = GetGroupListElements(xmlContentDoc, groupList.ID);
            if (contactgroups == null)
            {
                return null;
            }
            foreach (var xmlgroup in contactgroups)
            {
                lResult.Add(new ContactGroup(xmlgroup, groupList.ID, false));
            }
            return lResult;

        }
        #endregion

        #region GetGroupList
        /// <summary>
        /// Wraps every grouplist element below content in a ContactGroupList with both flags false,
        /// where FillGrouplistData passes true. Returns null on a load error and an empty list when
        /// there are none.
        /// </summary>
        internal List<ContactGroupList> GetGroupList(out ErrorInfo error4User)
        {
            if (!bInitDone) Init();

            List<ContactGroupList> lResult = new List<ContactGroupList>();

            XDocument xmlContentDoc = GetXmlContent(out error4User);
            if (error4User != null)
            {
                return null;
            }

            var contactGroupLists = xmlContentDoc.Descendants("content").Descendants("grouplist").Select(favoritGroupList => favoritGroupList);
            foreach (XElement groupList in contactGroupLists)
            {
                lResult.Add(new ContactGroupList(groupList, false, false));
            }
            return lResult;
        }
        #endregion

        /// <summary>
        /// Refreshes a cached ETag search result with current contact objects. For each cached
        /// favorite with a non-empty contact id, a matching contact from contacts becomes a new
        /// entry that takes over the cached rights, store id, feature set and groups; a favorite
        /// without a match is kept as a clone. The updated result is stored again under the same
        /// ETag. Returns null when nothing is cached or no entry remains.
        /// </summary>
        internal List<ClientContentContact> SyncFavortiesSearchResultWithContact(Guid userGuid, ClientContactsFindExtendedOptions netDatabaseFindOptions, List<Contact> contacts, out ErrorInfo error4User)
        {
             if (!bInitDone) Init();

            List<ClientContentContact> result = new List<ClientContentContact>();
            error4User = null;
            Guid eTag = netDatabaseFindOptions.eTag;
            FavoritCacheResult cachedResult = (FavoritCacheResult) m_cacheManager.GetCacheResultDatas(userGuid, eTag);
            if (cachedResult != null)
            {
                for (int i = 0; i < cachedResult.Contacts.Count; i++)
                {
                    string sSip = cachedResult.Contacts[i].sContactId;
                    // Entries with an empty contact id are dropped from the refreshed result.
                    if (sSip != "")
                    {
                        Contact abpContact = contacts.FirstOrDefault(f => f.sContactId == sSip);
                        if (abpContact != null)
                        {
                            // eigene rechte setzen
                            abpContact.lStaticRights = cachedResult.Contacts[i].lStaticRights;
                            ClientContentContact contact = new ClientContentContact(abpContact);
                            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
                            {
                                if (this.m_CachedFavorites.ContainsKey(sSip))
                                {
                                    // Looks up the favorite cache with the contact id as given;
                                    // the cache compares its lower-cased keys ignoring case.
                                    contact.DynamicRights = (DynamicRights)m_CachedFavorites[sSip].DynamicRights.Clone();
                                }
                            }
                            // The store id, feature set and cloned groups below come from the
                            // cached entry, not from the contact passed in.
                            contact.SetNewStoreId(cachedResult.Contacts[i].remoteContact);
                            contact.lContactFeatureSet = cachedResult.Contacts[i].lContactFeatureSet;
                            contact.groupIDs.Clear();
                            foreach (var item in cachedResult.Contacts[i].groupIDs)
                            {
                                contact.groupIDs.Add((ContactGroup)item.Clone());
                            }
                            result.Add(contact);

                        }
                        else
                        {
                            result.Add((ClientContentContact)cachedResult.Contacts[i].Clone());
                        }
                    }
                }
            }
            if (result.Count > 0)
            {
                // The options are cloned, so later changes the caller makes to
                // netDatabaseFindOptions do not alter the stored entry.
                FavoritCacheResult updateCachedResult = new FavoritCacheResult(result, (ClientContactsFindExtendedOptions)netDatabaseFindOptions.Clone());
                this.m_cacheManager.AddOrUpdateCache(userGuid, eTag, updateCachedResult, 0);
                return result;
            }
            return null;

        }
        /// <summary>
        /// Rebuilds the favorite cache from the document while holding the cache's SyncRoot for the
        /// whole build. It fetches the dynamic rights, loads the document, clears the cache and
        /// adds each contact with its rights. It then walks every group item and records the group
        /// on the favorite the item names, creating a placeholder favorite for item ids without a
        /// contact. An exception on one element is logged and that element is skipped.
        /// </summary>
        private void FillFavoriteCache(out ErrorInfo error4User)
        {
            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
            {
                var usedRights = new List<UserDynamicRights>();
                // The error from GetDynamicRights is replaced by the load result on the next line;
                // favorites that find no entry in usedRights get NOT_SET rights.
                m_Client._MyContactController.GetDynamicRights(ref usedRights, out error4User);

                XDocument xmlContentDoc = GetXmlContent(out error4User);
                // Returning here leaves the cache as it was, without clearing it. The load error
                // stays in error4User, so Init does not mark itself done.
                if (xmlContentDoc == null)
                {
                    return;
                }
                m_CachedFavorites.Clear();
                var xmlContacts = xmlContentDoc.Descendants("content").Descendants("contactlist").Descendants("contactdata").Descendants("contact").Select(contact => contact);
                foreach (var xmlContact in xmlContacts)
                {
                    string favoriteId = string.Empty;
                    try
                    {
                        ClientContentContact favorite = new ClientContentContact(xmlContact);
                        favoriteId = favorite.sStoreID;
                        // A favorite whose store id is already cached is skipped, so the first
                        // contact element wins.
                        if (GetFavoriteFromCache(favorite.sStoreID) != null)
                        {
                            continue;
                        }
                        // isLocal is true only when the remote contact's entry database id equals
                        // this literal; it is passed into DynamicRights.
                        bool isLocal = (favorite.remoteContact != null && favorite.remoteContact.sEntryIDDB == "DB11");
                        string sContactId = m_Client._sContactId;
                        
                        // get user rights
                        string sContactId4Rights = favorite.sPresenceId;
                        UserDynamicRights right = null;
                        if (String.IsNullOrWhiteSpace(sContactId4Rights))
                        {
                            sContactId4Rights = favorite.sContactId;
                        }
                        right = usedRights.FirstOrDefault(c => c.sContactID == sContactId4Rights);
                        if (right != null)
                        {
                            favorite.DynamicRights = new DynamicRights(sContactId, isLocal, right);
                        }
                        else
                        {
                            // Without a rights entry the favorite still gets a DynamicRights
                            // object, at level NOT_SET, so UpdateDynamicRightsInCache and
                            // FavoritenRightsDiff can read it without a null check.
                            favorite.DynamicRights = new DynamicRights(sContactId, sContactId4Rights, isLocal, E_DYNAMIC_RIGHT_LEVEL.NOT_SET);
                        }
                        
                        AddContactToFavoriteCache(favorite);
                    }
                    catch (Exception ex)
                    {
                        m_Log.ErrorException("Error Adding clientContent to favoriteCache/" + favoriteId + m_Client.ToLogString(), ex);
                    }

                }

                var contactGroupLists = xmlContentDoc.Descendants("content").Descendants("grouplist").Select(favoritGroupList => favoritGroupList);
                foreach (XElement xmlGroupList in contactGroupLists)
                {
                    try
                    {
                        ContactGroupList groupList = new ContactGroupList(xmlGroupList, false, false);
                        var groupElements = xmlGroupList.Descendants("group").Select(cGroup => cGroup);
                        foreach (var groupElement in groupElements)
                        {
                            ContactGroup contactGroup = new ContactGroup(groupElement, groupList.ID, false);
                            var itemElements = groupElement.Descendants("item").Select(item => item);
                            foreach (var itemElement in itemElements)
                            {
                                var attribut = itemElement.Attribute("id");
                                if (attribut != null)
                                {
                                    string cacheId = attribut.Value;
                                    // An item id without a cached favorite gets a placeholder
                                    // built from the id alone. The id serves as its SIP address
                                    // and, when it is a SIP address, also as its presence id.
                                    var contactCache = GetFavoriteFromCache(cacheId);
                                    if (contactCache == null)
                                    {
                                        //create new clientContentContact with SIP-URI
                                        NetDatabaseContact con = new NetDatabaseContact { sSIPAddress = cacheId };
                                        if (Jallavik.Shared.Common.SIPManager.IsSIPAddress(cacheId))
                                        {
                                            con.sPresenceID = cacheId;
                                        }                                       
                                        con.CreateContactId();
                                        contactCache = new ClientContentContact(cacheId, con);
                                    }
                                    if (contactCache != null)
                                    {
                                        // GetFavoriteFromCache returns a clone, so the group is
                                        // added to that clone and UpdateContactInFavoriteCache
                                        // stores it back. A favorite in groups g:G780 and g:G781
                                        // thus ends with both groups on its single cache entry.
                                        contactCache.groupIDs.Add(contactGroup);
                                        UpdateContactInFavoriteCache(contactCache);
                                    }
                                }

                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        m_Log.ErrorException("Error updating clientContent groupElement in favoriteCache/" + m_Client.ToLogString(), ex);
                    }
                }
            }
        }

        #region GetClientContacts

        /// <param name="userGuid">
        /// guid of the favorit owner from clientA userInstance
        /// </param>
        internal List<ClientContentContact> GetClientContacts(Guid userGuid, ClientContactsFindExtendedOptions netDatabaseFindOptions, out ErrorInfo error4User)
        {
            // Searches the cached favorites. With newSearch set and an empty ETag it fails with
            // -2015. With newSearch false it returns the cached result for the ETag itself, not a
            // copy, or fails with -2016. Otherwise it filters clones of all favorites by the
            // options, stores the result under the ETag when newSearch is true, and returns null
            // rather than an empty list.
            if (!bInitDone) Init();

            List<ClientContentContact> lResult = new List<ClientContentContact>();
            error4User = null;

            if (netDatabaseFindOptions.newSearch.HasValue 
                && netDatabaseFindOptions.eTag == Guid.Empty)
            {
                error4User = new ErrorInfo(-6L, -2015L, "Es wurde kein ETag angebenen.");
                return null;
            }

            if (netDatabaseFindOptions.newSearch.HasValue
                && !netDatabaseFindOptions.newSearch.Value
                && netDatabaseFindOptions.eTag != Guid.Empty)
            {
                FavoritCacheResult cachedResult = (FavoritCacheResult) m_cacheManager.GetCacheResultDatas(userGuid, netDatabaseFindOptions.eTag);
                if (cachedResult != null)
                {
                    return cachedResult.Contacts;
                }

                error4User = new ErrorInfo(-6L, -2016L, "Der ETag ist ungültig.");
                return null;
            }

            lock (((ICollection)m_CachedFavorites).SyncRoot)
            {
                foreach (KeyValuePair<string, ClientContentContact> pair in m_CachedFavorites)
                {
                    lResult.Add((ClientContentContact)pair.Value.Clone());
                }
            }

            //Filterung wird nach dem clonen vorgenommen
            if (!string.IsNullOrWhiteSpace(netDatabaseFindOptions.contactGroupClusterId))
            {
                // With only a cluster id, a favorite must be in some group of that cluster; with a
                // group id too, it must be in that exact group. Ids are collected first and
                // removed afterwards, so lResult is not changed while it is enumerated.
                List<string> delList = new List<string>();
                foreach (ClientContentContact contact in lResult)
                {
                    if (string.IsNullOrWhiteSpace(netDatabaseFindOptions.contactGroupId))
                    {
                        if (!contact.groupIDs.Any(g => g.GroupClusterId == netDatabaseFindOptions.contactGroupClusterId))
                        {
                            delList.Add(contact.sStoreID);
                        }
                    }
                    else
                    {
                        if (!contact.groupIDs.Any(g => g.GroupClusterId == netDatabaseFindOptions.contactGroupClusterId && g.GroupId == netDatabaseFindOptions.contactGroupId))
                        {
                            delList.Add(contact.sStoreID);
                        }
                    }
                }
                foreach (string storeID in delList)
                {
                    lResult.RemoveAll(f => f.sStoreID == storeID);
                }
            }

            if (!string.IsNullOrEmpty(netDatabaseFindOptions.storeID))
            {
                // The store id must match exactly, including case.
                lResult = lResult.Where(f => f.sStoreID.Equals(netDatabaseFindOptions.storeID)).ToList();
            }

            if (!string.IsNullOrEmpty(netDatabaseFindOptions.sLastName))
            {
                // The name, company, city and street filters lower-case both sides and match
                // substrings, so "mei" finds "Meier". They read the remote contact's fields
                // directly, so each one needs a remote contact with non-null fields.
                lResult = lResult.Where(f => f.remoteContact.sLastName.ToLower().IndexOf(netDatabaseFindOptions.sLastName.ToLower(), StringComparison.Ordinal) >= 0).ToList();
            }
            if (!string.IsNullOrEmpty(netDatabaseFindOptions.sFirstName))
            {
                lResult = lResult.Where(f => f.remoteContact.sFirstName.ToLower().IndexOf(netDatabaseFindOptions.sFirstName.ToLower(), StringComparison.Ordinal) >= 0).ToList();
            }
            if (!string.IsNullOrEmpty(netDatabaseFindOptions.sCompanyName))
            {
                lResult = lResult.Where(f => f.remoteContact.sCompany.ToLower().IndexOf(netDatabaseFindOptions.sCompanyName.ToLower(), StringComparison.Ordinal) >= 0).ToList();
            }
            if (!string.IsNullOrEmpty(netDatabaseFindOptions.sAreaCodeOrCity))
            {
                lResult = lResult.Where(f => f.remoteContact.sBusinessAddressPostalCode.ToLower().IndexOf(netDatabaseFindOptions.sAreaCodeOrCity.ToLower(), StringComparison.Ordinal) >= 0 ||
                                            f.remoteContact.sBusinessAddressCity.ToLower().IndexOf(netDatabaseFindOptions.sAreaCodeOrCity.ToLower()) >= 0).ToList();
            }
            if (!string.IsNullOrEmpty(netDatabaseFindOptions.sStreetAddress))
            {
                lResult = lResult.Where(f => f.remoteContact.sBusinessAddressStreet.ToLower().IndexOf(netDatabaseFindOptions.sStreetAddress.ToLower(), StringComparison.Ordinal) >= 0).ToList();
            }
            if (!string.IsNullOrEmpty(netDatabaseFindOptions.sPhoneNo))
            {
                // The phone filters compare the text as given, so "123" finds "0123456", but
                // spacing and punctuation must match too.
                lResult = lResult.Where(f => f.remoteContact.sPhoneBusiness.IndexOf(netDatabaseFindOptions.sPhoneNo, StringComparison.Ordinal) >= 0 ||
                                             f.remoteContact.sPhoneBusiness2.IndexOf(netDatabaseFindOptions.sPhoneNo) >= 0||
                                             f.remoteContact.sPhoneHome.IndexOf(netDatabaseFindOptions.sPhoneNo) >= 0 ||
                                             f.remoteContact.sPhoneMobile.IndexOf(netDatabaseFindOptions.sPhoneNo) >= 0).ToList();
            }
            if (netDatabaseFindOptions.ignoreLineContacts)
            {
                lResult = lResult.Where(f => !f.remoteContact.IsLineContact()).ToList();
            }
            if (lResult.Count > 0)
            {
                // Only a new search is stored; a search with newSearch null returns its result
                // without caching it.
                if (netDatabaseFindOptions.newSearch != null && netDatabaseFindOptions.newSearch.Value && m_cacheManager != null)
                {
                    m_cacheManager.AddOrUpdateCache(userGuid, netDatabaseFindOptions.eTag, new FavoritCacheResult(lResult, netDatabaseFindOptions), 0);
                }
                return lResult;
            }
            return null;
        } 
        #endregion

        #region UpdateDynamicRightsInCache
        internal void UpdateDynamicRightsInCache(UserDynamicRights right)
        {
            // Replaces the rights of each cached favorite whose contact id equals
            // right.sContactID, compared case-sensitively, and keeps the owner and the server-user
            // flag of the old rights.
            if (!bInitDone) Init();

            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
            {
                foreach (KeyValuePair<string, ClientContentContact> pair in m_CachedFavorites)
                {
                    if (pair.Value.sContactId == right.sContactID)
                    {
                        string owner = pair.Value.DynamicRights.Owner;
                        bool isLocal = pair.Value.DynamicRights.IsServerUser;
                        pair.Value.DynamicRights = new DynamicRights(owner, isLocal, right);
                    }
                }
            }
        }
        #endregion

        #region FavoritenRightsDiff

        public void FavoritenRightsDiff(List<ClientContentContact> oldValues, List<ClientContentContact> newValues,
                                        IDynamicRightProvider oldProvider, IDynamicRightProvider newProvider)
        {
            // For each cached favorite whose right level differs between the two providers, it
            // appends one clone to oldValues and one to newValues. Both lists therefore grow by
            // the same count in the same order, and both clones come from the current cache entry.
            if (!bInitDone) Init(); 
            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
            {
                foreach (KeyValuePair<string, ClientContentContact> pair in m_CachedFavorites)
                {
                    var oldRight = pair.Value.DynamicRights.GetRightLevel(oldProvider);
                    var newRight = pair.Value.DynamicRights.GetRightLevel(newProvider);
                    if (oldRight != newRight)
                    {
                        oldValues.Add((ClientContentContact)pair.Value.Clone());
                        var clone = (ClientContentContact)(pair.Value.Clone());
                        newValues.Add(clone);
                    }
                }
            }
        } 
        #endregion

        /// <summary>
        /// GetFavorite
        /// </summary>
        /// <param name="sStoreId"></param>
        public ClientContentContact GetFavorite(string sStoreId)
        {
            // Returns a clone of the cached favorite for the store id, matched ignoring case, or
            // null.
            if (!bInitDone) Init();

            return GetFavoriteFromCache(sStoreId);
        }

        /// <summary>
        /// GetStoreId4Contact
        /// </summary>
        /// <param name="contact"></param>
        internal string GetStoreId4Contact(NetDatabaseContact contact)
        {
            // Finds the store id of the cached favorite for a contact. It tries, in order, the
            // three entry ids together, then the presence id against the contact's SIP address,
            // then the remote SIP address and then the remote Id, all ignoring case. It returns an
            // empty string and logs a warning for a null contact or no match.
            var result = "";
            if (contact == null)
            {
                m_Log.Warn("StoreId cannot be received. Contact is null! {0}", m_Client.ToLogString());
                return result;
            }
            if (!bInitDone) Init();

            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
            {
                var cached = this.m_CachedFavorites.Values.ToList();
                var query = cached.FirstOrDefault(i => i.remoteContact != null &&
                                                       i.remoteContact.sEntryID.Equals(contact.sEntryID, StringComparison.InvariantCultureIgnoreCase) &&
                                                       i.remoteContact.sEntryIDDB.Equals(contact.sEntryIDDB, StringComparison.InvariantCultureIgnoreCase) &&
                                                       i.remoteContact.sEntryIDStore.Equals(contact.sEntryIDStore, StringComparison.InvariantCultureIgnoreCase));
                if (query == null)
                {
                    query = cached.FirstOrDefault(i => !string.IsNullOrWhiteSpace(i.sPresenceId) && i.sPresenceId.Equals(contact.sSIPAddress, StringComparison.InvariantCultureIgnoreCase));
                    if (query == null)
                    {
                        query = cached.FirstOrDefault(i => i.remoteContact != null && i.remoteContact.sSIPAddress.Equals(contact.sSIPAddress, StringComparison.InvariantCultureIgnoreCase));
                        if (query == null)
                        {
                            query = cached.FirstOrDefault(i => i.remoteContact != null && i.remoteContact.Id.Equals(contact.Id, StringComparison.InvariantCultureIgnoreCase));
                        }
                    }
                }
                if (query != null)
                {
                    result = query.sStoreID;
                }
                else
                {
                    m_Log.Warn("StoreId [{0}/{1}] cannot be received. Contact not in favorite cache! {2}", contact.sEntryIDDB, contact.sEntryID, m_Client.ToLogString());
                }
            }
            return result;
        }

        /// <summary>
        /// GetContact4PresenceId
        /// </summary>
        /// <param name="contactPresenceId"></param>
        internal ClientContentContact GetContact4PresenceId(string contactPresenceId)
        {
          // Finds a cached favorite by presence id, then by remote SIP address, then by remote Id,
          // all ignoring case. Unlike GetFavorite it returns the cached object itself, so changes
          // the caller makes show up in the cache. Returns null, with a warning, for an empty id
          // or no match.
          if (String.IsNullOrWhiteSpace(contactPresenceId))
            {
                m_Log.Warn("Contact cannot be received. presenceId is null! {0}", m_Client.ToLogString());
                return null;
            }
            if (!bInitDone) Init();

            ClientContentContact result;
            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
            {
                var cached = this.m_CachedFavorites.Values.ToList();

                result = cached.FirstOrDefault(i => !String.IsNullOrWhiteSpace(i.sPresenceId) && i.sPresenceId.Equals(contactPresenceId, StringComparison.InvariantCultureIgnoreCase));
                if (result == null)
                {
                    result = cached.FirstOrDefault(i => i.remoteContact != null && i.remoteContact.sSIPAddress.Equals(contactPresenceId, StringComparison.InvariantCultureIgnoreCase));
                    if (result == null)
                    {
                        result = cached.FirstOrDefault(i => i.remoteContact != null && i.remoteContact.Id.Equals(contactPresenceId, StringComparison.InvariantCultureIgnoreCase));
                    }
                }
                if (result == null)
                {
                    m_Log.Warn("Contact for presenceId [{0}] cannot be received. Contact not in favorite cache! {1}", contactPresenceId, m_Client.ToLogString());
                }
            }
            return result;
        }
        #region xmlhelper functions

        /// <summary>
        /// GetContactElement by entryIdStore, entryid and entryIDDB
        /// </summary>
        /// <param name="xmlContentDoc"></param>
        /// <param name="contact"></param>
        /// <returns></returns>
        private XElement GetContactElement(XDocument xmlContentDoc, NetDatabaseContact contact)
        {
            // Favoriten abhängig EntryIdStore, EntryId und EntryIdDb suchen
            var query = xmlContentDoc.Descendants("content").Descendants("contactlist").Descendants("contactdata").Descendants("contact").Select(
                    xmlcontact => new { xmlcontact, elementEntryIdStore = xmlcontact.Element("EntryIDStore") }).Select(
                            a => new { nd = a, elementEntryId = a.xmlcontact.Element("EntryID") }).Select(a => new { ne = a, elementEntryIdDb = a.nd.xmlcontact.Element("EntryIDDB") }).Where(a =>
                                    a.ne.nd.elementEntryIdStore != null && a.ne.nd.elementEntryIdStore.Value == contact.sEntryIDStore && a.ne.elementEntryId != null &&
                                    a.ne.elementEntryId.Value == contact.sEntryID && a.elementEntryIdDb != null && a.elementEntryIdDb.Value == contact.sEntryIDDB).Select(a => a.ne.nd.xmlcontact);
            // Finds a contact element whose EntryIDStore, EntryID and EntryIDDB child elements
            // equal the contact's values exactly, case included. When none matches and the contact
            // has a SIP address, it falls back to the first element whose SIPAddress child equals
            // that address. Two elements with the same entry ids give the first.
            var result = query.FirstOrDefault();


            // Favoriten per SIPUri suchen (SIP URI)
            if (String.IsNullOrWhiteSpace(contact.sSIPAddress))
            {
                return result;
            }
            if (result == null)
            {
                var query2 = xmlContentDoc.Descendants("content").Descendants("contactlist").Descendants("contactdata").Descendants("contact").Select(
                    xmlcontact => new { xmlcontact, elementSIPAddress = xmlcontact.Element("SIPAddress") });
                var query3 = query2.Where(a => a.elementSIPAddress != null && !String.IsNullOrWhiteSpace(a.elementSIPAddress.Value) && a.elementSIPAddress.Value == contact.sSIPAddress).Select(a => a.xmlcontact);
                result = query3.FirstOrDefault();
            }
            return result;
        }

        private XElement GetContactElement(XDocument xmlContentDoc, string contactId)
        {
            var query = xmlContentDoc.Descendants("content").Descendants("contactlist").Descendants("contactdata").Descendants("contact").Select(
                    xmlcontact => new { xmlcontact, attrId = xmlcontact.Attribute("id") }).Where(
                            a => a.attrId != null && a.attrId.Value == contactId).Select(a => a.xmlcontact);
            // Finds the first contact element whose id attribute equals contactId exactly;
            // RemoveContactsWithoutGroup uses this lookup.
            var result = query.FirstOrDefault();
            return result;
        }

        private XElement GetGroupListElement(XDocument xmlContentDoc, string contactGroupListId)
        {
            var query = xmlContentDoc.Descendants("content").Descendants("grouplist").Select(
                    contactGroup => new { contactGroup, groupListId = contactGroup.Attribute("id") }).Where(
                    a => a.groupListId != null && a.groupListId.Value == contactGroupListId).Select(a => a.contactGroup);
            // The first grouplist below content whose id attribute equals the given id, or null.
            var result = query.FirstOrDefault();
            return result;
        }

        private List<XElement> GetGroupListElements(XDocument xmlContentDoc, string contactGroupListId)
        {
            var groupList = GetGroupListElement(xmlContentDoc, contactGroupListId);
            if (groupList == null)
            {
                // Null when the list does not exist and an empty list when it has no groups;
                // GetGroups relies on the difference.
                return null;
            }
            var result = groupList.Descendants("group").ToList();
            return result;
        }

        private XElement GetGroupElement(XDocument xmlContentDoc, string contactGroupListId, string contactGroupId)
        {
            var resultGroupList = GetGroupListElement(xmlContentDoc, contactGroupListId);
            if (resultGroupList == null)
            {
                return null;
            }
            var query = resultGroupList.Descendants("group").Select(
                   contactGroup => new { item = contactGroup, groupId = contactGroup.Attribute("id") }).Where(
                    a => a.groupId != null && a.groupId.Value == contactGroupId).Select(a => a.item);
            // Searches only inside the named list, so the same group id in another list is not
            // found.
            var result = query.FirstOrDefault();
            return result;
        }

        /// <summary>
        /// Removes the contact elements that no group item references. It collects the distinct
        /// contact ids and the distinct item ids across all groups, then deletes each contact whose
        /// id is not among the items; with contacts a and b and a single item a, b is removed. It
        /// does nothing when there are no contacts or no groups, and contacts without an id
        /// attribute stay.
        /// </summary>
        private void RemoveContactsWithoutGroup(XDocument xmlContentDoc)
        {
            var contactIDs = xmlContentDoc.Descendants("content").Descendants("contactlist").Descendants("contactdata").Descendants("contact").Select(
                   contact => contact).ToList();
            if (contactIDs.Count() <= 0)
                return;
            var groupIDs = xmlContentDoc.Descendants("content").Descendants("grouplist").Descendants("group").Select(
                   item => item).ToList();
            if (groupIDs.Count() <= 0)
                return;
            List<string> contactIDList = new List<string>();
            foreach (XElement contactElement in contactIDs) //for all contact elements
            {
                var attr = contactElement.Attribute("id");
                if (attr != null)
                {
                    if (!contactIDList.Contains(attr.Value))
                    {
                        contactIDList.Add(attr.Value);
                    }
                }
            }
            List<string> contactIDsInGroups = new List<string>();
            foreach (XElement groupIdElement in groupIDs)
            {
                var contactIDElement = groupIdElement.Descendants("item").Select(item => item).ToList();
                foreach (XElement element in contactIDElement)
                {
                    var attr = element.Attribute("id");
                    if (attr != null)
                    {
                        if (!contactIDsInGroups.Contains(attr.Value))
                        {
                            contactIDsInGroups.Add(attr.Value);
                        }
                    }
                }
            }
            //remove all items which are not referenced by groupids
            var unUsedContactIDs = contactIDList.Where(item => !contactIDsInGroups.Contains(item)).ToList();
            foreach (string unUsedId in unUsedContactIDs)
            {
                // Removes only the first element with that id; a second contact with the same id
                // stays.
                XElement removableContact = GetContactElement(xmlContentDoc, unUsedId);
                if (removableContact != null)
                {
                    if (m_Log.IsDebugEnabled)
                    {
                        m_Log.Debug("Remove contactitem {0}", unUsedId);
                    }
                    removableContact.Remove();
                }
            }
        } 
        #endregion

        #region SetClientXmlContent

        /// <summary>
        /// Sends m_XmlContent only when contentModified is true, then runs
        /// PerformMyUpdateClientContentAction, which refetches the server's copy and rebuilds the
        /// cache. With false it reports success without a send, which is why several edit methods
        /// return true when their target was not found.
        /// </summary>
        private bool SetClientXmlContent(bool contentModified, out ErrorInfo error4User)
        {
            if (!contentModified)
            {
                m_Log.Info("ClientXmlContent for user [{0}] not updated - content was not modified", m_Client.ToLogString());
                error4User = null;
                return true;
            }
            bool lResult = SetClientXmlContent(m_XmlContent, out error4User);
            if (lResult)
            {
                PerformMyUpdateClientContentAction(null);
            }
            return lResult;
        } 
        #endregion

        #region Cache-Accesses

        /// <summary> AddContactToFavoriteCache </summary>
        private string AddContactToFavoriteCache(ClientContentContact clientContent)
        {
            // Adds a favorite under its lower-cased contact id without replacing an existing
            // entry. Returns the key, string.Empty when the key was already taken, and null for
            // null input; the object stored is the one passed in, not a clone.
            if (clientContent == null)
            {
                return null;
            }

            string sStoreId = clientContent.sContactId.ToLower();
            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
            {
                if (!this.m_CachedFavorites.ContainsKey(sStoreId))
                {
                    this.m_CachedFavorites.Add(sStoreId, clientContent);
                }
                else
                {
                    sStoreId = string.Empty;
                }
            }
            return sStoreId;
        }
        /// <summary> UpdateContactInFavoriteCache </summary>
        private string UpdateContactInFavoriteCache(ClientContentContact clientContent)
        {
            // Adds or replaces the entry under the lower-cased contact id and returns the key;
            // FillFavoriteCache uses it to write favorites back after adding a group.
            if (clientContent == null)
            {
                return null;
            }
            string sStoreId = clientContent.sContactId.ToLower();
            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
            {
                if (this.m_CachedFavorites.ContainsKey(sStoreId))
                {
                    this.m_CachedFavorites[sStoreId] = clientContent;
                }
                else
                {
                    this.m_CachedFavorites.Add(sStoreId, clientContent);
                }
            }
            return sStoreId;
        }
        /// <summary> GetFavoriteFromCache </summary>
        private ClientContentContact GetFavoriteFromCache(string sContactId)
        {
            // Returns a clone of the entry for the lower-cased id, or null. The id must not be
            // null, because ToLower is called on it.
            if (m_CachedFavorites == null)
            {
                return null;
            }
            ClientContentContact result = null;
            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
            {
                string sStoreId = sContactId.ToLower();
                if (this.m_CachedFavorites.ContainsKey(sStoreId))
                {
                    result = this.m_CachedFavorites[sStoreId].Clone() as ClientContentContact;
                }
            }
            return result;
        }
        /// <summary> RemoveContactFromFavoriteCache</summary>
        private bool RemoveContactFromFavoriteCache(string sContactId)
        {
            // Removes the entry for the lower-cased id and returns whether one was removed;
            // returns false when the cache is null.
            if (m_CachedFavorites == null)
            {
                return false;
            }
            bool lResult = false;
            lock (((ICollection)this.m_CachedFavorites).SyncRoot)
            {
                string sStoreId = sContactId.ToLower();
                if (this.m_CachedFavorites.ContainsKey(sStoreId))
                {
                    lResult = this.m_CachedFavorites.Remove(sStoreId);
                }
            }
            return lResult;
        }
        /// <summary> CleanFavoriteCache </summary>
        private void CleanFavoriteCache()
        {
            // Empties the cache and nulls m_XmlContent under the cache lock. The caller must set
            // m_reloadXML first, as PerformMyUpdateClientContentAction does; otherwise the next
            // GetXmlContent returns null.
            if (this.m_CachedFavorites != null)
            {
                lock (((ICollection)this.m_CachedFavorites).SyncRoot)
                {
                    this.m_CachedFavorites.Clear();
                    m_XmlContent = null; 
                }
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("FavoriteCache geleert und zurückgesetzt.");
                }                
            }
        }

        #endregion
    }
}
