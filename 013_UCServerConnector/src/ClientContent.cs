using System;
using System.Collections.Generic;
using System.Linq;
using UCServerConnector.Controller;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector
{
  /// <summary>
  /// Forwards calls to the client's content controller for the given user and records any failure
  /// in the user's LastError; on success LastError is left as it was, so a caller must check the
  /// return value before reading it.
  /// </summary>
  public class ClientContent
  {
    private User m_User;
    private static NLog.Logger m_Log = NLog.LogManager.GetCurrentClassLogger();

    #region Events
    internal event UpdateClientContentEvent UpdateClientContent;

    /// <summary>
    /// Must be paired with CleanUp; calling it twice subscribes twice and each change is then
    /// raised twice.
    /// </summary>
    public void GetEvents()
    {
      // Subscribe to the client content change event
      m_User._Client._ClientContentController.UpdateClientContent += new UpdateClientContentEvent(UpdateClientContentControllerEvent);
    }

    internal void CleanUp()
    {
      // Unsubscribe from the client content change event
      m_User._Client._ClientContentController.UpdateClientContent -= new UpdateClientContentEvent(UpdateClientContentControllerEvent);
    }

    private void UpdateClientContentControllerEvent(object o, MyUpdateClientContentArgument e)
    {
      OnUpdateClientContentEvent(e);
    }

    private void OnUpdateClientContentEvent(MyUpdateClientContentArgument e)
    {
      try
      {
        // Copied to a local so an unsubscribe between the null check and the call cannot cause a
        // NullReferenceException.
        var handler = UpdateClientContent;
        if (handler != null)
          handler(this, e);
      }
      catch (Exception ex)
      {
        // Handler exceptions are logged and swallowed so they never reach the controller that
        // raised the change.
        m_Log.Error("Exception within OnUpdateClientContentEvent: {0} at {1}", ex.Message, ex.StackTrace);
      }
    }
    #endregion

    internal ClientContent(User user)
    {
      m_User = user;
    }

    #region Contact operations

    /// <summary>
    /// Modifies an already saved contact.
    /// </summary>
    /// <param name="contact"></param>
    /// <returns></returns>
    public bool ModifyContact(NetDatabaseContact contact)
    {
      ErrorInfo error = null;
      if (!m_User._Client._ClientContentController.ModifyContact(contact, out error))
      {
        m_User.LastError = error;
        return false;
      }

      return true;
    }

    /// <summary>
    /// Add a new contact to the client's database.
    /// </summary>
    /// <param name="contactGroup"></param>
    /// <param name="contact"></param>
    /// <returns></returns>
    public ClientContentContact AddContact(ContactGroup contactGroup, NetDatabaseContact contact)
    {
      ErrorInfo error = null;
      var newContact = m_User._Client._ClientContentController.AddContact(contact, contactGroup, out error);
      // LastError is set when the result is null or an error is reported, so a returned contact
      // can still come with a recorded error.
      if (newContact == null || error != null)
        m_User.LastError = error;

      return newContact;
    }

    public List<ClientContentContact> AddContacts(ContactGroup contactGroup, List<NetDatabaseContact> contacts)
    {
      ErrorInfo error = null;
      var newContacts = m_User._Client._ClientContentController.AddContacts(contacts, contactGroup, out error);
      // Same rule as AddContact: a partial result may be returned together with a recorded error.
      if (newContacts == null || error != null)
        m_User.LastError = error;

      return newContacts;
    }

    /// <summary>
    /// Add a new contact grouo to the client's database.
    /// </summary>
    /// <param name="groupList"></param>
    /// <param name="contactGroup"></param>
    /// <returns></returns>
    public bool AddGroup(ContactGroupList groupList, ref ContactGroup contactGroup)
    {
      ErrorInfo error = null;
      // contactGroup is passed by ref, so the caller's reference may be replaced by the
      // controller.
      bool ret = m_User._Client._ClientContentController.AddGroup(groupList, ref contactGroup, out error);
      if (!ret)
        m_User.LastError = error;

      return ret;
    }

    /// <summary>
    /// Removes the given contact group ..
    /// </summary>
    /// <returns></returns>
    public bool RemoveGroup(ContactGroupList contactGroupList, ContactGroup contactGroup)
    {
      ErrorInfo error = null;
      bool ret = m_User._Client._ClientContentController.RemoveGroup(contactGroupList, contactGroup, out error);
      if (!ret)
        m_User.LastError = error;
      return ret;
    }

    /// <summary>
    /// Modifies the given contact group.
    /// </summary>
    /// <param name="contactGroupList"></param>
    /// <param name="contactGroup"></param>
    /// <returns></returns>
    public bool ModifyGroup(ContactGroupList contactGroupList, ContactGroup contactGroup)
    {
      ErrorInfo error = null;
      bool ret = m_User._Client._ClientContentController.ModifyGroup(contactGroupList, contactGroup, out error);
      if (!ret)
        m_User.LastError = error;

      return ret;
    }

    /// <summary>
    /// Remove the given contact from the all contactgroups of the user.
    /// </summary>
    /// <param name="contactGroups"></param>
    /// <param name="contact"></param>
    /// <returns></returns>
    public bool RemoveContact(List<ContactGroup> contactGroups, ClientContentContact contact)
    {
      ErrorInfo error = null;
      bool ret = m_User._Client._ClientContentController.RemoveContact(contact, contactGroups, out error);
      if (!ret)
        m_User.LastError = error;

      return ret;
    }

    /// <summary>
    /// Remove a contact from a group.
    /// </summary>
    /// <param name="contactGroup"></param>
    /// <param name="contact"></param>
    /// <returns></returns>
    public bool RemoveContact(ContactGroup contactGroup, ClientContentContact contact)
    {
      ErrorInfo error = null;
      bool ret = m_User._Client._ClientContentController.RemoveContact(contact, contactGroup, out error);
      if (!ret)
        m_User.LastError = error;

      return ret;
    }

    /// <summary>
    /// Get all contact groups.
    /// </summary>
    /// <returns></returns>
    public List<ContactGroup> GetGroups()
    {
      List<ContactGroup> groupList = null;
      ErrorInfo error = null;
      groupList = m_User._Client._ClientContentController.GetGroups(out error);
      if (groupList == null)
        m_User.LastError = error;

      return groupList;
    }

    /// <summary>
    /// Gets all group lists.
    /// </summary>
    /// <returns></returns>
    public List<ContactGroupList> GetGroupLists()
    {
      ErrorInfo error;
      var groupList = m_User._Client._ClientContentController.GetGroupList(out error);
      if (groupList == null)
        m_User.LastError = error;

      return groupList;
    }

    /// <summary>
    /// Gets the child groups for the give grouplist.
    /// </summary>
    /// <param name="groupList"></param>
    /// <returns></returns>
    public List<ContactGroup> GetGroups(ContactGroupList groupList)
    {
      ErrorInfo error;
      var listOfChildGroups = m_User._Client._ClientContentController.GetGroups(groupList, out error);

      if (listOfChildGroups == null)
        m_User.LastError = error;
      return listOfChildGroups;
    }

    /// <summary>
    /// Gets the contacts matching the given find options.
    /// </summary>
    /// <param name="netDatabaseFindOptions"></param>
    /// <returns></returns>
    public List<ClientContentContact> GetClientContacts(ClientContactsFindExtendedOptions netDatabaseFindOptions)
    {
      ErrorInfo error;
      var netClientContactList = m_User._Client._ClientContentController.GetClientContacts(m_User.Id, netDatabaseFindOptions, out error);
      if (netClientContactList == null)
        m_User.LastError = error;

      return netClientContactList;
    }

    /// <summary>
    /// No error is recorded here; only the boolean result is returned.
    /// </summary>
    public bool CloneCacheDatas(Guid ToUserGuid, Guid FromUserGuid, Guid eTag)
    {
      return m_User._Client._ClientContentController.CloneCacheDatas(ToUserGuid, FromUserGuid, eTag);
    }

    /// <summary>
    /// Sync contact with the FavoritesSearchResult
    /// </summary>
    /// <param name="clientContactsFindoptions"></param>
    /// <param name="contacts"></param>
    /// <returns></returns>
    public List<ClientContentContact> SyncFavortiesSearchResultWithContact(ClientContactsFindExtendedOptions clientContactsFindoptions, List<Contact> contacts)
    {
      // The group id is cleared so the sync is not limited to one group; the caller's options
      // object is modified.
      clientContactsFindoptions.contactGroupId = null;
      var lstConGroupList = GetGroupLists();
      // The group lists only act as a precondition here; their content is not used, and the error
      // from the sync call is discarded.
      if (lstConGroupList != null) // List Contact Group are fetched
      {
        ErrorInfo error;
        return m_User._Client._ClientContentController.SyncFavortiesSearchResultWithContact(m_User.Id, clientContactsFindoptions, contacts, out error);
      }
      else
        m_Log.Error("Can´t find the default building grouplist for Favorit of user [{0}]!", m_User.sContactId);

      // Returned when the group lists cannot be read; GetGroupLists has already recorded LastError
      // in that case.
      return null;
    }



    public List<ClientContentContact> MergeFavoritesWithContact(List<ClientContentContact> favoritesList, List<Contact> openedContacts)
    {
      // Live presence, phone line, appointment and note data from the opened contacts is copied
      // onto the matching favorites in place; the same list instance is returned.
      foreach (Contact openedContactItem in openedContacts)
      {
        // Favorites are matched by presence id against the opened contact's contact id; only the
        // first favorite with that id is updated, and opened contacts with no match are skipped.
        ClientContentContact favContact = favoritesList.FirstOrDefault(f => f.sPresenceId == openedContactItem.sContactId);
        if (favContact != null)
        {
          favContact.seqPhoneLines = openedContactItem.seqPhoneLines;
          favContact.actualAppointments = openedContactItem.actualAppointments;
          favContact.nextAppointments = openedContactItem.nextAppointments;
          favContact.customNote = openedContactItem.customNote;
          favContact.absentState = openedContactItem.absentState;
          favContact.lPresenceState = openedContactItem.lPresenceState;
          favContact.lContactFeatureSet = openedContactItem.lContactFeatureSet;
          favContact.lMonitorAccessRights = openedContactItem.lMonitorAccessRights;
          bool isUpdateRemoteContact = openedContactItem.remoteContact != null;

          //Update RemotecCtact of favContact if NEW opened contact is same contact or not in case this favContact an open contact is already.
          if (favContact.remoteContact != null && openedContactItem.remoteContact != null)
          {
            bool isSameContact = favContact.remoteContact.IsSameContact(openedContactItem.remoteContact);
            bool isSamePresence = favContact.remoteContact.IsSamePresenceId(openedContactItem.remoteContact);

            if (!isSameContact && isSamePresence)
              isUpdateRemoteContact = false;
          }

          // Only replaced or cloned when the opened contact carries a remote contact, and not when
          // both remote contacts share a presence id but are different contacts, so a favorite
          // that already has a remote contact never has it overwritten by another contact with the
          // same presence.
          if (isUpdateRemoteContact && openedContactItem.remoteContact != null)
          {
            if (favContact.remoteContact != null)
              favContact.remoteContact.UpdateNetDatabaseContact(openedContactItem.remoteContact);
            else
              favContact.remoteContact = (NetDatabaseContact)openedContactItem.remoteContact.Clone();
          }
        }
      }

      return favoritesList;
    }

    /// <summary>
    /// Gets the favorite contacts of the user.
    /// </summary>
    /// <param name="clientContactsFindoptions"></param>
    /// <returns></returns>
    public List<ClientContentContact> GetFavorites(ClientContactsFindExtendedOptions clientContactsFindoptions)
    {
      List<ClientContentContact> netClientContactList = null;
      // Reset first so that a group id left over from an earlier search never restricts the
      // favorites search, which is selected by cluster id instead.
      clientContactsFindoptions.contactGroupId = null;  //Must set to NULL before customize GroupId
      var lstConGroupList = GetGroupLists();
      // Favorites are read only when a group list with ID "100" exists; that cluster marks the
      // building or system group the favorite group is based on. Otherwise null is returned and
      // LastError is left unchanged.
      if (lstConGroupList != null && lstConGroupList.Any(g => g.ID == "100")) // List Contact Group are fetched; favorite contactgroup will be added based on a contactgrouplist with cluster = 100, cluster is used to identify building or system group
      {
        clientContactsFindoptions.contactGroupId = null;
        clientContactsFindoptions.contactGroupClusterId = "100";

        ErrorInfo error;
        netClientContactList = m_User._Client._ClientContentController.GetClientContacts(m_User.Id, clientContactsFindoptions, out error);
        if (netClientContactList == null)
        {
          m_User.LastError = error;
          // A null result is logged at Info level because a user without favorites is an expected
          // case, not a fault.
          m_Log.Info("NetDatabaseContactList is null - user has no favorites?: {0}", m_User.LastError);
        }
      }
      else
        m_Log.Error("Can´t find the default building contactgrouplist for favorites of user [{0}]!", m_User.sContactId);

      return netClientContactList;
    }

    public byte[] GetImageData(string contactid)
    {
      return m_User._Client._ClientContentController.GetImageData(contactid);
    }

    public string GetStoreID4Favorit(NetDatabaseContact contact)
    {
      return m_User._Client._ClientContentController.GetStoreId4Contact(contact);
    }

    public ClientContentContact GetContact4PresenceId(string contactPresenceId)
    {
      return m_User._Client._ClientContentController.GetContact4PresenceId(contactPresenceId);
    }

    #endregion
  }
}
