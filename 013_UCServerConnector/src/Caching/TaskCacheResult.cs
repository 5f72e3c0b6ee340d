/*
 * Holds a list of database tasks as a cache result that counts as valid for any find options, and
 * can produce a copy of that list with each task cloned.
 */
namespace UCServerConnector.Caching
{
	using System;
	using System.Collections.Generic;
	using UCServerConnector.Model;

    internal class TaskCacheResult : ICacheResult, ICloneable
    {
        private readonly List<NetDatabaseTask> m_tasks;
        /// <summary>
        /// Returns the stored list itself, so changes made through it alter the cached result.
        /// </summary>
        internal List<NetDatabaseTask> Tasks
        {
            get { return m_tasks; }
        }

		internal TaskCacheResult(List<NetDatabaseTask> result)
		{
            m_tasks = result;
		}

        #region ICacheResult Members

        public bool IsValid(IFindOptions findOptions)
        {
            return true;
        }

        #endregion

        #region ICloneable Members

        /// <summary>
        /// Returns a List of per-item clones, not a TaskCacheResult, and null when no list is
        /// stored.
        /// </summary>
        public object Clone()
        {
            if(m_tasks != null)
            {
                List<NetDatabaseTask> clonedTasks = new List<NetDatabaseTask>();
                m_tasks.ForEach(item => clonedTasks.Add((NetDatabaseTask)item.Clone()));
                return clonedTasks;
            }
            else
            {
                return null;
            }            
        }

        #endregion
    }
}
