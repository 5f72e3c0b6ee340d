/*
 * A named container of ContactGroup objects keyed by GroupId, built either from a "grouplist" XML
 * element or from an id and a name, and turned back into such an element by GetXmlContent. Every
 * access to the dictionary goes through a Monitor lock on its SyncRoot. Readers receive snapshots
 * (ContactGroups) or shallow copies (Clone), never the live dictionary. Equality uses ID, Name and
 * IsEditable, while the hash uses only ID and Name through ToString, so equal instances still hash
 * alike.
 */
using System.Collections;
using System.Collections.Generic;
using System;
using System.Linq;
using System.Threading;
using System.Xml.Linq;

namespace UCServerConnector.Model
{
	public class ContactGroupList : ICloneable
	{
		/// <summary>
		/// Returns a new list copied under the lock, so callers can enumerate it while other
		/// threads add or remove groups.
		/// </summary>
		public IList<ContactGroup> ContactGroups
		{
			get
			{
				bool flag = false;
				IList<ContactGroup> result;
				object syncRoot = ((ICollection)this.m_ContactGroups).SyncRoot;
				try
				{
					Monitor.Enter(syncRoot, ref flag);
					IList<ContactGroup> list = this.m_ContactGroups.Values.ToList<ContactGroup>();
					result = list;
				}
				finally
				{
					if (flag)
					{
						Monitor.Exit(syncRoot);
					}
				}
				return result;
			}
		}

		public override bool Equals(object obj)
		{
			ContactGroupList contactGroupList = (ContactGroupList)obj;
			return contactGroupList.ID == this.ID && contactGroupList.Name == this.Name && contactGroupList.IsEditable == this.IsEditable;
		}

		public override int GetHashCode()
		{
			string text = this.ToString();
			return text.GetHashCode();
		}

		/// <summary>
		/// Example: ID "100" and Name "Favorites" give "ContactGroupList#100#Favorites"; a null
		/// part is left out together with its separator.
		/// </summary>
		public override string ToString()
		{
			string text = "ContactGroupList";
			if (this.ID != null)
			{
				text = text + "#" + this.ID;
			}
			if (this.Name != null)
			{
				text = text + "#" + this.Name;
			}
			return text;
		}

		internal ContactGroupList(XElement group, bool bAddGroups = false, bool bAddGroupItems = false)
		{
			XAttribute xattribute = group.Attribute("id");
			if (xattribute != null)
			{
				this.ID = xattribute.Value;
			}
			XAttribute xattribute2 = group.Attribute("name");
			if (xattribute2 != null)
			{
				this.Name = xattribute2.Value;
			}
			XAttribute xattribute3 = group.Attribute("iseditable");
			if (xattribute3 != null)
			{
				// Any positive integer means editable, so "1" gives true and "0" gives false; a
				// non-numeric value makes Convert.ToInt32 throw FormatException.
				bool isEditable = System.Convert.ToInt32(xattribute3.Value) > 0;
				this.IsEditable = isEditable;
			}
			// Asking for group items implies asking for the groups that contain them.
			if (bAddGroupItems)
			{
				bAddGroups = true;
			}
			if (bAddGroups)
			{
				bool flag = false;
				object syncRoot = ((ICollection)this.m_ContactGroups).SyncRoot;
				try
				{
					Monitor.Enter(syncRoot, ref flag);
					this.m_ContactGroups.Clear();
					// Descendants finds group elements at any depth under the grouplist, not only
					// its direct children.
					foreach (XElement group2 in group.Descendants("group"))
					{
						ContactGroup contactGroup = new ContactGroup(group2, this.ID, bAddGroupItems);
						// AddGroup takes the same SyncRoot lock again; Monitor is re-entrant for
						// the owning thread, so this nested call does not block.
						this.AddGroup(contactGroup);
					}
				}
				finally
				{
					if (flag)
					{
						Monitor.Exit(syncRoot);
					}
				}
			}
		}

