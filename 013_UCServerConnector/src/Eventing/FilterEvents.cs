/*
 * A set of enum values backed by a list and exposed as ICollection<T>. Add ignores values already
 * present, SetAllEvents adds every value the enum defines, and Remove reports whether the value
 * was there.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace UCServerConnector.Eventing
{
    /// <summary>
    /// The constraint admits any IConvertible struct, such as int. SetAllEvents still needs an enum
    /// T, because Enum.GetValues throws for any other type.
    /// </summary>
    public class FilterEvents<T> : ICollection<T> where T: struct, IConvertible
    {
        readonly List<T> m_eventList = new List<T>();

        /// <summary>
        /// Creates a new instance of FilterEvents&lt;EventType&gt;
        /// </summary>
        internal FilterEvents()
        {
        }

        /// <summary>
        /// Goes through Add, so on a partly filled set only the missing values are appended, after
        /// the existing ones.
        /// </summary>
        public void SetAllEvents()
        {
            var eventenTypes = Enum.GetValues(typeof(T));
            foreach (var eventType in eventenTypes)
            {
                this.Add((T)eventType);
            }
        }

        public void RemoveAllEvents()
        {
            this.Clear();
        }

        #region ICollection<T> Members

        public IEnumerator<T> GetEnumerator()
        {
            return m_eventList.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// The duplicate check scans the list, so each Add is linear in Count, and insertion order
        /// is kept.
        /// </summary>
        public void Add(T item)
        {
            if (!m_eventList.Contains(item))
            {
                m_eventList.Add(item);
            }
        }

        public void Clear()
        {
            m_eventList.Clear();
        }

        public bool Contains(T item)
        {
            return m_eventList.Contains(item);
        }

        public void CopyTo(T[] array, int arrayIndex)
        {
            m_eventList.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Returns false without changing anything when the value is absent, otherwise the result
        /// of removing it from the list.
        /// </summary>
        public bool Remove(T item)
        {
            if (this.m_eventList.Contains(item))
            {
                Enum.GetNames(typeof(T));

                return this.m_eventList.Remove(item);                
            }

            return false;
        }

        public int Count
        {
            get { return m_eventList.Count; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        #endregion
    }	
}
