using Jallavik.Shared.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace UCServerConnector.Model
{
	/// <summary>
	/// Class for representing a contact sourced from the JallavikServer
	/// </summary>
   public class ClientContentContact : Contact
	{
		private string _sStoreID = string.Empty;

		public string sStoreID
		{
			get { return _sStoreID; }
			private set { _sStoreID = value; }
		}

		private DynamicRights _dynamicRights;
		public DynamicRights DynamicRights
		{
			get { return _dynamicRights; }
			set { _dynamicRights = value; }
		}

		private List<ContactGroup> _groupIDs;

		public List<ContactGroup> groupIDs
		{
			get { return _groupIDs; }
			set { _groupIDs = value; }
		}


		internal ClientContentContact(Contact contact)
			: base(contact)
		{
			this.sContactId = contact.sContactId;
			this._groupIDs = new List<ContactGroup>();

			CreateDynamicRightsMember();

			SetNewStoreId(contact.remoteContact);
		}

		/// <summary>
		/// Generates a new ClientContentContact. This constructor is usefull if you don't want to use the sAlias from the netDatabaseContact as your sContactId.
		/// </summary>
		public ClientContentContact(string contactId, NetDatabaseContact netDatabaseContact)
		{
			this._groupIDs = new List<ContactGroup>();

			this.sContactId = contactId;
			this.remoteContact = netDatabaseContact;

			if (!string.IsNullOrEmpty(this.remoteContact.sSIPAddress))
			{
				this.sPresenceId = this.remoteContact.sSIPAddress;
			}

			SetNewStoreId(netDatabaseContact);
			CreateDynamicRightsMember();
		}

		internal ClientContentContact(XElement xmlElement)
		{
			this._groupIDs = new List<ContactGroup>();

			bool contactIDAttributeNotProvidedOrEmpty = true;
			bool presenceIDAttributeNotProvidedOrEmpty = true;

			XAttribute contactIDAttribute = xmlElement.Attribute("id");
			XAttribute presenceIDAttribute = xmlElement.Attribute("presenceid");

			this.sContactId = null;
			this.sPresenceId = null;

			if (contactIDAttribute != null)
			{
				string sTryToFillUpContactId = contactIDAttribute.Value;

				if (!string.IsNullOrWhiteSpace(sTryToFillUpContactId))
				{
					this.sContactId = sTryToFillUpContactId;
					contactIDAttributeNotProvidedOrEmpty = false;

					// if the contactid is a sip address
					if (SIPManager.IsSIPAddress(this.sContactId))
					{
						SetNewPresenceId(this.sContactId);
						presenceIDAttributeNotProvidedOrEmpty = false;
					}
				}

				// The presenceid attribute is read only when an id attribute exists. A SIP
				// presenceid then replaces the presence id taken from the id.
				if (presenceIDAttribute != null)
				{
					sTryToFillUpContactId = presenceIDAttribute.Value;
					if (!string.IsNullOrWhiteSpace(sTryToFillUpContactId))
					{
						// if the id is a sip address
						if (SIPManager.IsSIPAddress(presenceIDAttribute.Value))
						{
							SetNewPresenceId(presenceIDAttribute.Value);
							presenceIDAttributeNotProvidedOrEmpty = false;
						}
					}
				}
			}

			this.remoteContact = new NetDatabaseContact(xmlElement);

			SetNewStoreId(this.remoteContact);

			// A missing or blank id falls back to the store key, so the contact always has an
			// identifier whenever the record yields one.
			if (contactIDAttributeNotProvidedOrEmpty && string.IsNullOrWhiteSpace(sContactId))
			{
				sContactId = this.sStoreID;
			}

			if (presenceIDAttributeNotProvidedOrEmpty && string.IsNullOrWhiteSpace(this.sPresenceId))
			{
				// if sPresenceId hasnt been set yet and netDatabaseContact has sSIPAddress
				if (!string.IsNullOrEmpty(this.remoteContact.sSIPAddress))
				{
					SetNewPresenceId(this.remoteContact.sSIPAddress);
				}

				// This runs after the SIP address check, so a SIP-form contact id wins over the
				// record's SIP address.
				if (SIPManager.IsSIPAddress(this.sContactId))
				{
					SetNewPresenceId(this.sContactId);
				}
			}


			// Rights are created last so that they are keyed by the final presence or contact id.
			CreateDynamicRightsMember();
		}

		/// <summary>
		/// A null record leaves the current store key untouched.
		/// </summary>
		internal void SetNewStoreId(NetDatabaseContact netDatabaseContact)
		{
			// something went possibly wrong
			if (netDatabaseContact != null)
			{
				this.sStoreID = netDatabaseContact.GetUniqueKey();
			}
		}

		/// <summary>
		/// A non-blank value that is not a SIP address is ignored and leaves sPresenceId unchanged.
		/// Only a blank value falls back to a SIP-form sContactId.
		/// </summary>
		internal void SetNewPresenceId(string sNewPresenceId)
		{
			// use the new parameter string sNewPresenceId if it was set.
			if (!string.IsNullOrWhiteSpace(sNewPresenceId))
			{
				if (SIPManager.IsSIPAddress(sNewPresenceId))
				{
					this.sPresenceId = sNewPresenceId;
				}
			}
			// look if the sContactId is a sipaddress already. This is kind of an error, because it should be
			// contained in a new parameter as string sNewPresenceId. But keep this here for legacy -
			// maybe there is code out there that doesnt know this.
			else if (SIPManager.IsSIPAddress(this.sContactId))
			{
				this.sPresenceId = this.sContactId;
			}

		}

		internal void CreateDynamicRightsMember()
		{
			if (!string.IsNullOrWhiteSpace(this.sPresenceId))
			{
				this._dynamicRights = new DynamicRights(this.sPresenceId);
			}
			else
			{
				this._dynamicRights = new DynamicRights(this.sContactId);
			}
		}

		#region ICloneable Members

		/// <summary>
		/// This hides Contact.Clone rather than overriding it, so a call through a Contact
		/// reference runs the base version.
		/// </summary>
		new public object Clone()
		{
			Contact newContact = (Contact)base.Clone();

			ClientContentContact clonedContact = new ClientContentContact(newContact);

			// Replaces the rights the constructor built with a copy of this contact's rights.
			clonedContact.DynamicRights = (DynamicRights)this.DynamicRights.Clone();

			// Group memberships are deep-copied, so the clone's list never shares ContactGroup
			// instances with the source.
			clonedContact.groupIDs.Clear();

			foreach (ContactGroup group in groupIDs)
			{
				clonedContact.groupIDs.Add((ContactGroup)group.Clone());
			}

			return clonedContact;
		}

		#endregion

	}
}
