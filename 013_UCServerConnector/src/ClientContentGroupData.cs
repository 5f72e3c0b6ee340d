using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Shared.Common;
using NLog;
using UCServerConnector.Model;

namespace UCServerConnector
{
    /// <summary>
    /// Holds the contact groups and group clusters of the user
    /// </summary>
    public class ClientContentGroupData
    {
        private readonly List<ContactGroupCluster> _groupLists = new List<ContactGroupCluster>();
        private readonly List<ContactGroup> _groups = new List<ContactGroup>();

        /// <summary>
        /// Returns a list of group clusters that are defined by the user
        /// </summary>
        public List<ContactGroupCluster> GroupLists
        {
            get { return _groupLists; }
        }

        /// <summary>
        /// Returns a list of groups that are defined by the user
        /// </summary>
        public List<ContactGroup> Groups
        {
            get { return _groups; }
        }

        internal ClientContentGroupData(List<ContactGroupCluster> groupLists, List<ContactGroup> groups)
        {
            // Assigns the given lists by reference and replaces the empty lists created at
            // declaration. Null arguments make Equals throw when it reads Count.
            _groupLists = groupLists;
            _groups = groups;
        }

        /// <summary>
        /// Serves a custom <see cref="GetHashCode"/> implementation for equality check.
        /// </summary>
        public override int GetHashCode()
        {
            // Returns the base reference hash, so two instances that are Equal still get different
            // hashes. Do not use this type as a dictionary key or in a hash set.
            return base.GetHashCode();
        }

        /// <summary>
        /// Implements a custom equals check for two <see cref="ClientContentGroupData"/> objects.
        /// Groups are matched by group id and group cluster id, group clusters by cluster id; matched entries are then compared with their own Equals.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            var other = obj as ClientContentGroupData;
            if (other == null)
            {
                return false;
            }

            //Check if all groups equal
            if (other.GroupLists.Count != GroupLists.Count || other.Groups.Count != Groups.Count)
            {
                return false;
            }

            foreach (var contactGroup in Groups)
            {
                // Groups are matched on the pair of group id and cluster id, because a group id
                // alone may repeat across clusters.
                var result = other.Groups.FirstOrDefault(g => g.GroupId == contactGroup.GroupId && g.GroupClusterId == contactGroup.GroupClusterId);
                if (result == null)
                {
                    return false;
                }
                if (!result.Equals(contactGroup))
                {
                    return false;
                }
            }

            foreach (var contactGroupList in GroupLists)
            {
                var result = other.GroupLists.FirstOrDefault(g => g.ClusterId == contactGroupList.ClusterId);
                if (result == null)
                {
                    return false;
                }
                if (!result.Equals(contactGroupList))
                {
                    return false;
                }
            }

            return true;
        }
    }
}
