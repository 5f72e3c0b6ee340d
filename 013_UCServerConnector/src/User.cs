/*
 * Keeps one user's login settings and wraps the shared client connection it gets from
 * ClientManager. Login stores the parameters, reuses an active client or creates a new one, and
 * only for a newly created client hooks up its connection events and reloads dynamic rights.
 * Feature controllers are built lazily on first read, most of them subscribing to events as they
 * are built, and Logoff cleans up a subset of them. Own-contact changes from the client are
 * filtered through EventFilter and raised again on MyContactChange. A destroy deadline together
 * with the auto-logoff flag decides when CheckObjectDestroy reports the user as due, and most
 * failing calls leave their error in LastError.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Security.Principal;

namespace UCServerConnector
{
  using System;
  using System.Collections.Generic;
  using System.ComponentModel;
  using System.Linq;
  using System.Threading;

  using Jallavik.Shared.Common;

  using NLog;

  using UCServerConnector.Admin;
  using UCServerConnector.Eventing;
  using UCServerConnector.EventingArgs;
  using UCServerConnector.Model;

  /// <summary>
  /// Dispose does not close or release the client. It only stops this user and unhooks it from the
  /// client's events, so the client can go on serving other users.
  /// </summary>
  public class User :IDisposable
  {
    /// <summary>
    /// Null means no error. Both accessors lock _syncroot, and bHasError, and with it Login's
    /// return value, is derived from this value.
    /// </summary>
    public ErrorInfo LastError
    {
      get
      {
        ErrorInfo  lastError;

        lock (_syncroot)
        {
          lastError = m_LastError;
        }

        return lastError;
      }

      internal set
      {
        lock (_syncroot)
        {
          m_LastError = value;

        }
      }
    }

    /// <summary>
    /// Dispose sets this to true. Reads and writes go through _syncroot.
    /// </summary>
    public bool bObjectStopped
    {
      get
      {
        bool bReturn;

        lock (_syncroot)
        {
          bReturn = m_bObjectStopped;
        }

        return bReturn;
      }

      internal set
      {
        lock (_syncroot)
        {
          m_bObjectStopped = value;

        }
      }
    }

    /// <summary>
    /// Null until Login assigns a client. Some members below test for null and return a default;
    /// others use it directly and so need a logged-in user. Only the setter takes the lock.
    /// </summary>
    internal Client _Client
    {
      get
      {
        return m_oClient;
      }

      set
      {
        lock (_syncroot)
        {
          m_oClient = value;

        }
      }
    }

    /// <summary>
    /// Marks the object stopped and makes it due for destruction in one second. It then detaches
    /// from the client's events, if it has one, so the client no longer calls back into this user.
    /// A user that never logged in has no client to detach from.
    /// </summary>
    public void Dispose()
    {
      bObjectStopped = true;
      UpdateUserLifeTime(1);
      if (_Client != null)
      {
        _Client.ConnectionLost        -= ServerConnectionLost;
        _Client.ConnectionEstablish   -= ServerConnectionEstablish;
      }

      if (_Client != null && _Client._MyContactController != null)
      {
        _Client._MyContactController.MyContactChangesEvent -= MyContactChangesEvent;
      }

      this.RemoveAllEventHandlers();
      // The bStoreEvents setter does nothing when there is no client, so this line is harmless for
      // a user that never logged in.
      this.bStoreEvents = false;
    }

    /// <summary>
    /// While the deadline is still ahead this returns false. Once it has passed, the result is the
    /// auto-logoff flag. Example: Logoff(5) at time t sets the deadline to t+5 and the flag to
    /// true, so a check at t+3 gives false and a check at t+6 gives true. Dispose moves the
    /// deadline but never sets the flag.
    /// </summary>
    internal bool CheckObjectDestroy()
    {
      if (m_dtObjectDestroy >= DateTime.UtcNow)
        return false;

      return bAutoLogoffUser;
    }

    /// <summary>
    /// The deadline is counted in UTC, so changes to local time do not move it. A negative argument
    /// puts the deadline in the past, and Logoff(0) makes the user due at once.
    /// </summary>
    public void UpdateUserLifeTime(int iSeconds=30)
    {
      m_dtObjectDestroy = DateTime.UtcNow.AddSeconds(iSeconds);
    }

    /// <summary>
    /// Set only by the constructor.
    /// </summary>
    internal bool _bServer2Server
    {
      get
      {
        return m_bServer2Server;
      }
      private set
      {
        m_bServer2Server = value;
      }
    }

    /// <summary>
    /// Login copies its autoLogoffUser argument here, and both Logoff overloads force it to true.
    /// </summary>
    public bool bAutoLogoffUser
    {
      get
      {
        return m_bAutoLogoffUser;
      }
      private set
      {
        m_bAutoLogoffUser = value;
      }
    }

    /// <summary>
    /// For anonymous logins, Login overwrites this with the user name of the client it received.
    /// VerifyCredentials compares against this value without regard to case.
    /// </summary>
    public String LoginUserName
    {
      get
      {
        return m_sLogin;
      }
      internal set
      {
        m_sLogin = value;
      }
    }

    /// <summary>
    /// VerifyCredentials compares this exactly, so case matters. Anonymous logins replace it with
    /// the client's password.
    /// </summary>
    public String LoginUserPassword
    {
      get
      {
        return m_sPassword;
      }
      internal set
      {
        m_sPassword = value;
      }
    }

    /// <summary>
    /// When this is non-empty, Login accepts an empty user name.
    /// </summary>
    internal string LoginUserAnonymousHintData
    {
      get
      {
        return m_sAnonymousHintData;
      }
      private set
      {
        m_sAnonymousHintData = value;
      }
    }

    public String LoginUCServer
    {
      get
      {
        return m_sUCServer;
      }
      private set
      {
        m_sUCServer = value;
      }
    }

    internal int _UCServerPort
    {
      get
      {
        return m_iPort;
      }
      private set
      {
        m_iPort = value;
      }
    }

    /// <summary>
    /// Login sets this value. ANONYMOUS makes Login ask ClientManager for an anonymous client
    /// instead of a normal one.
    /// </summary>
    internal E_AUTHENTIFICATION_TYPE _eAuthentificationType
    {
      get
      {
        return m_eAuthentificationType;
      }
      set
      {
        m_eAuthentificationType = value;
      }
    }

    internal E_TLSSecurityOption _TlsSecurityOption
    {
      get
      {
        return m_TlsSecurityOption;
      }
      private set
      {
        m_TlsSecurityOption = value;
      }
    }

    /// <summary>
    /// Returns false before login, because there is no client yet.
    /// </summary>
    public bool IsAnonymousUser
    {
      get
      {
        if (_Client == null)
          return false;

        return _Client.IsAnonymousClient;
      }
    }
    public String PresenceDomain
    {
      get
      {
        if (String.IsNullOrEmpty(sContactId))
          return String.Empty;

        string sWork = sContactId.ToLower().Trim();

        if (sWork.IndexOf("sip:") >= 0)
          sWork = sWork.Replace("sip:", "");

        int iAtPos = sWork.IndexOf("@");
        if (iAtPos >= 0)
          sWork = sWork.Substring(iAtPos + 1);

        return sWork;
      }
    }

    /// <summary>
    /// These three version properties read the client directly, so they need a completed Login.
    /// </summary>
    public String UCServerVersion
    {
      get
      {
        return _Client.ServerVersion;
      }
    }

    public String UCServerProductVersion
    {
      get
      {
        return _Client.ServerProductVersion;
      }
    }

    public ENETCTIVERSION UCServerProtocolVersion
    {
      get
      {
        return (ENETCTIVERSION)_Client.ServerProtocolVersion;
      }
    }

    /// <summary>
    /// The constructor replaces an empty GUID with the assembly GUID, so this is never Guid.Empty
    /// once construction is done.
    /// </summary>
    public System.Guid DeviceIdentifier
    {
      get
      {
        return m_deviceIdentifier;
      }
      private set
      {
        m_deviceIdentifier = value;
      }
    }

    public string DeviceName
    {
      get
      {
        return m_sDeviceName;
      }
      private set
      {
        m_sDeviceName = value;
      }
    }

    public string ObjectIdentifier
    {
      get
      {
        return m_ObjectIdentifier;
      }
      private set
      {
        m_ObjectIdentifier = value;
      }
    }

    internal E_CLIENTAPPID ClientAppId
    {
      get
      {
        return m_oClientAppId;
      }
      private set
      {
        m_oClientAppId = value;
      }
    }

    /// <summary>
    /// Empty before login. This id feeds PresenceDomain, ToLogString, and the contact and user
    /// fields of the absent-state and note requests below.
    /// </summary>
    public String sContactId
    {
      get
      {
        if (_Client == null)
        {
          return String.Empty;
        }

        return _Client._sContactId;
      }
    }

    /// <summary>
    /// This value is handed straight through to the client, so reading or writing it before Login
    /// fails.
    /// </summary>
    public int iMaxFunctionWaitTimeout
    {
      get
      {
        return _Client._iMaxInvokeWait;
      }
      set
      {
        _Client._iMaxInvokeWait = value;
      }
    }

    /// <summary>
    /// Logs the user and throws a plain Exception when either the client or its connection is
    /// missing. It never returns null for those cases.
    /// </summary>
    public UCAddressInformation stUCAddressInformation
    {
      get
      {
        if (_Client == null)
        {
          m_Log.Error("_Client is null: {0}", this.ToLogString());
          throw new Exception("_Client is null");
        }
        if (_Client._Connection == null)
        {
          m_Log.Error("_Client._Connection is null: {0}", this.ToLogString());
          throw new Exception("_Client._Connection is null");
        }
        return _Client._Connection.ucAddressInformation;
      }
    }

    /// <summary>
    /// Subscribers to MyContactChange get a clone of the user's own contact, made by GetMyContact,
    /// rather than the contact object the client raised.
    /// </summary>
    public delegate void MyContactEvent(Contact o, MyContactChangeArgs e);

    public event EventHandler ConnectionEstablish;
    public event EventHandler ConnectionLost;
    /// <summary>
    /// Raised only for event types that are not listed in EventFilter, and only after GetEvents has
    /// subscribed this user to the client's contact controller.
    /// </summary>
    public event MyContactEvent MyContactChange;

    /// <summary>
    /// Chains with an empty GUID, an empty name and an empty object id, so the main constructor
    /// fills in the assembly GUID, a generated device name and a hashed object id.
    /// </summary>
    public User()
      :this(Guid.Empty, string.Empty, E_CLIENTAPPID.MOBILE_SDK, String.Empty)
    {
    }

    /// <summary>
    /// A random id per instance, exposed as Id. The main constructor hashes it to make the default
    /// ObjectIdentifier.
    /// </summary>
    private Guid              m_id = Guid.NewGuid();
    /// <summary>
    /// Gives a new user 30 seconds before it becomes due. The value matches the default of
    /// UpdateUserLifeTime.
    /// </summary>
    internal DateTime         m_dtObjectDestroy = DateTime.UtcNow.AddSeconds(30); 
    String                    m_sLogin = "";
    String                    m_sPassword = "";
    String                    m_sAnonymousHintData = string.Empty;
    String                    m_sUCServer = "";
    int                       m_iPort = Constants.UCServerDefaultPort;
    E_TLSSecurityOption       m_TlsSecurityOption = E_TLSSecurityOption.TLS_Secured;
    Guid                      m_deviceIdentifier = Guid.Empty;
    String                    m_sDeviceName = string.Empty;
    String                    m_ObjectIdentifier = string.Empty;
    /// <summary>
    /// Static, so every User shares one logger.
    /// </summary>
    static Logger             m_Log = LogManager.GetCurrentClassLogger();
    E_CLIENTAPPID             m_oClientAppId = E_CLIENTAPPID.MOBILE_SDK;

    public User(System.Guid deviceIdentifier, String deviceName, E_CLIENTAPPID clientAppId, String objectIdentifier, bool server2Server = false)
    {
      // Every lock in this class uses this object, and both constructors pass through here.
      _syncroot = new object();
      m_filterEvents = new FilterEvents<MyContactChangeEventType>();

      if (deviceIdentifier.Equals(Guid.Empty))
      {
        deviceIdentifier = JallavikVersionInformation.GetAssemblyGUID();
      }

      this.DeviceIdentifier = deviceIdentifier;
      this.ClientAppId       = clientAppId;

      // Wenn die Id nicht gesetzt ist, erzeugen wir eine zufällige Id ...
      if (String.IsNullOrWhiteSpace(objectIdentifier))
      {
        // Field initializers run before the constructor body, so m_id is already set when it is
        // hashed here.
        this.ObjectIdentifier = StringManipulation.ToSHA1Hash(this.m_id.ToString());
      }
      else
      {
        this.ObjectIdentifier = objectIdentifier;
      }

      // Wenn der Gerätename nicht gesetzt ist ...
      if (String.IsNullOrWhiteSpace(deviceName))
      {
        for (;;)
        {
          if (clientAppId == E_CLIENTAPPID.MOBILE_SDK)
          {
            string       sAppName;
            Version      oVersion;

            sAppName = JallavikVersionInformation.GetAssemblyFullQualifier();
            oVersion = JallavikVersionInformation.GetFileVersionInformation();
            deviceName = string.Format("{0}-({1}.{2}.{3}.{4})", sAppName,
                                                                oVersion.Major,
                                                                oVersion.Minor,
                                                                oVersion.Build,
                                                                oVersion.Revision);
            break;
          }

          // This line reads ObjectIdentifier, so that property has to be assigned above, before
          // the device name is built.
          deviceName = string.Format("{0}-{1}", clientAppId.ToUpperTrimmedString(), this.ObjectIdentifier);
          break;
        }

        this.DeviceName = deviceName;
      }
      else
        this.DeviceName = deviceName;

      _bServer2Server = server2Server;

      if (m_Log.IsDebugEnabled)
        m_Log.Debug("**** USER created {0}", this.ToLogString());
    }

    /// <summary>
    /// lError starts at -13 and becomes 0 only when every check passes. The port and password have
    /// to match exactly, while the login name and the server name are compared without regard to
    /// case. So "USER" on "SRV.example.org" matches a stored "user" on "srv.example.org" if the
    /// port and password are the same.
    /// </summary>
    internal bool VerifyCredentials(String sLogin, String sPassword, String sUCServer, int iPort, out long lError)
    {
      lError = -13;
      if (!_UCServerPort.Equals(iPort))
        return false;
      if (!LoginUserPassword.Equals(sPassword))
        return false;
      if (!LoginUserName.Equals(sLogin, StringComparison.InvariantCultureIgnoreCase))
        return false;
      if (!LoginUCServer.Equals(sUCServer, StringComparison.InvariantCultureIgnoreCase))
        return false;

      lError = 0;
      return true;
    }

    /// <summary>
    /// Does nothing before login or while the client has no contact controller. Each call adds one
    /// more subscription of the same handler, and Dispose removes one.
    /// </summary>
    public void GetEvents()
    {
      if (m_Log.IsDebugEnabled)
        m_Log.Debug("GetEvents called: {0}", this.ToLogString());

      if (_Client == null)
      {
        if (m_Log.IsDebugEnabled)
          m_Log.Debug("Client is Null:{0}", this.ToLogString());

        return;
      }
      if (_Client._MyContactController == null)
      {
        if (m_Log.IsDebugEnabled)
          m_Log.Debug("_MyContactController is Null{0}", this.ToLogString());
        return;
      }

      if (m_Log.IsDebugEnabled)
        m_Log.Debug("Subscribe to _Client._MyContactController.MyContactChangesEvent Event {0}", this.ToLogString());

      _Client._MyContactController.MyContactChangesEvent += MyContactChangesEvent;
    }

    /// <summary>
    /// The nested reads and writes of LastError lock _syncroot again on the same thread. That is
    /// allowed because Monitor locks are re-entrant.
    /// </summary>
    public void ClearLastError()
    {

      lock (_syncroot)
      {

        if (this.LastError != null)
        {
          if (m_Log.IsDebugEnabled)
            m_Log.Debug("ClearLastError called: {0}", this.ToLogString());

          LastError = null;
        }
      }
    }

    /// <summary>
    /// The event-session methods forward to the client's event store. Without a client they return
    /// null or false instead of throwing.
    /// </summary>
    public ClientEventSession GetEventSession(Guid eventSessionID, int iSessionLifeTimeSec = 0)
    {
      if (_Client == null)
        return null;

      return _Client._ClientEventStore.GetEventSession(eventSessionID, iSessionLifeTimeSec);
    }
    public ClientEventSession CreateEventSession(int nDefaultSessionLifeTimeSec = 60)
    {
      if (_Client == null)
        return null;

      return _Client._ClientEventStore.CreateEventSession(nDefaultSessionLifeTimeSec);
    }
    public bool RemoveEventSession(Guid eventSessionID)
    {
      if (_Client == null)
        return false;

      return _Client._ClientEventStore.RemoveEventSession(eventSessionID);
    }

    internal bool GetHasEventSession()
    {
      if (_Client == null)
        return false;

      return _Client._ClientEventStore.GetHasEventSession();
    }

    /// <summary>
    /// Null before login.
    /// </summary>
    public ClientEventStorage EventStore
    {
      get
      {
        if (_Client != null)
        {

          return _Client._ClientEventStore;
        }

        return null;
      }

    }

    /// <summary>
    /// Reports a lost connection when there is no client at all, or when the client's status is
    /// E_STATUSTYP_ERROR.
    /// </summary>
    public bool bConnectionLost
    {
      get
      {
        if (_Client == null)
          return true;

        return _Client.eConnectionStatus == Jallavik.Shared.Common.E_STATUSTYP.E_STATUSTYP_ERROR;
      }
    }

    /// <summary>
    /// Reads false and ignores writes while there is no client.
    /// </summary>
    public bool bStoreEvents
    {
      get
      {
        return _Client != null && _Client._bStoreEvents;
      }
      set
      {
        if (_Client != null)
          _Client._bStoreEvents = value;
      }
    }


    public Guid Id
    {
      get
      {
        return m_id;
      }
    }

    /// <summary>
    /// Change types added to this filter never reach MyContactChange, because MyContactChangesEvent
    /// checks it before raising.
    /// </summary>
    public FilterEvents<MyContactChangeEventType> EventFilter
    {
      get
      {
        return m_filterEvents;
      }
    }

    public bool bHasError
    {
      get
      {
        return (LastError != null);
      }
    }


    #region -Instanzen

    /// <summary>
    /// Each controller property builds its object on first read and caches it in a volatile field.
    /// Admin, Appointments and Activities are only constructed, while the later controllers also
    /// call GetEvents as they are built.
    /// </summary>
    public Admin.Admin Admin
    {
      get
      {
        if (m_Admin == null)
        {
          lock (_syncroot)
          {
            m_Admin = new Admin.Admin(this);
          }
        }

        return m_Admin;
      }
    }

    public Appointments Appointments
    {
      get
      {
        if (m_Appointments == null)
        {
          lock (_syncroot)
          {
            m_Appointments = new Appointments(this);
          }
        }

        return m_Appointments;
      }
    }

    public Activity Activities
    {
      get
      {
        if (m_Activities == null)
        {
          lock (_syncroot)
          {
            m_Activities = new Activity(this);
          }
        }

        return m_Activities;
      }
    }

    public ServerSettings ServerSettings
    {
      get
      {
        if (m_ServerSettings == null)
        {
          lock (_syncroot)
          {
            m_ServerSettings = new ServerSettings(this);
            m_ServerSettings.GetEvents();
          }
        }

        return m_ServerSettings;
      }
    }

    /// <summary>
    /// Logoff's CleanupControllers cleans this controller up but keeps it cached, so a read after
    /// Logoff returns the same instance.
    /// </summary>
    public Contacts Contacts
    {
      get
      {
        if (m_Contacts == null)
        {
          lock (_syncroot)
          {
            m_Contacts = new Contacts(this);
            m_Contacts.GetEvents();

            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetEvents for Contact: {0}", this.ToLogString());
          }
        }

        return m_Contacts;
      }
    }

    public ClientCapabilities Capabilities
    {
      get
      {
        if (m_ClientCapabilities == null)
        {
          lock (_syncroot)
          {
            m_ClientCapabilities = new ClientCapabilities(this);
            m_ClientCapabilities.GetEvents();

            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetEvents for ClientCapabilities: {0}", this.ToLogString());
          }
        }

        return m_ClientCapabilities;
      }
    }

    public ContactStatus ContactStatus
    {
      get
      {
        if (m_ContactStatus == null)
        {
          lock (_syncroot)
          {
            m_ContactStatus = new ContactStatus(this);
            m_ContactStatus.GetEvents();

            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetEvents for ContactStatus: {0}", this.ToLogString());
          }
        }

        return m_ContactStatus;
      }
    }

    public Journal Journal
    {
      get
      {
        if (m_Journal == null)
        {
          lock (_syncroot)
          {
            m_Journal = new Journal(this);
            m_Journal.GetEvents();

            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetEvents for Journal: {0}", this.ToLogString());
          }
        }

        return m_Journal;
      }
    }

    public Tasks Tasks
    {
      get
      {
        if (m_Tasks == null)
        {
          lock (_syncroot)
          {
            m_Tasks = new Tasks(this);
            m_Tasks.GetEvents();

            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetEvents for Tasks: {0}", this.ToLogString());
          }
        }

        return m_Tasks;
      }
    }

    public Lines PhoneLines
    {
      get
      {
        if (m_Lines == null)
        {
          lock (_syncroot)
          {
            m_Lines = new Lines(this);
            m_Lines.GetEvents();

            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetEvents for PhoneLines: {0}", this.ToLogString());
          }
        }

        return m_Lines;
      }
    }

    public Conversation Conversation
    {
      get
      {
        if (m_Conversation == null)
        {
          lock (_syncroot)
          {
            m_Conversation = new Conversation(this);
            m_Conversation.GetEvents();

            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetEvents for Conversation: {0}", this.ToLogString());
          }
        }

        return m_Conversation;
      }
    }

    public AVCall AVCall
    {
      get
      {
        if (m_avCall == null)
        {
          lock (_syncroot)
          {
            m_avCall = new AVCall(this);
            m_avCall.GetEvents();

            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetEvents for AVCall: {0}", this.ToLogString());
          }
        }
        return m_avCall;
      }
    }

    public ClientContent ClientContent
    {
      get
      {
        if (m_ClientContent == null)
        {
          lock (_syncroot)
          {
            m_ClientContent = new ClientContent(this);
            m_ClientContent.GetEvents();

            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetEvents for ClientContent: {0}", this.ToLogString());
          }
        }

        return m_ClientContent;
      }
    }

    internal ClientContentXML ClientContentXML
    {
      get
      {
        if (m_ClientContentXML == null)
        {
          lock (_syncroot)
          {
            m_ClientContentXML = new ClientContentXML(this);
            m_ClientContentXML.GetEvents();

            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetEvents for ClientContentXML: {0}", this.ToLogString());
          }
        }

        return m_ClientContentXML;
      }
    }

    /// <summary>
    /// Nothing is constructed here. The client's own dynamic-rights controller is cached instead,
    /// so a client has to be present at the first read.
    /// </summary>
    public IDynamicRightProvider DynamicRightsProvider
    {
      get
      {
        if (m_DynamicRightProvider == null)
        {
          lock (_syncroot)
          {
            m_DynamicRightProvider = _Client._DynamicRightsController;

            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetEvents for DynamicRightProvider: {0}", this.ToLogString());
          }
        }

        return m_DynamicRightProvider;
      }
    }

    #endregion

    #region -Privat

    /// <summary>
    /// Assigned in the constructor and used by every lock statement in this class.
    /// </summary>
    readonly object _syncroot;
    bool                                    m_bServer2Server;
    bool                                    m_bAutoLogoffUser;
    E_AUTHENTIFICATION_TYPE                 m_eAuthentificationType;
    ErrorInfo                               m_LastError;
    FilterEvents<MyContactChangeEventType>  m_filterEvents;
    bool                                    m_bObjectStopped;
    /// <summary>
    /// Created anew by each AskServerForRightChallenge call that contacts the server, and set by
    /// GetMyRightChallengeRequests when the awaited event arrives.
    /// </summary>
    System.Threading.AutoResetEvent waitEvent;
    Client                                  m_oClient;

    private volatile Admin.Admin m_Admin;
    private volatile Appointments m_Appointments;
    private volatile Activity m_Activities;

    private volatile ServerSettings m_ServerSettings;

    private volatile Contacts m_Contacts;
    private volatile ClientCapabilities m_ClientCapabilities;
    private volatile ContactStatus m_ContactStatus;
    private volatile Journal m_Journal;
    private volatile Tasks m_Tasks;
    private volatile Lines m_Lines;
    private volatile Conversation m_Conversation;
    private volatile AVCall m_avCall;
    private volatile ClientContent m_ClientContent;
    private volatile ClientContentXML m_ClientContentXML;
    private volatile IDynamicRightProvider m_DynamicRightProvider;
    #endregion

    /// <summary>
    /// The contact passed in is ignored. A fresh clone taken under the controller's contact lock is
    /// handed on instead, so subscribers never share the controller's live object.
    /// </summary>
    private void MyContactChangesEvent(Contact o, MyContactChangeArgs e)
    {
      Contact          hlpContact = GetMyContact();
      if (m_Log.IsDebugEnabled)
        m_Log.Debug("MyContactChangesEvent: [{0}] ({1}) {2}", e.EventType.ToString(), hlpContact.sContactId, this.ToLogString());

      if (m_filterEvents.Contains(e.EventType) == false)
      {

        OnMyContactChanges(hlpContact, e);
      }
    }

    /// <summary>
    /// Walks the invocation list one delegate at a time, so an exception in one subscriber is
    /// logged and the rest still run. A target that implements ISynchronizeInvoke and needs an
    /// invoke is called synchronously on its own thread, which blocks until it returns.
    /// </summary>
    private void OnMyContactChanges(Contact o, MyContactChangeArgs e)
    {
      MyContactEvent handler = this.MyContactChange;
      if (handler != null)
      {
        if (m_Log.IsDebugEnabled)
          m_Log.Debug("OnMyContactChanges: perform event invocation list!: {0}", this.ToLogString());

        // Event aufrufen
        foreach (MyContactEvent del in handler.GetInvocationList())
        {
          var isi = del.Target as ISynchronizeInvoke;

          try
          {
            // wird ein invoke aufruf benötigt
            if ((isi != null) && isi.InvokeRequired)
            {
              isi.Invoke(del, new object[] { o, e });
            }
            else
            {
              del(o, e);
            }

          }
          catch (Exception exception)
          {
            m_Log.ErrorException("OnMyContactChanges " + ToLogString(), exception);
          }
        }
      }
      else
      {
        if (m_Log.IsDebugEnabled)
          m_Log.Debug("OnMyContactChanges: Kein Event abonniert! {0}", this.ToLogString());
      }
    }

    /// <summary>
    /// Relays the client's connection event as this user's own, with this user as the sender. Login
    /// subscribes it only when it has just created the client.
    /// </summary>
    private void ServerConnectionEstablish(object sender, EventArgs e)
    {
      OnConnectionEstablish();
    }

    void OnConnectionEstablish()
    {
      EventHandler handler = ConnectionEstablish;
      if (handler != null)
        handler(this, new EventArgs());
    }
    private void ServerConnectionLost(object sender, EventArgs e)
    {
      OnConnectionLost();
    }

    void OnConnectionLost()
    {
      EventHandler handler = ConnectionLost;
      if (handler != null)
        handler(this, new EventArgs());
    }

    /// <summary>
    /// Uses SIMPLE_CRYPT authentication with no anonymous hint data.
    /// </summary>
    public bool Login(String sLogin, String sPassword, String sUCServer, int iPort, E_TLSSecurityOption tlsSecurityOption = E_TLSSecurityOption.TLS_Secured, bool autoLogoffUser = false)
    {
      return Login(sLogin, sPassword, "", sUCServer, iPort, E_AUTHENTIFICATION_TYPE.SIMPLE_CRYPT, tlsSecurityOption, autoLogoffUser);
    }

    /// <summary>
    /// Uses the current Windows account name as the login name and passes no password. Returns
    /// false without touching LastError if no identity is available.
    /// </summary>
    public bool Login(String sUCServer, int iPort)
    {
      WindowsIdentity oIdentity = WindowsIdentity.GetCurrent();
      if (oIdentity != null)
      {
        var name = oIdentity.Name;

        return this.Login(sUCServer, iPort, name);
      }

      return false;
    }

    /// <summary>
    /// Selects WINUSER authentication with an empty password, TLS_Secured, and no auto logoff.
    /// </summary>
    public bool Login(String sUCServer, int iPort, String sUserName)
    {
      return Login(sUserName, "", "", sUCServer,
                   iPort, E_AUTHENTIFICATION_TYPE.WINUSER, E_TLSSecurityOption.TLS_Secured, false);
    }

    /// <summary>
    /// Stores every login parameter first, because ClientManager reads them from this user when it
    /// looks up or creates a client. An earlier error left in LastError is cleared first, so this
    /// call returns true only when it records no error of its own.
    /// </summary>
    public bool Login(String sLogin, String sPassword,
                      String sAnonymousHintData,
                      String sUCServer,
                      int iPort = Constants.UCServerDefaultPort,
                      E_AUTHENTIFICATION_TYPE authentificationType = E_AUTHENTIFICATION_TYPE.SIMPLE_CRYPT,
                      E_TLSSecurityOption tlsSecurityOption = E_TLSSecurityOption.TLS_Secured,
                      bool autoLogoffUser = false)
    {
      LoginUserName = sLogin;
      LoginUserPassword = sPassword;
      LoginUCServer = sUCServer;
      _UCServerPort = iPort;
      this.LoginUserAnonymousHintData = sAnonymousHintData;
      _eAuthentificationType = authentificationType;
      _TlsSecurityOption = tlsSecurityOption;
      this.bAutoLogoffUser = autoLogoffUser;
      ClearLastError();

      if (m_Log.IsDebugEnabled)
        m_Log.Debug("UserLogin Start {0}", this.ToLogString());

      // The login is rejected only when both the name and the hint are blank. An anonymous login
      // with an empty name but a non-empty hint goes on.
      if (String.IsNullOrWhiteSpace(LoginUserName) && String.IsNullOrWhiteSpace(this.LoginUserAnonymousHintData))
      {
        if (m_Log.IsDebugEnabled)
          m_Log.Debug("Username and anonymoushintdata is empty - return false {0}", this.ToLogString());

        this.LastError = new ErrorInfo(-13, -1002, "The username is empty!", E_ERRORSOURCE.E_ERRORSOURCE_LOCAL);
        return false;
      }
      if (String.IsNullOrWhiteSpace(LoginUCServer))
      {
        if (m_Log.IsDebugEnabled)
          m_Log.Debug("UCServername is empty - return false {0}", this.ToLogString());

        this.LastError = new ErrorInfo(-13, -1000, "The UCServername is empty!", E_ERRORSOURCE.E_ERRORSOURCE_LOCAL);
        return false;
      }

      // The client lookup, any creation and the assignment all happen under _syncroot, so two
      // concurrent Login calls on this user cannot interleave here.
      lock (_syncroot)
      {
        bool bClientCreated     = false;
        bool bAnonymousClient   = (_eAuthentificationType == E_AUTHENTIFICATION_TYPE.ANONYMOUS);
        ClientManager oManager  = ClientManager.Instance;
        Client newClient = null;

        if (m_Log.IsDebugEnabled)
          m_Log.Debug("try GetActiveClient {0}", this.ToLogString());

        // First we look if we have a client for this user with valid login ...
        ErrorInfo oClientError;
        // When an active client is reused, bClientCreated stays false. Event subscription and the
        // dynamic-rights reload below are then skipped for that client.
        if (!oManager.GetActiveClient(this, out newClient, out oClientError))
        {// sonst erzeugen wir einen neuen Client ...

          if (oClientError != null)
            if (m_Log.IsDebugEnabled)
              m_Log.Debug("GetActiveClient Failed {0} {1}", oClientError.sError, this.ToLogString());

          // Now we create a new client ...
          if (bAnonymousClient)
            bClientCreated = oManager.CreateNewAnonymousClient(this, out newClient, out oClientError);
          else
            bClientCreated = oManager.CreateNewClient(this, out newClient, out oClientError);
          
          // If creation fails and no error object comes back, this returns false and LastError
          // stays null.
          if (!bClientCreated || newClient == null)
          {

            if (oClientError != null)
            {
              m_Log.Warn("UserLogin Failed Client is null {0} {1}", oClientError.sError, this.ToLogString());
              this.LastError = oClientError;
              return false;
            }
            else
            {
              m_Log.Warn("UserLogin Failed Client is null {0}", this.ToLogString());
              return false;
            }
          }

        }

        // Das Speichern & Zusammenfassen in eine Funktion als auch das Event abmelden wäre besser und schöner, allerdings haben 
        // wir stets das Problem das wir immer wieder in anderen Prozeduren/Klassen auf diese Membervariablen zugreifen, und ich nicht überall ein lock 
        // hinzufügen möchte...! Hin, oder her...

        if (this.bHasError == false)
        {
          // Copies the credentials of the client's anonymous account into this user, so later
          // VerifyCredentials calls compare against them.
          if (bAnonymousClient)
          {
            this.LoginUserName = newClient.sUserName;
            this.LoginUserPassword = newClient.sPassword;
          }

          if (_Client != null)
          {
            if (m_Log.IsDebugEnabled)
              m_Log.Debug("UserLogin Replace Client {0} with {1} {2}", this._Client.ToLogString(), newClient.ToLogString(), this.ToLogString());
          }
          else
          {
            if (m_Log.IsDebugEnabled)
              m_Log.Debug("UserLogin Replace Client null with {0} {1}", newClient.ToLogString(), this.ToLogString());
          }

          // The new client replaces any earlier one without unhooking that one's events here.
          _Client = newClient;
          _Client.UpdateClientLifeTime(30);
          if (bClientCreated)
          {
            _Client.ConnectionLost        += ServerConnectionLost;
            _Client.ConnectionEstablish   += ServerConnectionEstablish;

            // reload Dynamic Rights
            _Client._DynamicRightsController.ReloadDynamicRightsFromServer(out oClientError);

            // Whatever error object the rights reload returns becomes LastError. A failed reload
            // therefore makes Login return false even though _Client is already set.
            this.LastError = oClientError;
          }

          if (m_Log.IsDebugEnabled)
            m_Log.Debug("UserLogin Successfull {0} - {1}", this._Client.ToLogString(), this.ToLogString());
        }
      }

      return (this.bHasError == false);
    }

    /// <summary>
    /// Does not contact the client. Negative delays are clamped to 0, the flag is set, and the
    /// deadline is moved, so CheckObjectDestroy turns true once the delay has passed. This overload
    /// always returns true unless something throws.
    /// </summary>
    public bool Logoff(int outLogoffAfterSeconds)
    {
      lock(_syncroot)
      {
        if (m_Log.IsDebugEnabled)
          m_Log.Debug("LogOff delayed in {0} seconds [{1}] [{2}]", outLogoffAfterSeconds, this.ToLogString(), this._Client.ToLogString());

        if (outLogoffAfterSeconds <= 0)
          outLogoffAfterSeconds = 0;

        ClearLastError();
        bAutoLogoffUser = true;
        UpdateUserLifeTime(outLogoffAfterSeconds);
        return true;
      }
    }

    /// <summary>
    /// The flag and a one-second deadline are set before the null check, so the user becomes due
    /// even when no client exists and false is returned.
    /// </summary>
    public bool Logoff()
    {
      lock (_syncroot)
      {
        if (m_Log.IsDebugEnabled)
          m_Log.Debug("LogOff {0}", this.ToLogString());

        ClearLastError();
        bAutoLogoffUser = true;
        UpdateUserLifeTime(1);

        if (_Client == null)
        {
          m_Log.Warn("Client is Null {0}", this.ToLogString());
          return false;
        }

        if (m_Log.IsDebugEnabled)
          m_Log.Debug("Logoff [{0}]-[{1}]", _Client.ToLogString(), this.ToLogString());

        bool returnVal;
        try
        {
          // After cleanup the client is checked again. Only when it has gone does LastError get
          // the -13/-1004 error.
          CleanupControllers();

          if (_Client == null)
          {
            m_Log.Error("* * * LogOff Failed - Client is null! {0}", ToLogString());
            this.LastError = new ErrorInfo(-13, -1004, "Not Logtin", E_ERRORSOURCE.E_ERRORSOURCE_LOCAL);
            return false;
          }

          returnVal = true;
        }
        catch (Exception oException)
        {
          m_Log.ErrorException("Logoff failed " + ToLogString(), oException);
          returnVal = false;
        }
        return returnVal;
      }

    }

    /// <summary>
    /// Cleans up nine controllers in a fixed order inside a single try block, so an exception stops
    /// the ones that follow. Journal, Tasks, Admin, Appointments and Activities are not cleaned,
    /// and every controller stays cached.
    /// </summary>
    private void CleanupControllers()
    {
      try
      {
        if (m_Log.IsDebugEnabled)
          m_Log.Debug("CleanupControllers {0}", ToLogString());

        if (m_Contacts != null)
          m_Contacts.CleanUp();
        if (m_ContactStatus != null)
          m_ContactStatus.CleanUp();
        if (m_ClientContent != null)
          m_ClientContent.CleanUp();
        if (m_Conversation != null)
          m_Conversation.CleanUp();
        if (m_avCall != null)
          m_avCall.CleanUp();
        if (m_Lines != null)
          m_Lines.CleanUp();
        if (m_ClientCapabilities != null)
          m_ClientCapabilities.CleanUp();
        if (m_ClientContentXML != null)
          m_ClientContentXML.CleanUp();
        if (m_ServerSettings != null)
          m_ServerSettings.CleanUp();

      }
      catch (Exception exception)
      {
        m_Log.ErrorException("CleanupControllers failed " + ToLogString(), exception);
      }
    }

    public bool SetMyAbsentState(E_ABSENTSTATE eAbsentState)
    {
      // The own contact id fills both the user name and the contact id of the request.
      var state      = new AbsentState
                       {
                         eAbsentState = eAbsentState,
                         sUsername    = this.sContactId,  // zum Absender gehört auch der Username welcher verwendet wird
                         sContactId   = this.sContactId,
                       };
      ErrorInfo error;
      var returnVal = this._Client._MyContactController.SetAbsentState(state, out error);

      // LastError is written only on failure, so a success leaves any earlier error in place.
      if (returnVal == false)
        this.LastError = error;

      return returnVal;
    }

    /// <summary>
    /// Unlike the enum overload, an exception here is logged and false is returned.
    /// </summary>
    public bool SetMyAbsentState(AbsentState absentState)
    {
      if (m_Log.IsDebugEnabled)
        m_Log.Debug("{0}", this.ToLogString());

      bool returnVal=false;
      try
      {
        ErrorInfo error;
        returnVal = this._Client._MyContactController.SetAbsentState(absentState, out error);

        if (returnVal == false)
          this.LastError = error;

        return returnVal;
      }
      catch (Exception exception)
      {
        m_Log.ErrorException("Fehler " + ToLogString(), exception);
      }
      
      return returnVal;
    }
    
    /// <summary>
    /// absentState is null at the start and stays null if the call throws, and the method then
    /// returns false.
    /// </summary>
    public bool GetMyAbsentState(out AbsentState absentState)
    {
      if (m_Log.IsDebugEnabled)
        m_Log.Debug("{0}", this.ToLogString());

      bool returnVal = false;
      absentState = null;

      try
      {
        ErrorInfo error;
        returnVal = this._Client._MyContactController.GetAbsentState(null, out absentState, out error);

        if (returnVal == false)
          this.LastError = error;

        return returnVal;
      }
      catch (Exception exception)
      {
        m_Log.ErrorException("Fehler " + ToLogString(), exception);
      }

      return returnVal;
    }


    public bool ResetAbsentState()
    {
      ErrorInfo error;
      var returnVal = this._Client._MyContactController.ResetAbsentState(this.sContactId, out error);

      if (returnVal == false)
        this.LastError = error;

      return returnVal;
    }

    public bool SetIdleState(E_CONTACT_STATE_PRIMARY lIdleState)
    {
      ErrorInfo error;
      var returnVal = this._Client._MyContactController.SetIdleState(this.sContactId, lIdleState, out error);

      if (returnVal == false)
        this.LastError = error;

      return returnVal;
    }

    public bool SetMyCustomNote(String sNote)
    {
      var note = new CustomNote
      {
        sContactID    = this.sContactId,
        sUsername     = this.sContactId,
        sNote         = sNote
      };

      ErrorInfo error;
      var returnVal = this._Client._MyContactController.SetCustomNote(note, out error);
      if (returnVal == false)
        this.LastError = error;

      return returnVal;
    }


    /// <summary>
    /// Locks the controller's contact object, the same object GetMyContact locks while cloning, so
    /// a clone never runs in the middle of this rights update.
    /// </summary>
    public bool SetMyDynamicRights(List<UserDynamicRights> userDynamicRights)
    {
      ErrorInfo error;

      lock (_Client._MyContactController._Contact)
      {
        var returnVal = this._Client._MyContactController.SetMyDynamicRights(this.sContactId, userDynamicRights, out error);

        if (returnVal == false)
          this.LastError = error;

        return returnVal;
      }
    }

    /// <summary>
    /// A thrown exception gives an empty list rather than null, so callers can read Count safely.
    /// </summary>
    public List<NetDatabaseContact> GetPresenceRightsChallengeRequests()
    {
      try
      {
        lock (_Client._MyContactController._Contact)
        {
          return _Client._MyContactController.GetPresenceRightsChallengeRequests();
        }

      }
      catch (Exception exception)
      {
        m_Log.ErrorException("GetPresenceRightsChallengeRequests has exception "+ToLogString(), exception);
        return new List<NetDatabaseContact>();
      }

    }

    public bool GetMyDynamicRights(ref List<UserDynamicRights> dynamicUserRights)
    {
      ErrorInfo error;

      lock (_Client._MyContactController._Contact)
      {
        var returnVal = this._Client._MyContactController.GetMyDynamicRights(ref dynamicUserRights, out error);

        if (returnVal == false)
          this.LastError = error;

        return returnVal;
      }
    }

    /// <summary>
    /// Returns the cached challenge list at once when it is non-empty and no request is forced.
    /// Otherwise it subscribes a temporary handler, asks the server, and waits up to
    /// millisecondsTimeout milliseconds. Example: with 5000 and no matching event, it logs a
    /// timeout after 5 s and still returns true with an empty list. False means the request itself
    /// failed. If MY_PRESENCE_RIGHTS_CHALLENGE is in EventFilter, or GetEvents was never called,
    /// the signal cannot arrive.
    /// </summary>
    public bool AskServerForRightChallenge(int millisecondsTimeout, bool forceServerRequest, out List<NetDatabaseContact> rightChallengeRequestList)
    {
      rightChallengeRequestList = GetPresenceRightsChallengeRequests();
      
      if(rightChallengeRequestList.Count == 0 || forceServerRequest)
      {
        rightChallengeRequestList = new List<NetDatabaseContact>();

        if (m_Log.IsDebugEnabled)
          m_Log.Debug("Subscribe MyContactControllerEvent {0}", ToLogString());

        MyContactChange += GetMyRightChallengeRequests;
        waitEvent = new AutoResetEvent(false);

        // we must inform the server to send his rights ...
        // we do this by using the normal WebService-Interface for sending a setmy right request
        // if there are no right changes at client-side, nothing would be done by the lib, so we would get no response
        if (AskServerForRightChallenge())
        {
          // wait for response ...
          var bVal = waitEvent.WaitOne(millisecondsTimeout);
          if (bVal)
          {
            rightChallengeRequestList = GetPresenceRightsChallengeRequests();
            m_Log.Info("AskServerForRightChallenge request succeeded {0}", ToLogString());
          }
          else
          {
            m_Log.Info("AskServerForRightChallenge request timed out after {0} msec {1}", millisecondsTimeout, ToLogString());
          }
            
          // The temporary handler is removed on both the signalled and the timed-out paths, so
          // repeated calls do not pile up subscriptions.
          MyContactChange -= GetMyRightChallengeRequests;
          return true;
        }
        MyContactChange -= GetMyRightChallengeRequests;
        return false;
      }
      return true;

    }

    /// <summary>
    /// Ignores every other change type and signals only when a wait handle exists.
    /// </summary>
    void GetMyRightChallengeRequests(Contact o, MyContactChangeArgs e)
    {

      if (e.EventType!=MyContactChangeEventType.MY_PRESENCE_RIGHTS_CHALLENGE)
        return;

      if (waitEvent != null)
        waitEvent.Set();
    }

    /// <summary>
    /// Returns false without recording an error when the client has no contact controller. It still
    /// needs a non-null client.
    /// </summary>
    public bool AskServerForRightChallenge()
    {
      if (_Client._MyContactController != null)
      {
        ErrorInfo error;
        var returnVal = this._Client._MyContactController.AskServerForRightChallenge(out error);

        if (returnVal == false)
        {
          this.LastError = error;
          return false;
        }
        else
          return true;
      }

      return false;
    }

    /// <summary>
    /// Returns a clone taken under the contact's lock, or null when the controller is missing or
    /// cloning throws.
    /// </summary>
    public Contact GetMyContact()
    {
      if (m_Log.IsDebugEnabled)
        m_Log.Debug("GetMyContact");

      if (_Client._MyContactController == null)
      {
        m_Log.Error("GetMyContact _Client._MyContactController is null: {0}", this.ToLogString());
        return null;
      }

      try
      {
        lock (_Client._MyContactController._Contact)
        {
          return (Contact)_Client._MyContactController._Contact.Clone();
        }
      }
      catch (Exception exception)
      {
        m_Log.ErrorException("Fehler bei GetMyContact() - return null" + ToLogString(), exception);
        return null;
      }

    }
    public E_STATUSTYP State
    {
      get
      {
        return _Client.eConnectionStatus;
      }
    }

    /// <summary>
    /// Safe to call before login, because sContactId falls back to an empty string. The result
    /// looks like "[User=(id/name) (DevId=guid/MOBILE_SDK-device) (CID=contact)]".
    /// </summary>
    public string ToLogString()
    {
      string ret = string.Format("[User=({0}/{1}) (DevId={2}/{3}-{4}) (CID={5})]",
                                    this.Id,
                                    this.LoginUserName,
                                    this.DeviceIdentifier.ToString(),
                                    this.ClientAppId.ToString(),
                                    this.DeviceName,
                                    this.sContactId);
      return ret;
    }

  }


}