		public ContactGroupList(string sId, string sName)
		{
			this.ID = sId;
			this.Name = sName;
		}

		/// <summary>
		/// Returns false for a null group or one whose GroupId is already present, and the existing
		/// entry is kept. Only a group that is actually added gets its GroupClusterId set to this
		/// list's ID.
		/// </summary>
		internal bool AddGroup(ContactGroup contactGroup)
		{
			if (contactGroup == null)
			{
				return false;
			}
			bool flag = false;
			bool flag2 = false;
			object syncRoot = ((ICollection)this.m_ContactGroups).SyncRoot;
			try
			{
				Monitor.Enter(syncRoot, ref flag);
				if (this.m_ContactGroups.ContainsKey(contactGroup.GroupId))
				{
					flag2 = false;
				}
				else
				{
					contactGroup.GroupClusterId = this.ID;
					this.m_ContactGroups.Add(contactGroup.GroupId, contactGroup);
					flag2 = true;
				}
			}
			finally
			{
				if (flag)
				{
					Monitor.Exit(syncRoot);
				}
			}
			return flag2;
		}

		/// <summary>
		/// Returns whether the id was present and removed; a null id makes ContainsKey throw
		/// ArgumentNullException.
		/// </summary>
		internal bool RemoveGroup(string sGroupID)
		{
			bool flag = false;
			bool flag2 = false;
			object syncRoot = ((ICollection)this.m_ContactGroups).SyncRoot;
			try
			{
				Monitor.Enter(syncRoot, ref flag);
				if (!this.m_ContactGroups.ContainsKey(sGroupID))
				{
					flag2 = false;
				}
				else
				{
					this.m_ContactGroups.Remove(sGroupID);
					flag2 = true;
				}
			}
			finally
			{
				if (flag)
				{
					Monitor.Exit(syncRoot);
				}
			}
			return flag2;
		}

		internal XElement GetXmlContent(bool bIncludeGroups, bool bIncludeGroupItems)
		{
			if (bIncludeGroupItems)
			{
				bIncludeGroups = true;
			}
			XElement xelement = new XElement("grouplist");
			// SetAttributeValue with a null value removes or omits the attribute, so a null ID or
			// Name produces no id or name attribute.
			xelement.SetAttributeValue("id", this.ID);
			xelement.SetAttributeValue("iseditable", this.IsEditable ? 1 : 0);
			xelement.SetAttributeValue("name", this.Name);
			if (bIncludeGroups)
			{
				bool flag = false;
				object syncRoot = ((ICollection)this.m_ContactGroups).SyncRoot;
				try
				{
					Monitor.Enter(syncRoot, ref flag);
					// Groups are written in dictionary enumeration order; each group serializes
					// its own items when bIncludeGroupItems is true.
					foreach (ContactGroup contactGroup in this.m_ContactGroups.Values)
					{
						XElement content = contactGroup.GetXmlContent(bIncludeGroupItems);
						xelement.Add(content);
					}
				}
				finally
				{
					if (flag)
					{
						Monitor.Exit(syncRoot);
					}
				}
			}
			return xelement;
		}

		/// <summary>
		/// The clone gets its own dictionary but shares the same ContactGroup instances, so
		/// changing a group object affects both lists.
		/// </summary>
		public object Clone()
		{
			ContactGroupList contactGroupList = new ContactGroupList(this.ID, this.Name);
			contactGroupList.IsEditable = this.IsEditable;
			contactGroupList.m_ContactGroups = new Dictionary<string, ContactGroup>();
			lock (((ICollection)this.m_ContactGroups).SyncRoot)
			{
				foreach (ContactGroup contactGroup in this.m_ContactGroups.Values)
				{
					contactGroupList.m_ContactGroups.Add(contactGroup.GroupId, contactGroup);
				}
			}
			return contactGroupList;
		}

		private Dictionary<string, ContactGroup> m_ContactGroups = new Dictionary<string, ContactGroup>();

		public bool IsEditable;

		public string ID;

		public string Name;
	}
}
