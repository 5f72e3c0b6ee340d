/*
 * Models a named cluster of contact groups, kept in a dictionary keyed by group id and guarded on
 * each read and write by a lock on its SyncRoot. A cluster is created either from an explicit id
 * and name, or from an XML element whose id, name and iseditable attributes are read and whose
 * nested group elements can be loaded as ContactGroup objects. AddOrUpdateGroup gives a group a
 * free id when it has none and stamps it with this cluster's id. GetXmlContent writes the cluster
 * back as a grouplist element. Equality uses id, name and the editable flag; the hash uses id and
 * name.
 */
using System.Xml.Linq;

using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace UCServerConnector.Model
{
    public class ContactGroupCluster : ICloneable
    {
        public string ClusterId;
        public string ClusterName;
        public bool IsEditable;

        /// <summary>
        /// Returns a list snapshot taken under the lock, so callers can enumerate it while others
        /// change the cluster; changes to that list do not reach the dictionary.
        /// </summary>
        public IList<ContactGroup> ContactGroups
        {
            get
            {
                lock (((ICollection)m_ContactGroups).SyncRoot) return m_ContactGroups.Values.ToList();
            }
        }

        /// <summary>
        /// Starting number for the search in GetNextGroupId.
        /// </summary>
        private int MinGroupId = 780;
        private Dictionary<string, ContactGroup> m_ContactGroups = new Dictionary<string, ContactGroup>();

        public ContactGroupCluster(string sClusterId, string sClusterName)
        {
            // Both id and name are required here; the XML constructor instead leaves either one
            // null when its attribute is missing.
            if (string.IsNullOrWhiteSpace(sClusterId)) throw new ArgumentNullException("sClusterId", "ClusterId is null or empty!");
            if (string.IsNullOrWhiteSpace(sClusterName)) throw new ArgumentNullException("sClusterName", "ClusterName is null or empty!");

            ClusterId = sClusterId;
            ClusterName = sClusterName;
        }

        internal ContactGroupCluster(XElement group, bool bAddGroups = false, bool bAddGroupItems = false)
        {
            // Loading group items requires loading the groups, so this forces bAddGroups on.
            if (bAddGroupItems) bAddGroups = true;

            XAttribute id = group.Attribute("id");
            if (id != null)
                ClusterId = id.Value;

            XAttribute name = group.Attribute("name");
            if (name != null)
                ClusterName = name.Value;

            XAttribute isEditable = group.Attribute("iseditable");
            // Any integer above zero counts as editable, e.g. "2" gives true, "0" or "-1" false; a
            // non-numeric value makes Convert.ToInt32 throw.
            if (isEditable != null)
                IsEditable = (Convert.ToInt32(isEditable.Value) > 0);

            if (bAddGroups)
            {
                lock (((ICollection)m_ContactGroups).SyncRoot)
                {
                    m_ContactGroups.Clear();

                    // Descendants finds group elements at any depth, not only direct children.
                    var groups = group.Descendants("group");
                    foreach (var grp in groups)
                    {
                        var contactGroup = new ContactGroup(grp, ClusterId, bAddGroupItems);
                        AddOrUpdateGroup(ref contactGroup);
                    }
                }
            }
        }

        /// <summary>
        /// The group object is changed in place: it may get a new GroupId and it always gets this
        /// cluster's id. An entry with the same id is overwritten. Returns false only for a null
        /// group.
        /// </summary>
        internal bool AddOrUpdateGroup(ref ContactGroup contactGroup)
        {
            if (contactGroup == null) return false;

            lock (((ICollection)m_ContactGroups).SyncRoot)
            {
                // This runs inside the lock; GetNextGroupId takes the same lock again through
                // ContactGroups, which Monitor allows on the same thread.
                if (string.IsNullOrWhiteSpace(contactGroup.GroupId)) contactGroup.GroupId = GetNextGroupId();

                if (m_ContactGroups.ContainsKey(contactGroup.GroupId))
                {
                    contactGroup.GroupClusterId = ClusterId;

                    m_ContactGroups[contactGroup.GroupId] = contactGroup;
                    return true;
                }

                contactGroup.GroupClusterId = ClusterId;

                m_ContactGroups.Add(contactGroup.GroupId, contactGroup);

                return true;
            }
        }

        internal ContactGroup GetGroup(string sGroupID)
        {
            lock (((ICollection)m_ContactGroups).SyncRoot)
            {
                // An unknown id gives null; a null id makes the dictionary lookup throw
                // ArgumentNullException.
                if (!m_ContactGroups.ContainsKey(sGroupID)) return null;

                return m_ContactGroups[sGroupID];
            }
        }

        internal bool RemoveGroup(string sGroupID)
        {
            lock (((ICollection)m_ContactGroups).SyncRoot)
            {
                if (!m_ContactGroups.ContainsKey(sGroupID)) return false;

                m_ContactGroups.Remove(sGroupID);
                return true;
            }
        }

        internal XElement GetXmlContent(bool bIncludeGroups, bool bIncludeGroupItems)
        {
            // Group items can only be written inside their groups, so this forces bIncludeGroups
            // on.
            if (bIncludeGroupItems) bIncludeGroups = true;

            XElement e = new XElement("grouplist");
            e.SetAttributeValue("id", ClusterId);
            // The flag is written as 1 or 0, which the XML constructor reads back as true for any
            // positive value.
            e.SetAttributeValue("iseditable", IsEditable ? 1 : 0);
            e.SetAttributeValue("name", ClusterName);

            if (bIncludeGroups)
            {
                lock (((ICollection)m_ContactGroups).SyncRoot)
                {
                    foreach (var grp in m_ContactGroups.Values)
                    {
                        var node = grp.GetXmlContent(bIncludeGroupItems);
                        e.Add(node);
                    }
                }
            }

            return e;
        }

        internal List<string> GetIncludedContacts()
        {
            var list = new List<string>();

            lock (((ICollection)m_ContactGroups).SyncRoot)
            {
                // Items of all groups are concatenated in dictionary order; an item found in two
                // groups appears twice.
                foreach (var grp in m_ContactGroups.Values)
                {
                    list.AddRange(grp.GetIncludedItems());
                }
            }

            return list;
        }

        /// <summary>
        /// Returns the next available group identifier.
        /// </summary>
        /// <returns>The next available group identifier.</returns>
        public string GetNextGroupId()
        {
            // Tries ids from MinGroupId upward until ContactGroup.GetGroupId gives one that no
            // group uses; e.g. if the ids for 780 and 781 are taken, the id for 782 is returned.
            // The id is not reserved, so two calls with no group added in between return the same
            // value.
            int iNextId = MinGroupId;
            string sNextId = string.Empty;
            bool bFound = false;

            do
            {
                bFound = false;
                sNextId = ContactGroup.GetGroupId(iNextId);

                foreach (var grp in ContactGroups)
                {
                    if (grp.GroupId.Equals(sNextId))
                    {
                        bFound = true;
                        break;
                    }
                }

                iNextId++;
            } while (bFound);

            return sNextId;
        }

        #region ICloneable Members

        public object Clone()
        {
            // Uses the checking constructor, so cloning a cluster loaded from XML without an id or
            // name throws ArgumentNullException.
            ContactGroupCluster cluster = new ContactGroupCluster(this.ClusterId, this.ClusterName);
            cluster.IsEditable = this.IsEditable;
            cluster.m_ContactGroups = new Dictionary<string, ContactGroup>();
            lock (((ICollection)m_ContactGroups).SyncRoot)
            {
                // Only the dictionary is new; the copy holds the same ContactGroup objects, so a
                // change to a group shows in both clusters.
                foreach (var item in m_ContactGroups.Values)
                {
                    cluster.m_ContactGroups.Add(item.GroupId, item);
                }
            }

            return cluster;
        }

        #endregion

        public override bool Equals(object obj)
        {
            ContactGroupCluster cluster = (ContactGroupCluster)obj;
            
            // Groups are not compared, so two clusters with the same attributes but different
            // groups are equal.
            if (cluster.ClusterId != this.ClusterId ||
                cluster.ClusterName != this.ClusterName ||
                cluster.IsEditable != this.IsEditable)
            {
                return false;
            }

            return true;
        }

        public override int GetHashCode()
        {
            // The ToString text covers id and name but not IsEditable, so equal clusters always
            // hash alike.
            string hashString = this.ToString();
            return hashString.GetHashCode();
        }

        public override string ToString()
        {
            string toString = "ContactGroupCluster";

            // Null parts are skipped, e.g. id "7" with a null name gives "ContactGroupCluster#7".
            if (this.ClusterId != null)
            {
                toString = toString + "#" + this.ClusterId;
            }

            if (this.ClusterName != null)
            {
                toString = toString + "#" + this.ClusterName;
            }

            return toString;
        }
    }
}
