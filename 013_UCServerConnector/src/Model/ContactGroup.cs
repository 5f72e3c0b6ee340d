using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace UCServerConnector.Model
{
    ///<summary>Represents one EBC contact group.</summary>
    public class ContactGroup: ICloneable
    {
        ///<summary>String identifier of the cluster the group is contained in.</summary>
        public string GroupClusterId;
        ///<summary>String identifier of the group.</summary>
        public string GroupId;
        ///<summary>Name of the group.</summary>
        public string GroupName;

        /// <summary>
        /// Marks a group as editable (1) or not editable (0). 
        /// </summary>
        public bool IsEditable = true;

        ///<summary>Name of the contact database field contents are sorted by. Currently only values "firstname" and "lastname" are supported.</summary>
        public string OrderBy = "";

        ///<summary>Flag indicating if the entries (items) of the group should be automatically refreshed on the client.</summary>
        public bool Autorefresh;

        /// <summary>
        /// Marks a presenceGroup as expanded (1) or collapsed (0).
        /// </summary>
        public bool Expanded = true;

        ///<summary>List that contains identifiers of all items contained the group.</summary>
        private List<string> m_Items;

        /// <summary>
        /// Reads a group from its XML element. Attributes that are missing keep their defaults:
        /// editable, expanded, no autorefresh and an empty OrderBy.
        /// </summary>
        internal ContactGroup(XElement group, string groupListId, bool bAddGroupItems= false): this() 
        {
            this.GroupClusterId = groupListId;
            XAttribute idAttribute = group.Attribute("id");
            if (idAttribute != null)
            {
                this.GroupId = idAttribute.Value;
            }
            XAttribute nameAttribute = group.Attribute("name");
            if (nameAttribute != null)
            {
                this.GroupName = nameAttribute.Value;
            }
            XAttribute ordaryByAttribute = group.Attribute("orderby");
            if (ordaryByAttribute != null)
            {
                this.OrderBy = ordaryByAttribute.Value;
            }
            XAttribute iseditableAttribute = group.Attribute("iseditable");
            if (iseditableAttribute != null)
            {
                // Convert.ToInt32 throws on a value that is not numeric. Any value above zero
                // counts as true.
                this.IsEditable = Convert.ToInt32(iseditableAttribute.Value) > 0;
            }
            XAttribute autorefreshAttribute = group.Attribute("autorefresh");
            if (autorefreshAttribute != null)
            {
                this.Autorefresh = Convert.ToInt32(autorefreshAttribute.Value) > 0;
            }
            XAttribute expandedAttribute = group.Attribute("expanded");
            if (expandedAttribute != null)
            {
                this.Expanded = Convert.ToInt32(expandedAttribute.Value) > 0;
            }
            if (bAddGroupItems)
            {
                // Descendants finds nested "item" elements at any depth, not only direct children.
                var itemsList = group.Descendants("item");
                // Duplicates are allowed here, so the item list matches the XML exactly, including
                // repeated ids. A nested lock on the same SyncRoot is fine because Monitor locks
                // are re-entrant.
                lock (((ICollection)m_Items).SyncRoot)
                {
                    m_Items.Clear();
                    foreach (XElement item in itemsList)
                    {
                        XAttribute idItemAttribute = item.Attribute("id");
                        if (idItemAttribute != null)
                        {
                           AddItem(idItemAttribute.Value, true);
                        }
                    }
                }
            }
        }
        ///<summary>Creates a new instance of <see cref="ContactGroup"/>.</summary>
        public ContactGroup() 
        {
            m_Items = new List<string>();
        }

        /// <summary>
        /// Returns a string group ID based on a numeric identifier
        /// </summary>
        /// <param name="iNewIDValue"></param>
        public static string GetGroupId(int iNewIDValue)
        {
            // For example, 770 gives "g:G770", the id that IsLineGroup checks for.
            string sReturnValue = "g:G" + iNewIDValue;
            return sReturnValue;
        }
        /// <summary>
        /// Ids are trimmed before they are stored. Null or whitespace input returns false and adds
        /// nothing.
        /// </summary>
        internal bool AddItem(string sItemIdentifier, bool bAllowDuplicates)
        {
            if (string.IsNullOrWhiteSpace(sItemIdentifier))
            {
                return false;
            }
            lock (((ICollection)m_Items).SyncRoot)
            {
                string sTmpItem = sItemIdentifier.Trim();
                if (!bAllowDuplicates && m_Items.Contains(sTmpItem))
                {
                    return false;
                }
                m_Items.Add(sTmpItem);
                return true;
            }
        }
        internal bool RemoveItem(string sItemIdentifier, bool bRemoveDuplicateEntries)
        {
            if (string.IsNullOrWhiteSpace(sItemIdentifier))
            {
                return false;
            }
            lock (((ICollection)m_Items).SyncRoot)
            {
                // Lookup uses the trimmed id, matching how AddItem stores it.
                string sTmpItem = sItemIdentifier.Trim();
                if (!m_Items.Contains(sTmpItem))
                {
                    return false;
                }
                m_Items.Remove(sTmpItem);
                if (!bRemoveDuplicateEntries)
                {
                    return true;
                }
                // Removes the remaining copies. The loop stops as soon as one Remove fails or no
                // copy is left.
                while(m_Items.Remove(sTmpItem)
                    && m_Items.Contains(sTmpItem));
                return true;
            }
        }
        internal XElement GetXmlContent(int groupId, string groupListId)
        {
            string sGroupIdentifier = "";
            // Only a positive id replaces GroupId, and then in "g:G<n>" form. Zero or less keeps
            // the current GroupId.
            if (groupId > 0)
            {
                sGroupIdentifier = "g:G" + groupId;
                this.GroupId = sGroupIdentifier;
            }
                this.GroupClusterId = groupListId;
            XElement groupInnerElement = new XElement("group");
            groupInnerElement.SetAttributeValue("iseditable", (this.IsEditable ? 1 : 0));
            groupInnerElement.SetAttributeValue("id", this.GroupId);
            groupInnerElement.SetAttributeValue("name", this.GroupName);
            groupInnerElement.SetAttributeValue("orderby", OrderBy);
            groupInnerElement.SetAttributeValue("autorefresh", (this.Autorefresh ? 1 : 0));
            // This overload always writes expanded as 1, whatever Expanded holds.
            groupInnerElement.SetAttributeValue("expanded", 1);
            return groupInnerElement;
        }
        /// <summary>
        /// Writes the group together with its current Expanded state. Items are written only on
        /// request.
        /// </summary>
        internal XElement GetXmlContent(bool bIncludeGroupItems)
        {
            XElement groupInnerElement = new XElement("group");
            groupInnerElement.SetAttributeValue("id", this.GroupId);
            groupInnerElement.SetAttributeValue("iseditable", (this.IsEditable ? 1 : 0));
            groupInnerElement.SetAttributeValue("name", this.GroupName);
            groupInnerElement.SetAttributeValue("orderby", OrderBy);
            groupInnerElement.SetAttributeValue("autorefresh", (this.Autorefresh ? 1 : 0));
            groupInnerElement.SetAttributeValue("expanded", (Expanded? 1 : 0));

            if (bIncludeGroupItems)
            {
                lock (((ICollection)m_Items).SyncRoot)
                {
                    foreach (string item in m_Items)
                    {
                        XElement groupItemElement = new XElement("item");
                        groupItemElement.SetAttributeValue("id", item);
                        groupInnerElement.Add(groupItemElement);
                    }
                }
            }
            return groupInnerElement;
        }
        internal List<string> GetIncludedItems()
        {
            List<string> returnList = new List<string>();
            // Returns a snapshot copy taken under the lock, so callers can enumerate it while the
            // group changes.
            lock (((ICollection)m_Items).SyncRoot)
            {
                foreach (string item in m_Items)
                {
                    returnList.Add(item);
                }
            }
            return returnList;
        }

        /// <summary>
        /// Returns true if this group is the line- informations presenceGroup
        /// </summary>
        public bool IsLineGroup
        {
            get
            {
                // Throws if GroupId is null and the group is not editable.
                return (!IsEditable) && (GroupId.Equals("g:G770"));
            }
        }

        /// <summary>
        /// Returns true if this group is the favorite contactsGroup
        /// </summary>
        public bool IsFavoriteContactGroup 
        {
            get
            {
                // Throws if GroupClusterId is null.
                return GroupClusterId.Equals("100");
            } 
        }

        #region ICloneable Members

        ///<summary>Deep copy.</summary>
        ///<returns>A deep copy of this object.</returns>
        public object Clone()
        {
            // Expanded and the item list are copied, and the clone gets its own item list.
            // string.Copy throws if any of the copied strings is null.
            ContactGroup theClone = new ContactGroup();
            theClone.IsEditable = this.IsEditable;
            theClone.GroupId = string.Copy(this.GroupId);
            theClone.GroupName = string.Copy(this.GroupName);
            theClone.OrderBy = string.Copy(this.OrderBy);
            theClone.Autorefresh = this.Autorefresh;
            theClone.Expanded = this.Expanded;
            theClone.m_Items = GetIncludedItems();
            theClone.GroupClusterId = string.Copy(this.GroupClusterId);

            return theClone;
        }

        #endregion

        #region Object Members

        ///<summary>Determines whether the specified Object is equal to this instance.</summary>
        ///<param name="obj">The object to compare the current <see cref="ContactGroup"/> with.</param>
        ///<returns>true if the objects are equal; otherwise false.</returns>
        public override bool Equals(object obj)
        {
            ContactGroup compareGroup = obj as ContactGroup;

            if (compareGroup == null) return false;
            if (compareGroup.GroupId != GroupId) return false;
            if (compareGroup.GroupName != GroupName) return false;
            if (compareGroup.IsEditable != this.IsEditable) return false;
            // Equality ignores OrderBy, Autorefresh, Expanded and the items.
            return (compareGroup.GroupClusterId == this.GroupClusterId);
        }

        ///<summary>Serves as a hash function for a particular type.</summary>
        ///<returns>A hash code for the current Object.</returns>
        public override int GetHashCode()
        {
            // The hash comes from the cluster id, id and name. Groups that are equal also agree on
            // these, so equal groups give equal hashes.
            string concat = ToString();
            return concat.GetHashCode();
        }

        ///<summary>Returns a string that represents this object.</summary>
        ///<returns>A string that represents this object.</returns>
        public override string ToString()
        {
            string sKBString = "ContactGroup";
            if (GroupClusterId != null)
                sKBString = sKBString + "#" + GroupClusterId;
            if (GroupId != null)
                sKBString = sKBString + "#" + GroupId;
            if (GroupName != null)
                sKBString = sKBString + "#" + GroupName;
            return sKBString;
        }

        #endregion

    }

}
