/*
 * Holds the dynamic rights for one owner contact. There are three kinds: one global rights object,
 * and two per-owner tables of group rights and individual rights, each mapping an owner contact id
 * to a list. The Replace* methods store what they are given, and the Get* methods read it back as
 * fresh lists. A null or empty owner id falls back to the id passed to the constructor. Two locks
 * guard the state: _synroot and each dictionary's SyncRoot. Callers that take both take _synroot
 * first. CleanUp and Dispose empty the tables, and Clone copies the structure into a new instance.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using UCServerConnector.Model;
using NLog;


namespace UCServerConnector
{
    /// <summary>
    /// Implements ICloneable and IDisposable. Dispose only empties the rights tables, so the
    /// instance can still be filled again afterwards.
    /// </summary>
    public class DynamicRightProviderDatas : ICloneable, IDisposable
    {
        private static Logger m_Log = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Guards the global rights field. It is also the outer lock taken before a dictionary's
        /// SyncRoot in the Replace*, Get*, Clone and Dispose methods.
        /// </summary>
        private object _synroot = new object();

        /// <summary>
        /// Stays String.Empty until the constructor sets it. It is the fallback key whenever a
        /// caller passes a null or empty owner id.
        /// </summary>
        string m_sOwnerContactId = string.Empty;


        /// <summary>
        /// die contact Id des Rightsowner-Contactes. Darueber kann eeine andere Instanz ein neues RightObjekt holen
        /// </summary>
        internal string _sOwnerContactId
        {
            get { return m_sOwnerContactId; }
            private set { m_sOwnerContactId = value; }
        }


        /// <summary>
        /// Written only through the private setter under _synroot; the constructor and
        /// ReplaceGlobalRights always give it a non-null value.
        /// </summary>
        volatile UserDynamicRights m_userGlobalRights;
        internal UserDynamicRights _DynamicGlobalUserRights
        {
            get
            {
                lock (_synroot)
                {
                    return m_userGlobalRights;
                }
            }
            private set
            {
                lock (_synroot)
                {
                    m_userGlobalRights = value;
                }
            }
        }

        // group rights for different groupowner
        volatile Dictionary<string, List<UserDynamicRights>> m_userGroupRights4Owner;
        /// <summary>
        /// The SyncRoot lock only covers reading the field. The caller gets the live dictionary and
        /// must lock its SyncRoot itself while enumerating or changing it.
        /// </summary>
        internal Dictionary<string, List<UserDynamicRights>> _DynamicGroupUserRights
        {
            get
            {
                lock (((ICollection)m_userGroupRights4Owner).SyncRoot)
                {
                    return m_userGroupRights4Owner;
                }
            }
        }

        // individual rights for different groupowner
        volatile Dictionary<string, List<UserDynamicRights>> m_userIndividualRights4Owner;
        internal Dictionary<string, List<UserDynamicRights>> _DynamicIndividualUserRights
        {
            get
            {
                lock (((ICollection)m_userIndividualRights4Owner).SyncRoot)
                {
                    return m_userIndividualRights4Owner;
                }
            }
        }

        /// <summary>
        /// CTor. Wird von ServerSetting zum holden der Rechte aufgerufen
        /// </summary>
        /// <param name="ownerContactId">Der Contaktid des Rightsowners</param>
        internal DynamicRightProviderDatas(string ownerContactId)
        {
            // The global rights start as a placeholder named GLOBALRIGHTS with level NOT_SET, and
            // both tables start empty rather than null. This lets the getters and Clone use them
            // without null checks.
            _sOwnerContactId = ownerContactId;
            _DynamicGlobalUserRights = new UserDynamicRights("GLOBALRIGHTS", E_DYNAMIC_RIGHT_LEVEL.NOT_SET);
            m_userGroupRights4Owner = new Dictionary<string, List<UserDynamicRights>>();
            m_userIndividualRights4Owner = new Dictionary<string, List<UserDynamicRights>>();
        }


        /// <summary>
        /// A null argument resets to the same GLOBALRIGHTS / NOT_SET placeholder the constructor
        /// uses, so a caller that clears the rights with null still leaves a usable object.
        /// </summary>
        internal void ReplaceGlobalRights(UserDynamicRights globalRights)
        {
            lock (_synroot)
            {
                if (globalRights != null)
                {
                    this._DynamicGlobalUserRights = globalRights;
                }
                else
                {
                    this._DynamicGlobalUserRights = new UserDynamicRights("GLOBALRIGHTS", E_DYNAMIC_RIGHT_LEVEL.NOT_SET);
                }
            }
        }

        /// <summary>
        /// Stores the caller's list object itself under the owner id, so later changes the caller
        /// makes to that list show up here. Any exception is logged and swallowed, so the caller
        /// gets no signal of failure.
        /// </summary>
        public void ReplaceGroupRights(string ownerContactId, List<UserDynamicRights> dynamicGroupRights)
        {
            if (String.IsNullOrEmpty(ownerContactId))
            {
                ownerContactId = m_sOwnerContactId;
            }

            try
            {
                lock (_synroot)
                {
                    // Lock order is _synroot, then the dictionary's SyncRoot. GetGroupRights and
                    // Clone take them in the same order, which keeps these paths from deadlocking
                    // against each other.
                    lock (((ICollection)m_userGroupRights4Owner).SyncRoot)
                    {
                        if (m_userGroupRights4Owner.ContainsKey(ownerContactId))
                        {
                            m_userGroupRights4Owner.Remove(ownerContactId);
                        }

                        // The Remove above the Add makes this a replace: Add alone would throw
                        // ArgumentException for an owner id that is already present.
                        m_userGroupRights4Owner.Add(ownerContactId, dynamicGroupRights);
                    }

                }

            }
            catch (Exception ex)
            {
                m_Log.ErrorException("ReplaceGroupRights Exception", ex);
            }
        }

        /// <summary>
        /// Always returns a new list, even when nothing is stored. For example, with no entry for
        /// "42", GetGroupRights("42") returns an empty list. With a stored list [a, b], it returns
        /// a new list [a, b] holding the same elements, so adding to the result does not change the
        /// table.
        /// </summary>
        public List<UserDynamicRights> GetGroupRights(string ownerContactId = null)
        {
            lock (_synroot)
            {
                List<UserDynamicRights> groupRights = new List<UserDynamicRights>();
                if (String.IsNullOrEmpty(ownerContactId))
                {
                    ownerContactId = m_sOwnerContactId;
                }

                lock (((ICollection)m_userGroupRights4Owner).SyncRoot)
                {
                    if (m_userGroupRights4Owner.ContainsKey(ownerContactId))
                    {
                        groupRights.AddRange(m_userGroupRights4Owner[ownerContactId]);
                    }
                }
                return groupRights;
            }
        }

        /// <summary>
        /// Mirrors ReplaceGroupRights for the individual rights table: same owner-id fallback, same
        /// lock order, same remove-then-add replacement and same swallowed exceptions.
        /// </summary>
        public void ReplaceIndividualRights(string ownerContactId, List<UserDynamicRights> dynamicIndividualRights)
        {
            if (String.IsNullOrEmpty(ownerContactId))
            {
                ownerContactId = m_sOwnerContactId;
            }

            try
            {
                lock (_synroot)
                {
                    lock (((ICollection)m_userIndividualRights4Owner).SyncRoot)
                    {
                        if (m_userIndividualRights4Owner.ContainsKey(ownerContactId))
                        {
                            m_userIndividualRights4Owner.Remove(ownerContactId);
                        }

                        m_userIndividualRights4Owner.Add(ownerContactId, dynamicIndividualRights);
                    }

                }

            }
            catch (Exception ex)
            {
                m_Log.ErrorException("ReplaceGroupRights Exception", ex);
            }
        }

        /// <summary>
        /// Mirrors GetGroupRights for the individual table. The caller always gets its own list,
        /// which is empty when the owner has no entry.
        /// </summary>
        public List<UserDynamicRights> GetIndividualRights(string ownerContactId = null)
        {
            lock (_synroot)
            {
                List<UserDynamicRights> individualRights = new List<UserDynamicRights>();
                if (String.IsNullOrEmpty(ownerContactId))
                {
                    ownerContactId = m_sOwnerContactId;
                }

                lock (((ICollection)m_userIndividualRights4Owner).SyncRoot)
                {
                    if (m_userIndividualRights4Owner.ContainsKey(ownerContactId))
                    {
                        individualRights.AddRange(m_userIndividualRights4Owner[ownerContactId]);
                    }
                }
                return individualRights;
            }
        }

        /// <summary>
        /// Takes only the dictionary SyncRoot locks, not _synroot. A null, empty or whitespace id
        /// empties both tables for every owner; any other id removes just that owner's entry, and
        /// an unknown id is ignored.
        /// </summary>
        internal void CleanUp(string ownerContactId)
        {
            lock (((ICollection)m_userGroupRights4Owner).SyncRoot)
            {
                if (String.IsNullOrWhiteSpace(ownerContactId))
                {
                    m_userGroupRights4Owner.Clear();
                }
                else if (m_userGroupRights4Owner.ContainsKey(ownerContactId))
                {
                    m_userGroupRights4Owner.Remove(ownerContactId);
                }
            }

            lock (((ICollection)m_userIndividualRights4Owner).SyncRoot)
            {
                if (String.IsNullOrWhiteSpace(ownerContactId))
                {
                    m_userIndividualRights4Owner.Clear();
                }
                else if (m_userIndividualRights4Owner.ContainsKey(ownerContactId))
                {
                    m_userIndividualRights4Owner.Remove(ownerContactId);
                }
            }
        }


        #region IClonable Member

        /// <summary>
        /// The global rights are copied through UserDynamicRights.Clone. The two tables are rebuilt
        /// as new dictionaries, but each value is the same List object as in the source, since the
        /// cast does not copy. Replacing an owner's entry in one instance leaves the other alone,
        /// while changing the items of a shared list is seen by both.
        /// </summary>
        public object Clone()
        {
            DynamicRightProviderDatas clonedObj;


            lock (_synroot)
            {
                // create new instance
                clonedObj = new DynamicRightProviderDatas(this.m_sOwnerContactId);

                lock (((ICollection)m_userGroupRights4Owner).SyncRoot)
                {
                    // clone the members
                    clonedObj._DynamicGlobalUserRights = (UserDynamicRights)this._DynamicGlobalUserRights.Clone();
                }

                lock (((ICollection)m_userGroupRights4Owner).SyncRoot)
                {
                    clonedObj.m_userGroupRights4Owner = new Dictionary<string, List<UserDynamicRights>>();
                    foreach (var keyValuePair in this.m_userGroupRights4Owner)
                    {
                        clonedObj.m_userGroupRights4Owner.Add(keyValuePair.Key, (List<UserDynamicRights>)keyValuePair.Value);
                    }
                }

                lock (((ICollection)m_userIndividualRights4Owner).SyncRoot)
                {
                    clonedObj.m_userIndividualRights4Owner = new Dictionary<string, List<UserDynamicRights>>();
                    foreach (var keyValuePair in this.m_userIndividualRights4Owner)
                    {
                        clonedObj.m_userIndividualRights4Owner.Add(keyValuePair.Key, (List<UserDynamicRights>)keyValuePair.Value);
                    }
                }
            }
            return clonedObj;
        }

        #endregion


        #region IDisposable Members

        /// <summary>
        /// CleanUp(null) already empties both tables. The instance keeps its dictionaries and
        /// global rights, so it can be refilled after Dispose.
        /// </summary>
        public void Dispose()
        {
            lock (_synroot)
            {
                this.CleanUp(null);
                if (_DynamicGroupUserRights != null)
                {
                    lock (((ICollection)this._DynamicGroupUserRights).SyncRoot)
                    {
                        _DynamicGroupUserRights.Clear();
                    }
                }
            }
        }

        #endregion

        #region misc methods

        /// <summary>
        /// Compares only the global rights through UserDynamicRights.Equals. A null argument gives
        /// false. When both sides hold null global rights the result is true, and when only this
        /// side holds null it is false.
        /// </summary>
        public bool EqualsGlobalRights(DynamicRightProviderDatas rightsProviderData2)
        {
            if (rightsProviderData2 == null) return false;

            lock (_synroot)
            {
                var rights1 = this._DynamicGlobalUserRights;
                var rights2 = rightsProviderData2.m_userGlobalRights;

                if (rights1 != null)
                    return rights1.Equals(rights2);

                return (rights2 == null);
            }
        }

        #endregion


    }
}
