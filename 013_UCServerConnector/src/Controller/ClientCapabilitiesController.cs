/*
 * Keeps a per-contact cache of capability XML pushed by the server, relays the server's capability
 * events to subscribers, and issues the capability requests. The constructor attaches two protocol
 * handlers, and CleanUp detaches them and empties the cache. A changed notification merges the
 * received entries into the cache by contact ID, ignoring case. When the client stores events, it
 * also records copies of the cache before the merge and of the received entries. It then raises
 * CapabilitiesChanged. A set notification parses the XML bytes and raises CapabilitiesSet, and the
 * request methods return true on success or an ErrorInfo on failure.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using ENetASNLibV4;
using Jallavik.Shared.Common;
using NLog;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector.Controller
{
  internal class ClientCapabilitiesController : ControllerBase
  {
    private static Logger m_Log = LogManager.GetCurrentClassLogger();
    /// <summary>
    /// Cache merged by contact ID in the changed handler; it is guarded by its own
    /// ICollection.SyncRoot rather than by _syncroot.
    /// </summary>
    private List<ClientCapabilityData> _clientCapabilityList;

    internal delegate void CapabilitiesChangedEvent(object o, ClientCapabilitiesList e);

    internal delegate void CapabilitiesSetEvent(object o, XDocument capabilityXML);


    internal event CapabilitiesChangedEvent CapabilitiesChanged;

    internal event CapabilitiesSetEvent CapabilitiesSet;


    internal ClientCapabilitiesController(Client client):
      base(client)
    {
      _clientCapabilityList = new List<ClientCapabilityData>();
      // Handlers are live as soon as construction finishes, so CleanUp must run to detach them
      // from the protocol object.
      GetEvents();
    }

    private void GetEvents()
    {
      lock (_syncroot)
      {
        //When new client capabilities have been registered at the server
        //We will receive an event for our own client with the list of capabilities at the time we are receiving that event.
        m_Client._Connection.protocol.ClientCapabilitiesChanged += protocol_ClientCapabilitiesChanged;

        //This event will be received when the capabilities of the client are set
        //This event contains the XML content of the capabilities
        m_Client._Connection.protocol.SetClientCapabilities += protocol_SetClientCapabilities;
      }
    }

    protected internal override void CleanUp()
    {
      lock (_syncroot)
      {
        //Unregister all eventhandlers
        m_Client._Connection.protocol.ClientCapabilitiesChanged -= protocol_ClientCapabilitiesChanged;
        m_Client._Connection.protocol.SetClientCapabilities -= protocol_SetClientCapabilities;

        // Takes the same list lock the changed handler holds, so a clear cannot interleave with a
        // merge in progress.
        lock (((ICollection)_clientCapabilityList).SyncRoot)
        {
          _clientCapabilityList.Clear();
        }

        base.CleanUp();
      }
    }

    /// <summary>
    /// Touches no shared state, so it takes no lock. The event is raised only when both the octet
    /// string and its byte array are present. XDocument.Load throws on malformed XML, and that
    /// exception leaves this handler without raising the event.
    /// </summary>
    private void protocol_SetClientCapabilities(object sender, AsnSetClientCapabilitiesArgument argument)
    {
      if (m_Log.IsDebugEnabled)
      {
        m_Log.Debug("protocol_SetClientCapabilities Event {0}", m_Client.ToLogString());
      }

      if (argument.osXMLContent != null)
      {
        var content = argument.osXMLContent.mValue;
        if (content != null)
        {
          using (Stream stream = new MemoryStream(content))
          {
            var capabilitiesXml = XDocument.Load(stream);
            OnCapabilitiesSet(capabilitiesXml);
          }
        }
      }
    }

    private void protocol_ClientCapabilitiesChanged(object sender, AsnClientCapabilitiesChangedArgument argument)
    {
      lock (((ICollection)_clientCapabilityList).SyncRoot)
      {
        if (m_Log.IsDebugEnabled)
        {
          m_Log.Debug("protocol_ClientCapabilitiesChanged Event {0}", m_Client.ToLogString());
        }

        var list = new ClientCapabilitiesList(argument);

        // An empty notification changes nothing and raises no event, so it never clears the cache.
        if (list.capabilitiesList.Length <= 0) return;

        //Store new clientcapabilityList and include them in the event
        var clientCapabilityListOld = new List<ClientCapabilityData>();
        foreach (var capabilities in _clientCapabilityList)
        {
          var clientCapability = capabilities.Clone() as ClientCapabilityData;
          if (clientCapability != null)
          {
            clientCapabilityListOld.Add(clientCapability);
          }
        }

        var clientCapabilityListNew = new List<ClientCapabilityData>();
        foreach (ClientCapabilityData clientCapabilities in list.capabilitiesList)
        {
          // Contact IDs match ignoring case, e.g. "abc" and "ABC" update the same entry.
          // SingleOrDefault throws if the cache holds two entries matching one ID.
          var clientCapabilitiesData = _clientCapabilityList.SingleOrDefault(c => c.sContactID.Equals(clientCapabilities.sContactID, StringComparison.InvariantCultureIgnoreCase));
          if (clientCapabilitiesData != null)
          {
            //OK, we know this contact.
            //Update the capability XML content
            clientCapabilitiesData.sXMLContent = clientCapabilities.sXMLContent;
          }
          else
          {
            //We do not know this contact yet. Add it to the clientCapabilities of the client
            _clientCapabilityList.Add(clientCapabilities);
          }

          // The "new" snapshot holds copies of the received entries only, not the whole merged
          // cache. When a contact is unknown, the received object itself goes into the cache, so
          // the copy keeps later in-place updates out of the stored snapshot.
          var clientCapability = clientCapabilities.Clone() as ClientCapabilityData;
          if (clientCapability != null)
          {
            clientCapabilityListNew.Add(clientCapability);
          }
        }

        //Add event with all the changes that have been made to the clientCapabilityList for later store and replay
        if (m_Client._bStoreEvents && clientCapabilityListNew.Count > 0)
        {
          var e = new ContactChangeArgs4Store(ContactChangeEventType.UPDATE_CLIENTCAPABILITIES, clientCapabilityListOld, clientCapabilityListNew);
          m_Client.AddEvent(null, e, E_UCEVENTSTORE_ARG_TYPE.ContactChangeEventArgs);
        }

        // Subscribers get the received list, not the merged cache. The list lock is still held
        // here, so handlers run under it.
        OnCapabilitiesChanged(list);
      }
    }


    private void OnCapabilitiesChanged(ClientCapabilitiesList e)
    {

      // Copying the delegate to a local before the null check keeps an unsubscribe between the
      // check and the call from causing a null invocation.
      CapabilitiesChangedEvent capabilitesChanged = CapabilitiesChanged;
      if (capabilitesChanged != null)
      {
        capabilitesChanged(this, e);
      }
    }

    private void OnCapabilitiesSet(XDocument xmlCapabilitiesContent)
    {
      CapabilitiesSetEvent capabilitiesSet = CapabilitiesSet;
      if (capabilitiesSet != null)
      {
        capabilitiesSet(this, xmlCapabilitiesContent);
      }
    }

    /// <summary>
    /// Synchronous request for the capabilities of the given contact IDs. clientCapabilities is a
    /// non-null list on every path and stays empty on failure.
    /// </summary>
    internal bool GetCapabilities(List<string> contactIDs, out List<ClientCapabilityData> clientCapabilities, out ErrorInfo error4User)
    {
      error4User = null;
      var arg = new AsnGetClientCapabilitiesArgument
      {
        u8slistContactIDs = Common.StringListToASN1(contactIDs),
      };
      var asnGetClientCapabilitiesResult = new AsnGetClientCapabilitiesResult();
      var requestError = new AsnRequestError();
      clientCapabilities = new List<ClientCapabilityData>();

      if (m_Log.IsDebugEnabled)
      {
        m_Log.Debug("asn1Call Invoke_asnGetClientCapabilities: {0}", m_Client.ToLogString());
      }

      long errorLong = m_Connection.protocol.Invoke_asnGetClientCapabilities(arg, asnGetClientCapabilitiesResult, requestError, -1);
      var error = (E_PROTOCOLERROR) errorLong;

      switch (error)
      {
        case E_PROTOCOLERROR.PROTOCOLERROR_SUCCESS:
          //! Diagnostic or informative message (treat as success)
          if (asnGetClientCapabilitiesResult.listClientCapabilities.elements != null)
            foreach (AsnClientCapabilitiesEntry capabilitiesEntry in asnGetClientCapabilitiesResult.listClientCapabilities.elements)
            {
              var cc = new ClientCapabilityData(capabilitiesEntry);
              // Entries without XML content are dropped, so the result can be shorter than the ID
              // list.
              if (cc.sXMLContent != null)
              {
                clientCapabilities.Add(cc);
              }
            }

          m_Log.Debug("Invoke_asnGetClientCapabilities success {0}", m_Client.ToLogString());
          return true;

        // A ROSE error carries server-side detail in requestError, which ErrorInfo wraps. Other
        // codes are local protocol failures and are described by the SnaccROSEBase error text.
        case E_PROTOCOLERROR.PROTOCOLERROR_ROSE:
          error4User = new ErrorInfo((E_PROTOCOLERROR)errorLong, requestError);
          m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
          return false;

        default:
          error4User = new ErrorInfo(errorLong, errorLong, "ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(errorLong), E_ERRORSOURCE.MediaManagerLib);
          m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
          return false;
      }
    }

    /// <summary>
    /// Sends a ClientCapabilitiesChanged event upstream carrying an empty list. No result object is
    /// passed, so true reflects only that sending succeeded, not any reply.
    /// </summary>
    internal bool AskServerForClientCapabilities(out ErrorInfo error4User)
    {
      error4User = null;
      var arg = new AsnClientCapabilitiesChangedArgument();

      var l = new AsnClientCapabilitiesList(0);
      arg.listCapabilities = l;

      if (m_Log.IsDebugEnabled)
      {
        m_Log.Debug("asn1Call Event_asnClientCapabilitiesChanged: {0}", m_Client.ToLogString());
      }

      long errorLong = m_Client._Connection.protocol.Event_asnClientCapabilitiesChanged(arg);
      var error = (E_PROTOCOLERROR) errorLong;

      switch (error)
      {
        case E_PROTOCOLERROR.PROTOCOLERROR_SUCCESS:
          //! Diagnostic or informative message (treat as success)
          return true;

        default:
          error4User = new ErrorInfo(errorLong, errorLong, "ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(errorLong), E_ERRORSOURCE.MediaManagerLib);
          m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
          return false;
      }
    }

    /// <summary>
    /// Sends the given XML string as the octet content of a set event. As with the other event
    /// sends, success means only that the send call succeeded.
    /// </summary>
    internal bool SetClientCapabilities(string xmlCapabilityDatas, out ErrorInfo error4User)
    {
      error4User = null;
      var arg = new AsnSetClientCapabilitiesArgument();


      arg.osXMLContent = new Com.Garlabex.Asn1.Runtime.Asn1OctetString(xmlCapabilityDatas);

      if (m_Log.IsDebugEnabled)
      {
        m_Log.Debug("asn1Call Event_asnSetClientCapabilities: {0}", m_Client.ToLogString());
      }

      long errorLong = m_Client._Connection.protocol.Event_asnSetClientCapabilities(arg);
      var error = (E_PROTOCOLERROR) errorLong;

      switch (error)
      {
        case E_PROTOCOLERROR.PROTOCOLERROR_SUCCESS:
          //! Diagnostic or informative message (treat as success)
          return true;

        default:
          error4User = new ErrorInfo(errorLong, errorLong, "ROSE_Error: " + ENetCLRLib.SnaccROSEBase.GetErrorString(errorLong), E_ERRORSOURCE.MediaManagerLib);
          m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
          return false;
      }
    }
  }
}
