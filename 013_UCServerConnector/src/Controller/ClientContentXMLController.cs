/*
 * Loads a client's content XML from the server into two parsed models: one to edit and one kept as
 * loaded. It also tracks the current revision and writes edits back. UpdateDataModelFromUCServer
 * fetches through ASNGetClientXMLContent, builds both models from the result and records the
 * revision. CommitChangesToUCServer serializes the editable model, sends it through
 * ASNSetClientXmlContent and stores the revision the server returns. A server update notification
 * compares its revision with the stored one to decide whether a reload is needed. One lock guards
 * property fields, another serializes server calls, and _syncroot wraps load storage, commit and
 * cleanup.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Xml.Linq;
using ENetASNLibV4;
using Jallavik.Shared.Common;
using NLog;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector.Controller
{
  internal class ClientContentXMLController: ControllerBase

    {
      /// <summary>
      /// Error detail the get path checks before treating a missing content file as recoverable.
      /// </summary>
      private const int ENETERR_FILEMISSING = -42;
      private static Logger m_Log = LogManager.GetCurrentClassLogger();

      /// <summary>
      /// Guards the backing fields of the properties below. It is kept apart from
      /// m_asnXMLGetSetObject so property access never waits on a server round trip.
      /// </summary>
      private volatile object m_SyncRoot4MemberItem;
      /// <summary>
      /// Serializes get and set content calls, so this controller has at most one content request
      /// in flight.
      /// </summary>
      private volatile object m_asnXMLGetSetObject;

      public event UpdateClientContentEvent UpdateClientContent;

      /// <summary>
      /// Revision of current xml file 
      /// </summary>
      private string m_sXmlRevisionId = string.Empty;
      /// <summary>
      /// Empty until the first load or successful commit. The update handler compares incoming
      /// revisions against this value.
      /// </summary>
      internal string _CurrentXmlRevisionId
      {
        get
        {
          lock (m_SyncRoot4MemberItem)
          {
            return m_sXmlRevisionId;
          }
        }
        private set
        {
          lock (m_SyncRoot4MemberItem)
          {
            m_sXmlRevisionId = value;
          }
        }
      }
      
      private XDocument m_CurrentClientContentXML;
      
      /// <summary>
      /// Last document loaded from the server or successfully committed. After a commit it is the
      /// document serialized from the editable model.
      /// </summary>
      internal XDocument _CurrentClientContentXML
      {
        private set
        {
          lock (m_SyncRoot4MemberItem)
          {
            m_CurrentClientContentXML = value;
          }
        }

        get
        {
          lock (m_SyncRoot4MemberItem)
          {
            return m_CurrentClientContentXML;
          }
        }

      }
      
      private ClientContentXMLData m_ClientContentDataCurrent;
      
      /// <summary>
      /// Editable model; its contents are what CommitChangesToUCServer sends.
      /// </summary>
      internal ClientContentXMLData _ClientContentDataCurrent
      {
        private set {
          lock (m_SyncRoot4MemberItem)
          {
            m_ClientContentDataCurrent = value;
          }
        }

        get
        {
          lock (m_SyncRoot4MemberItem)
          {
            return m_ClientContentDataCurrent;
          }
        }
      }
      
      private ClientContentXMLData m_ClientContentDataOrg;
      
      /// <summary>
      /// Built from the loaded document and never replaced by a commit, so it keeps the state as
      /// last loaded.
      /// </summary>
      internal ClientContentXMLData _ClientContentDataOrg
      {
        private set {
          lock (m_SyncRoot4MemberItem)
          {
            m_ClientContentDataOrg = value;
          }
        }

        get
        {
          lock (m_SyncRoot4MemberItem)
          {
            return m_ClientContentDataOrg;
          }
        }
      }

      /// <summary>
      /// Indicator if the clientContentsXML must be updated
      /// </summary>
      private bool m_bUpdateDataModelRequired = true;
      /// <summary>
      /// Starts true, before anything is loaded. It is cleared by a load or a successful commit,
      /// and set by a successful get or by a notification with a different revision.
      /// </summary>
      internal bool _bUpdateDataModelRequired
      {
        private set {
          lock (m_SyncRoot4MemberItem)
          {
            m_bUpdateDataModelRequired = value;
          }
        }

      get
        {
          lock (m_SyncRoot4MemberItem)
          {
            return m_bUpdateDataModelRequired;
          }
        }
      }

      /// <summary>
      /// Both locks are created before the handler is attached, because the handler uses the
      /// property lock and can fire as soon as it is subscribed.
      /// </summary>
      internal ClientContentXMLController(Client client)
        : base(client)
        {
          m_asnXMLGetSetObject = new object();
          m_SyncRoot4MemberItem = new object();
          m_Connection.protocol.MyUpdateClientContent +=
            protocol_MyUpdateClientContent;
        }

        /// <summary>
        /// Serializes the document as UTF-8 bytes and sends it with an empty description and no
        /// optional parameters.
        /// </summary>
        internal bool ASNSetClientXmlContent(XDocument xDocument, out string sNewRevision, out ErrorInfo error4User)
        {
              lock (m_asnXMLGetSetObject)
              {

                  var arg = new AsnSetClientXMLContentArgument();
                  var asnSetClientXMLContentResult = new AsnSetClientXMLContentResult();
                  var requestError = new AsnRequestError();
                  byte[] content = xDocument.ToByteArray(Encoding.UTF8);

                  error4User = null;
                  sNewRevision = null;
                  arg.content = new AsnXMLClientContent
                      {osXMLContent = new Com.Garlabex.Asn1.Runtime.Asn1OctetString(content)};
                  arg.content.osXMLContentDescription = new Com.Garlabex.Asn1.Runtime.Asn1OctetString();
                  arg.content.optionalParams = null;

                  if (m_Log.IsDebugEnabled)
                  {
                      m_Log.Debug("asn1Call Invoke_asnSetClientXMLContent: {0}", m_Client.ToLogString());
                  }

                  long errorLong = m_Connection.protocol.Invoke_asnSetClientXMLContent(arg,
                      asnSetClientXMLContentResult, requestError, -1);
                  var error = (E_PROTOCOLERROR) errorLong;

                  switch (error)
                  {
                      case E_PROTOCOLERROR.PROTOCOLERROR_SUCCESS:

                          var dataContainer = new OptionalParameters(asnSetClientXMLContentResult.optionalParams);

                          string result = null;
                          // If the result lacks this parameter, sNewRevision stays null, and
                          // CommitChangesToUCServer then stores null as the current revision.
                          if (dataContainer.TryGetParamValue("NewClientContentRevision", out result))
                          {
                              sNewRevision = result;
                          }

                          if (m_Log.IsDebugEnabled)
                          {
                              m_Log.Debug("SetClientXMLContent succeeded [RevisionId={0}] {1}", result,
                                  m_Client.ToLogString());
                          }

                          return true;

                      case E_PROTOCOLERROR.PROTOCOLERROR_ROSE:
                          error4User = new ErrorInfo((E_PROTOCOLERROR) errorLong, requestError);
                          m_Log.Error("SetClientXMLContent error {0} {1}", error4User.GetError4Log(),
                              m_Client.ToLogString());
                          return false;

                      default:
                          error4User = new ErrorInfo(errorLong, errorLong,
                              "ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(errorLong),
                              E_ERRORSOURCE.MediaManagerLib);
                          m_Log.Error("SetClientXMLContent protocol error {0} {1}", error4User.GetError4Log(),
                              m_Client.ToLogString());
                          return false;
                  }
              }
      }

      /// <summary>
      /// On success xDocument is non-null: it is either the parsed server content or a new default
      /// document. The result's content fields are allocated before the call.
      /// </summary>
      internal bool ASNGetClientXMLContent(out XDocument xDocument, out ErrorInfo error4User)
      {
          lock (m_asnXMLGetSetObject)
          {
              error4User = null;
              xDocument = null;
              var arg = new AsnGetClientXMLContentArgument();
              var asnGetClientXMLContentResult = new AsnGetClientXMLContentResult();

              asnGetClientXMLContentResult.content = new AsnXMLClientContent();
              asnGetClientXMLContentResult.content.osXMLContent = new Com.Garlabex.Asn1.Runtime.Asn1OctetString();
              asnGetClientXMLContentResult.content.osXMLContentDescription = new Com.Garlabex.Asn1.Runtime.Asn1OctetString();
              asnGetClientXMLContentResult.content.optionalParams = new AsnOptionalParameters();

              var requestError = new AsnRequestError();

              if (m_Log.IsDebugEnabled)
              {
                  m_Log.Debug("asn1Call Invoke_asnGetClientXMLContent: {0}", m_Client.ToLogString());
              }

              long errorLong = m_Connection.protocol.Invoke_asnGetClientXMLContent(arg,
                  asnGetClientXMLContentResult, requestError, -1);
              var error = (E_PROTOCOLERROR)errorLong;

              switch (error)
              {
                  case E_PROTOCOLERROR.PROTOCOLERROR_SUCCESS:
                      //! Diagnostic or informative message (treat as success)
                      if (m_Log.IsDebugEnabled)
                      {
                          m_Log.Debug("GetClientXmlContent succeeded {0}", m_Client.ToLogString());
                      }

                      var content = asnGetClientXMLContentResult.content.osXMLContent.mValue;

                      // No bytes means no stored content. A new default document is built with a
                      // revision computed from a fixed date, the same value the ROSE special case
                      // uses, so both paths yield identical documents.
                      if (content != null)
                      {
                          using (Stream stream = new MemoryStream(content))
                          {
                              xDocument = XDocument.Load(stream);
                          }
                      }
                      else
                      {
                          double dUnixRevision = Common.ConvertToUnixTimestamp(new DateTime(2009, 12, 19));
                          string sUnixRevision = dUnixRevision.ToString();
                          xDocument = ClientContentXMLData.CreateNewClientContentXml(sUnixRevision);
                      }

                      // Only the normal success path sets this. The recoverable-error path below
                      // returns true without touching it, and UpdateDataModelFromUCServer clears
                      // it right after either one.
                      _bUpdateDataModelRequired = true;

                      return true;

                  case E_PROTOCOLERROR.PROTOCOLERROR_ROSE:
                      error4User = new ErrorInfo((E_PROTOCOLERROR)errorLong, requestError);

                      //SPECIAL CASE - return empty Xml! 
                      bool bValidError = false;

                      // Recovery needs three things: the file-missing detail code, optional
                      // parameters present, and a FileErrorCode of 0 or 2. Any other combination
                      // falls through to a logged failure.
                      if (requestError.iErrorDetail != null && requestError.iErrorDetail.mValue == ENETERR_FILEMISSING && requestError.optionalParams != null)
                      {
                          //Get request error details to decide if we need to return empty XML
                          var paramContainer =
                              new OptionalParameters(requestError.optionalParams);
                          long tmp = 0;

                          if (paramContainer.TryGetParamValue("FileErrorCode", out tmp))
                          {
                              switch (tmp)
                              {
                                  case 0: //Content file found empty
                                  case 2: //FILEERROR_CONTENTINVALID
                                      bValidError = true;
                                      break;
                              }
                          }
                      }

                      // error4User is reset to null and true is returned, so callers see this case
                      // as an ordinary success carrying a default document.
                      if (bValidError)
                      {
                          //Return empty XML for a valid and known AsnRequestError detail
                          error4User = null;
                          m_Log.Info("empty or invalid XmlContentFile - creating default empty XDocument {0}", m_Client.ToLogString());

                          string sUnixRevision = Common.ConvertToUnixTimestamp(new DateTime(2009, 12, 19)).ToString();
                          xDocument = ClientContentXMLData.CreateNewClientContentXml(sUnixRevision);

                          return true;
                      }

                      m_Log.Error("GetClientXMLContent error {0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                      return false;

                  default:
                      error4User = new ErrorInfo(errorLong, errorLong,
                          "ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(errorLong),
                          E_ERRORSOURCE.MediaManagerLib);
                      m_Log.Error("GetClientXMLContent protocol error {0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                      return false;
              }
          }
       }


      /// <summary>
      /// Only sets the reload flag and never reloads. For example, after a commit stored revision
      /// R, a notification carrying R leaves the flag false, while any other value sets it true.
      /// </summary>
      private void protocol_MyUpdateClientContent(object sender,
                                                 AsnMyUpdateClientContentArgument argument)
        {

          var n = ENetCLRLib.Common.Asn1ToString(argument.u8sNewRevision);
          _bUpdateDataModelRequired = n != _CurrentXmlRevisionId;
        }

      /// <summary>
      /// The server call runs outside _syncroot, under the call lock only. Storage then happens
      /// under _syncroot, so a commit cannot run between the model and revision assignments.
      /// </summary>
      internal bool UpdateDataModelFromUCServer(out ErrorInfo errorInfo)
        {

              if (m_Log.IsDebugEnabled)
              {
                  m_Log.Debug("UpdateDataModel {0}", m_Client.ToLogString());
              }

              XDocument clientContentXml = null;
              errorInfo = null;
              var id = m_Client.ToLogString();

              // On failure every stored property keeps its previous value. errorInfo is always set
              // on the get method's false paths, so GetError4Log is reached with a non-null value.
              if (!ASNGetClientXMLContent(out clientContentXml, out errorInfo))
              {
                  m_Log.Error("GetClientContentFromUCServer failed {0} {1}", errorInfo.GetError4Log(),
                      id);
                  return false;
              }

              lock (_syncroot)
              {
                  // Both models are built from the same XDocument. The current revision is read
                  // from the editable model.
                  _ClientContentDataOrg = new ClientContentXMLData(clientContentXml, id);
                  _ClientContentDataCurrent = new ClientContentXMLData(clientContentXml, id);
                  _CurrentClientContentXML = clientContentXml;
                  _CurrentXmlRevisionId = _ClientContentDataCurrent.ConventRevision;
                  _bUpdateDataModelRequired = false;
              }
              return true;
        }

        /// <summary>
        /// Requires a prior successful load, since only UpdateDataModelFromUCServer sets
        /// _ClientContentDataCurrent. _syncroot is held across the server call, so a load's storage
        /// step waits until the commit finishes.
        /// </summary>
        internal bool CommitChangesToUCServer(out ErrorInfo error4User)
        {
          lock (_syncroot)
          {

            var localsXmlRevisionId = string.Empty;
            var clientContentXml = _ClientContentDataCurrent.GetDataAsXDocument();
            var bRet = ASNSetClientXmlContent(clientContentXml, out localsXmlRevisionId, out error4User);

            // On failure the stored revision, document and flag stay as they were, reflecting the
            // last successful exchange.
            if (bRet)
            {
              _bUpdateDataModelRequired = false;
              _CurrentXmlRevisionId = localsXmlRevisionId;
              _CurrentClientContentXML = clientContentXml;
            }
            return bRet;
          }
        }

        /// <summary>
        /// Detaches the update handler first so no notification lands during teardown, then
        /// releases whichever models were loaded.
        /// </summary>
        protected internal override void CleanUp()
        {
            lock (_syncroot)
            {
                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("CleanUp ENTER");
                }

                m_Connection.protocol.MyUpdateClientContent -=
                    protocol_MyUpdateClientContent;

                if (m_ClientContentDataCurrent != null)
                {
                    m_ClientContentDataCurrent.CleanupModel();
                }

                if (m_ClientContentDataOrg != null)
                {
                    m_ClientContentDataOrg.CleanupModel();
                }

                base.CleanUp();

                if (m_Log.IsDebugEnabled)
                {
                    m_Log.Debug("CleanUp EXIT");
                }
            }
        }
        

        /// <summary>
        /// Delivers to each subscriber separately. Targets implementing ISynchronizeInvoke that
        /// require it get a synchronous marshaled call. An exception from one subscriber is logged
        /// and does not stop delivery to the rest.
        /// </summary>
        private void OnUpdateClientContent(MyUpdateClientContentArgument e)
        {
          lock(_syncroot){

            UpdateClientContentEvent clientContentEvent = UpdateClientContent;
            if (clientContentEvent != null)
            {
              Delegate[] invokeList = clientContentEvent.GetInvocationList();

              foreach (UpdateClientContentEvent myDelegate in invokeList)
              {
                var syncInvoke = myDelegate.Target as ISynchronizeInvoke;
                try
                {
                  if (syncInvoke != null && syncInvoke.InvokeRequired)
                  {
                    syncInvoke.Invoke(myDelegate, new object[] { this, e });
                  }
                  else
                  {
                    myDelegate(this, e);
                  }
                }
                catch (Exception ex)
                {
                  m_Log.ErrorException("OnUpdateClientContent " + m_Client.ToLogString(), ex);
                }
              }
            }
          }
        }
    }
}
