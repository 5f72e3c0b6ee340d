using System;
using System.Collections.Generic;
using UCServerConnector.Model;

namespace UCServerConnector.EventingArgs
{
    public class TaskChangeArgs : EventArgs
    {
        private readonly List<NetDatabaseTask> m_tasks;
        private readonly List<string> m_taskIDs;
        private readonly TaskEventType m_eventType;
        private readonly OptionalParameters m_optionalParameters;


        /// <summary>
        /// The task list is kept as passed; IDs are collected in first-seen order with duplicates
        /// dropped, so tasks [A, B, A] give IDs [A, B]. A null list throws when enumerated.
        /// </summary>
        internal TaskChangeArgs(List<NetDatabaseTask> eventTasks, TaskEventType eventType, OptionalParameters optionalParameters)
        {
            m_tasks = eventTasks;
            m_eventType = eventType;
            m_optionalParameters = optionalParameters;

            //calculate~ing taskid list
            m_taskIDs = new List<string>();
            // Contains makes this quadratic in the number of tasks, which is acceptable for
            // event-sized lists.
            foreach (NetDatabaseTask eventTask in m_tasks)
            {
                //dumm aber wahr: 2 tasks koennen die selbe callid haben (abgangsseite bei externem weiterleiten)
                //we use this id to get tasks back. doubled ids might be problematic if using webservices...
                //actually they are. Therefore we do NOT add doubled entries to the idlist 
                if (!m_taskIDs.Contains(eventTask.sTaskID))
                {
                    //id not found? add it!
                    m_taskIDs.Add(eventTask.sTaskID);
                }
            }
        }

        /// <summary>
        /// ID-only variant: Tasks stays null, so consumers must rely on TaskIDs for these events.
        /// </summary>
        internal TaskChangeArgs(IEnumerable<string> eventTaskIDs, TaskEventType eventType, OptionalParameters optionalParameters)
        {
            m_tasks = null;
            m_eventType = eventType;
            m_optionalParameters = optionalParameters;

            //calculate~ing taskid list
            m_taskIDs = new List<string>();
            foreach (string eventTask in eventTaskIDs)
            {
                //dumm aber wahr: 2 tasks koennen die selbe callid haben (abgangsseite bei externem weiterleiten)
                //we use this id to get tasks back. doubled ids might be problematic if using webservices...
                //actually they are. Therefore we do NOT add doubled entries to the idlist 
                if (!m_taskIDs.Contains(eventTask))
                {
                    //id not found? add it!
                    m_taskIDs.Add(eventTask);
                }
            }
        }
        /// <summary>
        /// gibt die Liste der geänderten Taskid's
        /// </summary>
        public List<string> TaskIDs
        {
            get { return m_taskIDs; }
        }

        /// <summary>
        /// gibt die geänderten Tasks (bzw. nur die ids bei Delete/Read)
        /// </summary>
        public List<NetDatabaseTask> Tasks
        {
            get { return m_tasks; }
        }

        /// <summary>
        /// gibt an, wie sich die angegebene Tasks geändert haben. 
        /// </summary>
        public TaskEventType EventType
        {
            get { return m_eventType; }
        }

        /// <summary>
        /// gibt Details zur aufgetretenen Änderung
        /// </summary>
        internal OptionalParameters OptionalParameters
        {
            get { return m_optionalParameters; }
        }
    }
}
