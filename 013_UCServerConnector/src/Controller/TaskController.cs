/*
 * Wraps the task operations of one server connection. It sends query, count, add, modify,
 * delegate, state, reminder and remove requests through the connection's protocol object, and
 * turns each protocol result into a return value plus an ErrorInfo. From construction until
 * CleanUp it also listens for the server's task added, modified and removed notifications. On each
 * one it updates a list of upcoming tasks and its count, patches the search results held by the
 * cache manager, and then raises TaskEntryChanged. Query results can be stored in that cache, and
 * served from it, under a user GUID and an ETag.
 */
using ENetASNLibV4;
using ENetCLRLib;
using Jallavik.Shared.Common;
using NLog;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using UCServerConnector.Caching;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector.Controller
{
    /// <summary>
    /// Subscribes to the protocol's task notifications when built; CleanUp must run before the
    /// connection is dropped, or the subscriptions keep this instance reachable.
    /// </summary>
    internal class TaskController : ControllerBase
    {
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Raised by OnTaskChanges after every add, modify or remove notification, once the cached
        /// search results have been patched.
        /// </summary>
        public event TaskControllerEvent TaskEntryChanged;

        /// <summary>
        /// Holds only tasks for which AddTaskToUpcomingList returned true; every read or write goes
        /// through a lock on its ICollection.SyncRoot.
        /// </summary>
        private volatile List<NetDatabaseTask> m_oCache4UpcomingTasks;
        /// <summary>
        /// Null means the count is unknown, so GetUpcomingTaskCount must ask the server; the
        /// notification handlers and GetUpcomingTaskCount set it to the list's Count after each
        /// change.
        /// </summary>
        private long? m_upcomingTaskCount = null;

        internal TaskController(Client client) : base(client)
        {
            m_oCache4UpcomingTasks = new List<NetDatabaseTask>();
            // Subscribing in the constructor means notifications can arrive before the caller
            // holds a reference to this controller.
            GetEvents();
        }
        void GetEvents()
        {
            var protocol = m_Connection.protocol;
            protocol.TaskItemsAdded += new ENetROSEInterfaceROSE.asnTaskItemsAdded(this.protocol_TaskItemsAdded);
            protocol.TaskItemsModified += new ENetROSEInterfaceROSE.asnTaskItemsModified(this.protocol_TaskItemsModified);
            protocol.TaskItemsRemoved += new ENetROSEInterfaceROSE.asnTaskItemsRemoved(this.protocol_TaskItemsRemoved);
        }

        protected internal override void CleanUp()
        {
            // Unsubscribing with new delegate instances works because delegate equality compares
            // target and method, so these remove the handlers added in GetEvents.
            m_Connection.protocol.TaskItemsAdded -= new ENetROSEInterfaceROSE.asnTaskItemsAdded(this.protocol_TaskItemsAdded);
            m_Connection.protocol.TaskItemsModified -= new ENetROSEInterfaceROSE.asnTaskItemsModified(this.protocol_TaskItemsModified);
            m_Connection.protocol.TaskItemsRemoved -= new ENetROSEInterfaceROSE.asnTaskItemsRemoved(this.protocol_TaskItemsRemoved);

            // The upcoming list is emptied, but m_upcomingTaskCount keeps its last value.
            lock (((ICollection)m_oCache4UpcomingTasks).SyncRoot)
            {
                m_oCache4UpcomingTasks.Clear();
            }
            
            // The base cleanup runs last, after this class has stopped listening.
            base.CleanUp();
        }

        /// <summary>
        /// Applies one change notification to every cached search result, records the event if the
        /// client stores events, and then calls each subscriber. Add events patch no cached result,
        /// so a cached search keeps its old entries until it is run again. For remove events,
        /// matching IDs are deleted from each result. For modify events, only tasks a result
        /// already holds are replaced in place.
        /// </summary>
        private void OnTaskChanges(TaskChangeArgs e)
        {
            List<NetDatabaseTask> removedTasks = null;
            
            // The cache manager lock is held across the patching, the event store and all handler
            // calls, so a handler that blocks also blocks cache access on other threads.
            lock (((ICollection)m_cacheManager).SyncRoot)
            {
                foreach (var cacheContent in m_cacheManager.GetAllCacheResults())
                {
                    List<CacheManagerResultItem> cachedValues = cacheContent.Value.GetCacheItems();
                    foreach (var cachedValue in cachedValues)
                    {
                        // Every cached result is cast to TaskCacheResult; GetTaskEntries adds only
                        // that type to the cache manager.
                        TaskCacheResult itemValues = (TaskCacheResult)cachedValue.result;

                        if (e.EventType == TaskEventType.TASK_REMOVE)
                        {
                            foreach (string id in e.TaskIDs)
                            {
                                // RemoveAll deletes every copy of the ID, so a result that holds
                                // the same task twice loses both copies.
                                itemValues.Tasks.RemoveAll(t => t.sTaskID == id);
                            }
                        }
                        else if (e.EventType == TaskEventType.TASK_MODIFY)
                        {
                            foreach (var netDatabaseTask in e.Tasks)
                            {
                                // Tasks that a result does not already hold are not added to it;
                                // the modify only replaces existing entries.
                                if (itemValues.Tasks.Where(t => t.sTaskID == netDatabaseTask.sTaskID).Any())
                                {
                                    for (int index = 0; index < itemValues.Tasks.Count; ++index)
                                    {
                                        if (itemValues.Tasks[index].sTaskID == netDatabaseTask.sTaskID)
                                        {
                                            // The list is created lazily, so it stays null for add
                                            // and remove events and for modifies that touched no
                                            // cached result; AddEvent then receives null.
                                            if (removedTasks == null)
                                                removedTasks = new List<NetDatabaseTask>();
                                            // The old version is recorded once per ID across all
                                            // results. If task X sits in two cached searches, only
                                            // the copy from the first search walked is kept in
                                            // removedTasks.
                                            if (!removedTasks.Any(t => t.sTaskID == itemValues.Tasks[index].sTaskID))
                                                removedTasks.Add(itemValues.Tasks[index]);
                                            // Both matching slots are overwritten with the same
                                            // new NetDatabaseTask object, so the cached results
                                            // end up sharing one instance.
                                            itemValues.Tasks[index] = netDatabaseTask;
                                        }
                                            
                                    }
                                }
                            }
                        }
                    }
                }

                if (m_Client._bStoreEvents)
                {
                    m_Client.AddEvent(removedTasks, e, E_UCEVENTSTORE_ARG_TYPE.TaskChangeEventArgs);
                }

                // Copying the delegate to a local first means a subscriber removed on another
                // thread cannot turn the null check into a null call.
                TaskControllerEvent handler = TaskEntryChanged;
                if (handler != null)
                {
                    // Each subscriber is called on its own, so an exception in one is logged and
                    // the rest still run.
                    foreach (TaskControllerEvent d in handler.GetInvocationList())
                    {
                        var syncInvoker = d.Target as ISynchronizeInvoke;

                        try
                        {
                            // A target that implements ISynchronizeInvoke and reports
                            // InvokeRequired is called on its own thread; Invoke blocks until that
                            // call returns.
                            if (syncInvoker != null && syncInvoker.InvokeRequired)
                            {
                                syncInvoker.Invoke(d, new object[] { this, e });
                            }
                            else
                            {
                                d(this, e);
                            }
                        }
                        catch (Exception ex)
                        {
                            m_Log.Error("OnTaskChanges: {0} at {1}", ex.Message, ex.StackTrace);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Server notification of new tasks: it converts and de-duplicates them, adds the upcoming
        /// ones to the local list, then hands all of them to OnTaskChanges.
        /// </summary>
        private void protocol_TaskItemsAdded(object sender, AsnTaskItemsAddedArgument argument)
        {
            if(m_Log.IsDebugEnabled) 
                m_Log.Debug("asn1Call protocol_TaskItemsAdded {0}", m_Client.ToLogString());

            // A missing list or element array is logged and the notification dropped; no event is
            // raised.
            if (argument.listTasks == null || argument.listTasks.elements == null)
            {
                m_Log.Error("Error in AsnTaskItemsAddedArgument");
                return;
            }
            List<NetDatabaseTask> addedTasks;
            List<string> addedTaskIDs;

            // Every notification handler locks _syncroot, then the upcoming list, then (inside
            // OnTaskChanges) the cache manager, always in that order.
            lock (_syncroot)
            {
                addedTasks = new List<NetDatabaseTask>();
                addedTaskIDs = new List<string>();

                lock (((ICollection)m_oCache4UpcomingTasks).SyncRoot)
                {
                    for (int i = 0; i < argument.listTasks.elements.Length; i++)
                    {
                        NetDatabaseTask task = new NetDatabaseTask(argument.listTasks.elements[i]);
                        string taskID = task.sTaskID;
                        // De-duplication covers only this one notification: for elements A, B, A
                        // the event gets [A, B] and the second A is skipped, so the first copy
                        // wins.
                        if (!addedTaskIDs.Contains(taskID))
                        {
                            addedTaskIDs.Add(taskID);
                            addedTasks.Add(task);

                            // The task is appended without looking for an entry with the same ID
                            // already in the upcoming list.
                            if (AddTaskToUpcomingList(task))
                            {
                                m_oCache4UpcomingTasks.Add(task);
                            }
                        }
                    }
                    // Refreshing the count here lets GetUpcomingTaskCount answer without a server
                    // call.
                    m_upcomingTaskCount = m_oCache4UpcomingTasks.Count;
                }
                // The event carries every distinct added task, not only the upcoming ones.
                TaskChangeArgs e = new TaskChangeArgs(addedTasks,
                                               TaskEventType.TASK_ADD, new OptionalParameters(argument.optionalParams));
                OnTaskChanges(e);
            }
        }

        /// <summary>
        /// Server notification of changed tasks. Each distinct task replaces its entry in the
        /// upcoming list, and the whole set goes to OnTaskChanges, which replaces matching entries
        /// in the cached search results.
        /// </summary>
        private void protocol_TaskItemsModified(object sender, AsnTaskItemsModifiedArgument argument)
        {
            if (m_Log.IsDebugEnabled) 
                m_Log.Debug("asn1Call protocol_TaskItemsModified {0}", m_Client.ToLogString());

            if (argument.listTasks == null || argument.listTasks.elements == null)
            {
                m_Log.Error("Error in AsnTaskItemsModifiedArgument");
                return;
            }
            List<NetDatabaseTask> modifiedTasks;
            List<string> modifiedTaskIDs;

            lock (_syncroot)
            {
                modifiedTasks = new List<NetDatabaseTask>();
                modifiedTaskIDs = new List<string>();

                lock (((ICollection)m_oCache4UpcomingTasks).SyncRoot)
                {
                    for (int i = 0; i < argument.listTasks.elements.Length; i++)
                    {
                        NetDatabaseTask task = new NetDatabaseTask(argument.listTasks.elements[i]);
                        string taskID = task.sTaskID;
                        if (!modifiedTaskIDs.Contains(taskID))
                        {
                            modifiedTaskIDs.Add(taskID);
                            modifiedTasks.Add(task);

                            // The old entry is removed first and the new one re-added only if it
                            // still qualifies, so a task now marked DONE drops out of the upcoming
                            // list.
                            m_oCache4UpcomingTasks.RemoveAll(t => t.sTaskID == task.sTaskID);

                            if (AddTaskToUpcomingList(task))
                            {
                                m_oCache4UpcomingTasks.Add(task);
                            }
                        }
                    }
                    m_upcomingTaskCount = m_oCache4UpcomingTasks.Count;
                }
                TaskChangeArgs e = new TaskChangeArgs(modifiedTasks,
                                                  TaskEventType.TASK_MODIFY, new OptionalParameters(argument.optionalParams));
                OnTaskChanges(e);
            }
        }

        /// <summary>
        /// Server notification of deleted tasks; it carries only IDs, and the same IDs are removed
        /// from the upcoming list and, via OnTaskChanges, from every cached search.
        /// </summary>
        private void protocol_TaskItemsRemoved(object sender, AsnTaskItemsRemovedArgument argument)
        {
            if (m_Log.IsDebugEnabled) 
                m_Log.Debug("asn1Call protocol_TaskItemsRemoved {0}", m_Client.ToLogString());

            if (argument.u8slistTaskIDs == null || argument.u8slistTaskIDs.elements == null)
            {
                m_Log.Error("Error in AsnTaskItemsRemovedArgument");
                return;
            }
            List<string> removedTaskIDs;

            lock (_syncroot)
            {
                removedTaskIDs = new List<string>();

                lock (((ICollection)m_oCache4UpcomingTasks).SyncRoot)
                {
                    for (int i = 0; i < argument.u8slistTaskIDs.elements.Length; i++)
                    {
                        // Each ASN.1 string is converted before comparing, and duplicate IDs
                        // within the notification are handled once.
                        string sTaskId = Common.Asn1ToString(argument.u8slistTaskIDs.elements[i]);
                        if (!removedTaskIDs.Contains(sTaskId))
                        {
                            removedTaskIDs.Add(sTaskId);
                            m_oCache4UpcomingTasks.RemoveAll(t => t.sTaskID.Equals(sTaskId));
                        }
                    }
                    m_upcomingTaskCount = m_oCache4UpcomingTasks.Count;
                }
                // This TaskChangeArgs overload takes IDs, which is what the TASK_REMOVE branch of
                // OnTaskChanges reads through e.TaskIDs.
                TaskChangeArgs e = new TaskChangeArgs(removedTaskIDs,
                                               TaskEventType.TASK_REMOVE, new OptionalParameters(argument.optionalParams));
                OnTaskChanges(e);
            }
        }

        /// <summary>
        /// gets the count of upcoming tasks
        /// </summary>
        /// <param name="bForceRefresh">if true, data are refreshed in any case</param>
        /// <param name="error4User">if null, there was no error</param>
        /// <returns>count of upcoming tasks, if there was an error = null</returns>
        internal long? GetUpcomingTaskCount(bool bForceRefresh, out ErrorInfo error4User)
        {
            error4User = null;
            // A server query runs only when no count is known yet or the caller forces it;
            // otherwise the count kept up to date by the notification handlers is returned.
            if(!m_upcomingTaskCount.HasValue || bForceRefresh)
            {
                NetDatabaseTaskFindExtendedOptions netDatabaseTaskFindOptions = new NetDatabaseTaskFindExtendedOptions();
                // An empty user GUID and default find options are used, and the upcoming filter is
                // then applied locally to whatever the server returns.
                List<NetDatabaseTask> upcomingTasks = GetTaskEntries(Guid.Empty, netDatabaseTaskFindOptions, out error4User);
                if (upcomingTasks == null)
                {
                    // A null list with no error4User is returned without logging, yet the count is
                    // still reset.
                    if(error4User != null)
                        m_Log.Error("GetUpcomingTaskCount failed: {0} {1}", error4User, m_Client.ToLogString());
                    // Clearing the count makes the next call go back to the server instead of
                    // reporting a stale number.
                    m_upcomingTaskCount = null;
                    return null;
                }

                lock (((ICollection)m_oCache4UpcomingTasks).SyncRoot)
                {
                    // The list is rebuilt from scratch under its lock, so tasks that are no longer
                    // upcoming disappear.
                    m_oCache4UpcomingTasks.Clear();
                    foreach(NetDatabaseTask task in upcomingTasks)
                    {
                        if (AddTaskToUpcomingList(task))
                        {
                            m_oCache4UpcomingTasks.Add(task);
                        }
                    }
                    m_upcomingTaskCount = m_oCache4UpcomingTasks.Count;
                }
            }
            return m_upcomingTaskCount;
        }

        /// <summary>
        /// Takes one of three paths, chosen by newSearch. If newSearch is null, the server is
        /// queried and nothing is cached. If it is true, the server is queried and the filtered
        /// result is stored under userGuid and eTag. If it is false, the stored result is returned
        /// with no server call. Whenever newSearch is set, a non-empty eTag is required.
        /// </summary>
        internal List<NetDatabaseTask> GetTaskEntries(Guid userGuid, NetDatabaseTaskFindExtendedOptions netDatabaseTaskFindOptions, out ErrorInfo error4User)
        {
            List<NetDatabaseTask> taskEntries = new List<NetDatabaseTask>();
            error4User = null;

            // newSearch set with an empty ETag fails with -6 / -2015 before any request is made.
            if(netDatabaseTaskFindOptions.newSearch != null && netDatabaseTaskFindOptions.eTag == Guid.Empty)
            {
                error4User = new ErrorInfo(-6L, -2015L, "Es wurde kein ETag angebenen.", E_ERRORSOURCE.NETDBPROXY);
                return null;
            }
            if (netDatabaseTaskFindOptions.newSearch != null && netDatabaseTaskFindOptions.newSearch == false && netDatabaseTaskFindOptions.eTag != Guid.Empty)
            {
                // An unknown user/ETag pair gives error -2016, so a caller must first run the same
                // search with newSearch true to fill the cache.
                TaskCacheResult result = (TaskCacheResult)m_cacheManager.GetCacheResultDatas(userGuid, netDatabaseTaskFindOptions.eTag);
                if(result != null)
                    return result.Tasks;
                else
                {
                    error4User = new ErrorInfo(-6L, -2016L, "Der ETag ist ungültig.", E_ERRORSOURCE.NETDBPROXY);
                    return null;
                }
            }

            AsnTaskGetEntriesArgument asnTaskGetEntriesArg = new AsnTaskGetEntriesArgument();
            asnTaskGetEntriesArg.findOptions = netDatabaseTaskFindOptions.GetAsnObject();
            AsnTaskGetEntriesResult asnTaskGetEntriesResult = new AsnTaskGetEntriesResult();
            AsnRequestError asnTaskGetEntriesErrorResult = new AsnRequestError();
            
            if(m_Log.IsDebugEnabled) 
                m_Log.Debug("asn1Call Invoke_asnTaskGetEntries {0}", m_Client.ToLogString());

            // The call blocks until the server answers; its return code picks the branch below.
            long iReturn = m_Connection.protocol.Invoke_asnTaskGetEntries(
                asnTaskGetEntriesArg, asnTaskGetEntriesResult, asnTaskGetEntriesErrorResult, -1);

            switch ((E_PROTOCOLERROR)iReturn)
            {
                case E_PROTOCOLERROR.E_PROTOCOLERROR_NET_NOERROR:
                     {
                         // With OnlyWithStartDate set, tasks without a start date are dropped;
                         // without it they are kept whatever the date range is.
                         bool bStartDateHandling = netDatabaseTaskFindOptions.bsFlags.HasFlag(E_TASK_FILTER_FLAGS.OnlyWithStartDate);
                        
                         foreach (AsnNetDatabaseTask asnNetDatabaseTask in asnTaskGetEntriesResult.listTasks.elements)
                         {
                             bool addTask = true;
                             NetDatabaseTask netDatabaseTask = new NetDatabaseTask(asnNetDatabaseTask);

                             // DateTime.MinValue marks a task that has no start date.
                             bool hasStartDate = netDatabaseTask.dateStartDate != DateTime.MinValue;
                         
                             if (!hasStartDate && bStartDateHandling != false)
                             {
                                 addTask = false;
                                 continue;
                             }
                             else if (hasStartDate)
                             {
                                 // Both bounds are inclusive, and a bound left at
                                 // DateTime.MinValue is ignored. A start equal to dateStartDateTo
                                 // is kept; one a tick later is skipped.
                                 if (netDatabaseTaskFindOptions.dateStartDateTo > DateTime.MinValue)
                                 {
                                     addTask = netDatabaseTask.dateStartDate <= netDatabaseTaskFindOptions.dateStartDateTo;
                                     if (!addTask)
                                         continue;
                                 }
                                 if (netDatabaseTaskFindOptions.dateStartDateFrom > DateTime.MinValue)
                                 {
                                     addTask = netDatabaseTask.dateStartDate >= netDatabaseTaskFindOptions.dateStartDateFrom;
                                     if (!addTask)
                                         continue;
                                 }
                             }
                             
                             if(addTask)
                                taskEntries.Add(netDatabaseTask);
                         }
                         // Only the filtered list is cached, so later newSearch false reads return
                         // the same filtered entries.
                         if (netDatabaseTaskFindOptions.newSearch != null && netDatabaseTaskFindOptions.newSearch == true)
                             m_cacheManager.AddOrUpdateCache(userGuid, netDatabaseTaskFindOptions.eTag, new TaskCacheResult(taskEntries));
                         return taskEntries;
                     }
                case E_PROTOCOLERROR.E_PROTOCOLERROR_ERROROBJECT:
                     {
                         // The server sent an error object; ErrorInfo is built from it.
                         error4User = new ErrorInfo((E_PROTOCOLERROR)iReturn, asnTaskGetEntriesErrorResult);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                     break;
                default:
                     {
                         // Any other code is a transport or ROSE failure, described by
                         // SnaccROSEBase's error text.
                         error4User = new ErrorInfo(iReturn, iReturn, "ROSE_Error: " + SnaccROSEBase.GetErrorString(iReturn), E_ERRORSOURCE.E_ERROR_SOURCE_ASNROSEPROTOCOL);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                     break;
            }
            // Both error branches fall through to here, so null always comes with a non-null
            // error4User.
            return null;
        }

        /// <summary>
        /// Asks the server for the number of matching tasks. Unlike GetTaskEntries it applies no
        /// local start date filter and uses no cache.
        /// </summary>
        internal Int64? GetTaskEntriesCount(NetDatabaseTaskFindOptions netDatabaseTaskFindOptions, out ErrorInfo error4User)
        {
            error4User = null;

            AsnGetTaskEntryCountArgument asnGetTaskEntryCountArgument = new AsnGetTaskEntryCountArgument();
            asnGetTaskEntryCountArgument.findOptions = netDatabaseTaskFindOptions.GetAsnObject();
            AsnGetTaskEntryCountResult asnGetTaskEntryCountResult = new AsnGetTaskEntryCountResult();
            AsnRequestError asnGetTaskEntryCountErrorResult = new AsnRequestError();

            if(m_Log.IsDebugEnabled) 
                m_Log.Debug("asn1Call Invoke_asnGetTaskEntryCount {0}", m_Client.ToLogString());

            long iReturn = m_Connection.protocol.Invoke_asnGetTaskEntryCount(
                asnGetTaskEntryCountArgument, asnGetTaskEntryCountResult, asnGetTaskEntryCountErrorResult, -1);

            switch ((E_PROTOCOLERROR)iReturn)
            {
                case E_PROTOCOLERROR.E_PROTOCOLERROR_NET_NOERROR:
                     {
                         return (Int64)asnGetTaskEntryCountResult.iCount.mValue;
                     }
                case E_PROTOCOLERROR.E_PROTOCOLERROR_ERROROBJECT:
                     {
                         error4User = new ErrorInfo((E_PROTOCOLERROR)iReturn, asnGetTaskEntryCountErrorResult);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                     break;
                default:
                     {
                         error4User = new ErrorInfo(iReturn, iReturn, "ROSE_Error: " + SnaccROSEBase.GetErrorString(iReturn), E_ERRORSOURCE.E_ERROR_SOURCE_ASNROSEPROTOCOL);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                     break;
            }
            return null;
        }

        /// <summary>
        /// Creates one task on the server and returns the ID the server assigned, or null with
        /// error4User set.
        /// </summary>
        internal string AddTaskEntry(NetDatabaseTask netDatabaseTask, out ErrorInfo error4User)
        {
            error4User = null;
            AsnTaskAddEntryArgument asnTaskAddEntryArgument = new AsnTaskAddEntryArgument(netDatabaseTask.GetAsnObject());
            AsnTaskAddEntryResult asnTaskAddEntryResult = new AsnTaskAddEntryResult();
            AsnRequestError asnTaskAddEntryErrorResult = new AsnRequestError();

            if(m_Log.IsDebugEnabled) 
                m_Log.Debug("asn1Call Invoke_asnTaskAddEntry {0}", m_Client.ToLogString());

            long iReturn = m_Connection.protocol.Invoke_asnTaskAddEntry(
                asnTaskAddEntryArgument, asnTaskAddEntryResult, asnTaskAddEntryErrorResult, -1);

            switch ((E_PROTOCOLERROR)iReturn)
            {
                case E_PROTOCOLERROR.E_PROTOCOLERROR_NET_NOERROR:
                     {
                         // A transport success can still carry a non-zero iResult, which becomes
                         // an error with code 1 and that iResult as the detail.
                         if (asnTaskAddEntryResult.iResult.mValue == 0)
                             return Common.Asn1ToString(asnTaskAddEntryResult.u8sAddedTaskID);
                         error4User = new ErrorInfo(1L, asnTaskAddEntryResult.iResult.mValue, "AddTaskEntry Error", E_ERRORSOURCE.E_ERROR_SOURCE_ASNROSEPROTOCOL);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                    break;
                case E_PROTOCOLERROR.E_PROTOCOLERROR_ERROROBJECT:
                     {
                         error4User = new ErrorInfo((E_PROTOCOLERROR)iReturn, asnTaskAddEntryErrorResult);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                     break;
                default:
                     {
                         error4User = new ErrorInfo(iReturn, iReturn, "ROSE_Error: " + SnaccROSEBase.GetErrorString(iReturn), E_ERRORSOURCE.E_ERROR_SOURCE_ASNROSEPROTOCOL);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                     break;
            }
            return null;
        }

        /// <summary>
        /// Sends task IDs and new owners in one request; true only when the protocol reports no
        /// error.
        /// </summary>
        internal bool DelegateTaskEntries(List<string> listOwners, List<string> taskIds, out ErrorInfo error4User)
        {
            error4User = null;
            // The argument takes the task IDs first and the owner list second.
            AsnTaskDelegateEntriesArgument asnTaskDelegateEntriesArgument = new AsnTaskDelegateEntriesArgument(Common.StringListToASN1(taskIds), Common.StringListToASN1(listOwners));
            AsnTaskDelegateEntriesResult asnTaskDelegateEntriesResult = new AsnTaskDelegateEntriesResult();
            AsnRequestError asnTaskDelegateEntriesErrorResult = new AsnRequestError();

            if (m_Log.IsDebugEnabled) 
                m_Log.Debug("asn1Call Invoke_asnTaskDelegateEntries {0}", m_Client.ToLogString());

            long iReturn = m_Connection.protocol.Invoke_asnTaskDelegateEntries(
                asnTaskDelegateEntriesArgument, asnTaskDelegateEntriesResult, asnTaskDelegateEntriesErrorResult, -1);

            switch ((E_PROTOCOLERROR)iReturn)
            {
                case E_PROTOCOLERROR.E_PROTOCOLERROR_NET_NOERROR:
                    return true;
                case E_PROTOCOLERROR.E_PROTOCOLERROR_ERROROBJECT:
                     {
                         error4User = new ErrorInfo((E_PROTOCOLERROR)iReturn, asnTaskDelegateEntriesErrorResult);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                    break;
                default:
                     {
                         error4User = new ErrorInfo(iReturn, iReturn, "ROSE_Error: " + SnaccROSEBase.GetErrorString(iReturn), E_ERRORSOURCE.E_ERROR_SOURCE_ASNROSEPROTOCOL);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                    break;
            }
            return false;
        }

        /// <summary>
        /// Sends all given tasks in one modify request; the local caches change only when the
        /// server's modify notification arrives.
        /// </summary>
        internal bool ModifyTaskEntries(List<NetDatabaseTask> netDatabaseTasks, out ErrorInfo error4User)
        {
            error4User = null;

            // The ASN.1 list is sized to the input count and filled by index, so the order of
            // netDatabaseTasks is kept.
            AsnNetDatabaseTaskList asnNetDatabaseTasks = new AsnNetDatabaseTaskList(netDatabaseTasks.Count);
            int i = 0;
            foreach (NetDatabaseTask netDatabaseTask in netDatabaseTasks)
            {
                asnNetDatabaseTasks.elements[i] = netDatabaseTask.GetAsnObject();
                ++i;
            }
            AsnTaskModifyEntriesArgument asnTaskModifyEntriesArgument = new AsnTaskModifyEntriesArgument(asnNetDatabaseTasks);
            AsnTaskModifyEntriesResult asnTaskModifyEntriesResult = new AsnTaskModifyEntriesResult();
            AsnRequestError asnTaskModifyEntriesErrorResult = new AsnRequestError();

            if (m_Log.IsDebugEnabled) 
                m_Log.Debug("asn1Call Invoke_asnTaskModifyEntries {0}", m_Client.ToLogString());

            long iReturn = m_Connection.protocol.Invoke_asnTaskModifyEntries(
                asnTaskModifyEntriesArgument, asnTaskModifyEntriesResult, asnTaskModifyEntriesErrorResult, -1);

            switch ((E_PROTOCOLERROR)iReturn)
            {
                case E_PROTOCOLERROR.E_PROTOCOLERROR_NET_NOERROR:
                     return true;
                case E_PROTOCOLERROR.E_PROTOCOLERROR_ERROROBJECT:
                     {
                         error4User = new ErrorInfo((E_PROTOCOLERROR)iReturn, asnTaskModifyEntriesErrorResult);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                     break;
                default:
                     {
                         error4User = new ErrorInfo(iReturn, iReturn, "ROSE_Error: " + SnaccROSEBase.GetErrorString(iReturn), E_ERRORSOURCE.E_ERROR_SOURCE_ASNROSEPROTOCOL);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                     break;
            }
            return false;
        }

        /// <summary>
        /// Applies one state to all listed task IDs in one request, sending the enum as its integer
        /// value.
        /// </summary>
        internal bool SetTaskEntriesState(E_TASK_STATE eTaskState, List<string> TaskIDs, out ErrorInfo error4User)
        {
            error4User = null;
            AsnTaskSetEntriesStateArgument asnTaskSetEntriesStateArgument = new AsnTaskSetEntriesStateArgument((int)eTaskState, Common.StringListToASN1(TaskIDs));
            AsnTaskSetEntriesStateResult asnTaskSetEntriesStateResult = new AsnTaskSetEntriesStateResult();
            AsnRequestError asnTaskSetEntriesStateErrorResult = new AsnRequestError();

            if (m_Log.IsDebugEnabled) 
                m_Log.Debug("asn1Call Invoke_asnTaskSetEntriesState {0}", m_Client.ToLogString());

            long iReturn = m_Connection.protocol.Invoke_asnTaskSetEntriesState(
                asnTaskSetEntriesStateArgument, asnTaskSetEntriesStateResult, asnTaskSetEntriesStateErrorResult, -1);

            switch ((E_PROTOCOLERROR)iReturn)
            {
                case E_PROTOCOLERROR.E_PROTOCOLERROR_NET_NOERROR:
                    return true;
                case E_PROTOCOLERROR.E_PROTOCOLERROR_ERROROBJECT:
                     {
                         error4User = new ErrorInfo((E_PROTOCOLERROR)iReturn, asnTaskSetEntriesStateErrorResult);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                    break;
                default:
                     {
                         error4User = new ErrorInfo(iReturn, iReturn, "ROSE_Error: " + SnaccROSEBase.GetErrorString(iReturn), E_ERRORSOURCE.E_ERROR_SOURCE_ASNROSEPROTOCOL);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                    break;
            }
            return false;
        }

        /// <summary>
        /// Deletes the listed tasks on the server; the local lists are updated by the later remove
        /// notification.
        /// </summary>
        internal bool RemoveTaskEntries(List<string> TaskIds, out ErrorInfo error4User)
        {
            error4User = null;
            AsnTaskRemoveEntriesArgument asnTaskRemoveEntriesArgument = new AsnTaskRemoveEntriesArgument(Common.StringListToASN1(TaskIds));
            AsnTaskRemoveEntriesResult asnTaskRemoveEntriesResult = new AsnTaskRemoveEntriesResult();
            AsnRequestError asnTaskRemoveEntriesErrorResult = new AsnRequestError();

            if (m_Log.IsDebugEnabled) 
                m_Log.Debug("asn1Call Invoke_asnTaskRemoveEntries {0}", m_Client.ToLogString());

            long iReturn = m_Connection.protocol.Invoke_asnTaskRemoveEntries(
                asnTaskRemoveEntriesArgument, asnTaskRemoveEntriesResult, asnTaskRemoveEntriesErrorResult, -1);

            switch ((E_PROTOCOLERROR)iReturn)
            {
                case E_PROTOCOLERROR.E_PROTOCOLERROR_NET_NOERROR:
                     return true;
                case E_PROTOCOLERROR.E_PROTOCOLERROR_ERROROBJECT:
                     {
                         error4User = new ErrorInfo((E_PROTOCOLERROR)iReturn, asnTaskRemoveEntriesErrorResult);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                    break;
                default:
                     {
                         error4User = new ErrorInfo(iReturn, iReturn, "ROSE_Error: " + SnaccROSEBase.GetErrorString(iReturn), E_ERRORSOURCE.E_ERROR_SOURCE_ASNROSEPROTOCOL);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                    break;
            }
            return false;
        }

        /// <summary>
        /// Turns the reminder on or off for all listed tasks at once, with one shared reminder
        /// time.
        /// </summary>
        internal bool SetTaskEntriesReminder(List<string> TaskIds, bool bReminderActive, DateTime dateReminderTime, out ErrorInfo error4User)
        {
            error4User = null;
            // The reminder time goes over the wire as an OLE Automation date (days since the
            // OADate epoch as a double).
            AsnTaskSetEntriesReminderArgument asnTaskSetEntriesReminderArgument = new AsnTaskSetEntriesReminderArgument(Common.StringListToASN1(TaskIds), bReminderActive, dateReminderTime.ToOADate());
            AsnTaskSetEntriesReminderResult asnTaskSetEntriesReminderResult = new AsnTaskSetEntriesReminderResult();
            AsnRequestError asnTaskSetEntriesReminderErrorResult = new AsnRequestError();

            if (m_Log.IsDebugEnabled) 
                m_Log.Debug("asn1Call Invoke_asnTaskSetEntriesReminder {0}", m_Client.ToLogString());

            long iReturn = m_Connection.protocol.Invoke_asnTaskSetEntriesReminder(
                asnTaskSetEntriesReminderArgument, asnTaskSetEntriesReminderResult, asnTaskSetEntriesReminderErrorResult, -1);

            switch ((E_PROTOCOLERROR)iReturn)
            {
                case E_PROTOCOLERROR.E_PROTOCOLERROR_NET_NOERROR:
                     return true;
                case E_PROTOCOLERROR.E_PROTOCOLERROR_ERROROBJECT:
                     {
                         error4User = new ErrorInfo((E_PROTOCOLERROR)iReturn, asnTaskSetEntriesReminderErrorResult);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                    break;
                default:
                     {
                         error4User = new ErrorInfo(iReturn, iReturn, "ROSE_Error: " + SnaccROSEBase.GetErrorString(iReturn), E_ERRORSOURCE.E_ERROR_SOURCE_ASNROSEPROTOCOL);
                         m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                     }
                    break;
            }
            return false;
        }

        /// <summary>
        /// Changes one task's start date by fetching the task list, editing the matching task and
        /// sending it back whole through ModifyTaskEntries.
        /// </summary>
        internal bool SetStartTime(string taskID, DateTime startTime, out ErrorInfo error4User)
        {
            NetDatabaseTaskFindExtendedOptions netDatabaseTaskFindOptions = new NetDatabaseTaskFindExtendedOptions();
            // Fetched with an empty user GUID and default options, the same query
            // GetUpcomingTaskCount uses.
            List<NetDatabaseTask> netDatabaseTasks = GetTaskEntries(Guid.Empty, netDatabaseTaskFindOptions, out error4User);
            if (netDatabaseTasks == null)
                return false;
            // SingleOrDefault throws InvalidOperationException if the fetched list holds the ID
            // more than once.
            NetDatabaseTask task = netDatabaseTasks.Where(t => t.sTaskID == taskID).SingleOrDefault();
            if (task != null)
            {
                List<NetDatabaseTask> modifyTasks = new List<NetDatabaseTask>();
                modifyTasks.Add(task);
                task.dateStartDate = startTime;
                return ModifyTaskEntries(modifyTasks, out error4User);
            }

            // An ID missing from the fetched list gives error -6 / -2022.
            error4User = new ErrorInfo(-6L, -2022L, "Task with ID " + taskID + " not found!", E_ERRORSOURCE.NETDBPROXY);
            return false;
        }

        /// <summary>
        /// Decides membership in the upcoming list: a task qualifies when it is not DONE and its
        /// start date, its due date, or its reminder time (only while the reminder is active) is
        /// set and already past.
        /// </summary>
        private bool AddTaskToUpcomingList(NetDatabaseTask task)
        {
            bool addTask = false;
            if (task == null)
                return false;
            if (task.eState.Equals(E_TASK_STATE.DONE))
                return false;
            // All three dates are compared with the current UTC time.
            DateTime now = DateTime.UtcNow;

            // Any one condition is enough. A task with no start date, a due date one hour ago and
            // no reminder qualifies; a task whose only set date is tomorrow's due date does not.
            if ((task.dateStartDate < now && task.dateStartDate>DateTime.MinValue)
                || (task.dateDueDate < now && task.dateDueDate > DateTime.MinValue)
                || (task.bReminderActive && task.dateReminderTime < now && task.dateReminderTime > DateTime.MinValue))
            {
                addTask = true;
            }
            return addTask;
        }
    }
}
