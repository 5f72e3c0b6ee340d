/*
 * Wraps the appointment services of a server connection reached through an ASN.1 protocol object
 * inherited from ControllerBase, along with the client used in log lines and a cache manager.
 * Every service method follows the same sequence. It builds an Asn argument, an empty result
 * object and an AsnRequestError, then calls the matching Invoke_ method synchronously. It then
 * turns the returned protocol code into a bool or list plus an ErrorInfo in the out parameter
 * error4User, which stays null on success. SetEntry checks its input locally before calling.
 * GetAllEntriesForUser can answer from, or fill, a per-user cache keyed by an eTag Guid.
 */
using ENetASNLibV4;
using NLog;
using UCServerConnector.Model;
using System;
using System.Collections.Generic;
using System.Linq;
using UCServerConnector.Caching;

namespace UCServerConnector.Controller
{
    /// <summary>
    /// Declares no connection or cache fields of its own. m_Connection, m_Client and m_cacheManager
    /// are used here but come from ControllerBase.
    /// </summary>
    internal class AppointmentController : ControllerBase
    {
        #region members

        /// <summary>
        /// A single static NLog logger is shared by every instance and named after this class.
        /// </summary>
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        #endregion //members

        #region construction        

        /// <summary>
        /// Only forwards the client to the base constructor. Nothing is added here.
        /// </summary>
        internal AppointmentController(Client client) : base(client)
        {
        }
        #endregion //construction
        #region methods       

        /// <summary>
        /// Sets an appointment entry on the server
        /// </summary>
        internal bool SetEntry(AppointmentEntry appointment, out ErrorInfo error4User)
        {
            // The model is converted to its ASN form first, so the checks below look at exactly
            // the values that will be sent.
            AsnAppointmentEntry asnAppointment = appointment.GetAsnObject();
            // stEnd and stStart carry OLE automation date numbers. They are turned into DateTime
            // values only for the start/end check.
            var dateTimeEnd = Common.FromOADate(asnAppointment.stEnd.mValue);
            var dateTimeStart = Common.FromOADate(asnAppointment.stStart.mValue);
            // The entry id is read back from the ASN string so the empty-id check matches what
            // goes on the wire.
            string sEntryId = ENetCLRLib.Common.Asn1ToString(asnAppointment.u8sEntryID);

            error4User = null;
            // CalculateDuration returns whole minutes and 0 whenever start is not strictly before
            // end. The zero check therefore rejects equal or reversed times, and also spans under
            // one minute: start 10:00:00, end 10:00:30 gives 0.5 minutes, truncated to 0, so the
            // call fails with -2020.
            var duration = CalculateDuration(dateTimeStart, dateTimeEnd);
            if (duration == 0)
            {
                error4User = new ErrorInfo(-6, -2020, "Start date has to be before end date",
                                           Jallavik.Shared.Common.E_ERRORSOURCE.LOCAL);
                // This rejection is logged at Error level with the client context. The empty-id
                // rejection below is logged only at Debug level.
                m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                return false;

            }

            // Runs after the time check, so an entry that fails both checks reports the time error
            // (-2020), not -2021.
            if (sEntryId == "")
            {
                error4User = new ErrorInfo(-6, -2021, "sEntryID is empty",
                                           Jallavik.Shared.Common.E_ERRORSOURCE.LOCAL);
                if (m_Log.IsDebugEnabled)
                    m_Log.Debug(error4User.GetError4Log());

                return false;
            }

            // The argument wraps the already converted ASN entry. No further copy of the model is
            // made.
            var callArgument = new AsnAppointmentSetEntryArgument(asnAppointment);

            // The result object is filled by the call but never read afterwards. Only the returned
            // protocol code decides the outcome.
            var result = new AsnAppointmentSetEntryResult();
            var asnError = new AsnRequestError();

            // The IsDebugEnabled guard keeps ToLogString from being built when debug output is
            // off.
            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnAppointmentSetEntry {0}", m_Client.ToLogString());

            //Aufruf Dienst
            long protocolError = m_Connection.protocol.Invoke_asnAppointmentSetEntry(callArgument, result, asnError, -1);

            // Ergebnisbehandlung
            switch ((Jallavik.Shared.Common.E_PROTOCOLERROR)protocolError)
            {
                // On success error4User keeps the null assigned above.
                case Jallavik.Shared.Common.E_PROTOCOLERROR.NOERROR:
                    return true;
                // The server reported a request error. asnError, filled by the call, is passed as
                // Asn1Type so ErrorInfo builds the user error from the server's answer.
                case Jallavik.Shared.Common.E_PROTOCOLERROR.SERVICE_ERROR:
                    error4User = new ErrorInfo(protocolError, (Com.Garlabex.Asn1.Runtime.Asn1Type)asnError,
                                               Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
                // Any other code is a protocol-level failure. The code is used for both ErrorInfo
                // numbers, and the text comes from SnaccROSEBase.GetErrorString with a
                // "ROSE_Error: " prefix.
                default:
                    error4User = new ErrorInfo(protocolError, protocolError,
                                               "ROSE_Error: " +
                                               ENetCLRLib.SnaccROSEBase.GetErrorString(protocolError),
                                               Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
            }
        }
 
        /// <summary>
        /// Removes an appointment entry from the server
        /// </summary>
        internal bool RemoveEntry(string sEntryID, out ErrorInfo error4User)
        {
            error4User = null;
            // The id is passed through unchecked. Unlike SetEntry, an empty id is left for the
            // server to judge.
            var callArgument = new AsnAppointmentRemoveEntryArgument(sEntryID);

            var result = new AsnAppointmentRemoveEntryResult();
            var asnError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnAppointmentRemoveEntry {0}", m_Client.ToLogString());

            //Aufruf Dienst
            long protocolError = m_Connection.protocol.Invoke_asnAppointmentRemoveEntry(callArgument, result, asnError, -1);

            // Ergebnisbehandlung
            switch ((Jallavik.Shared.Common.E_PROTOCOLERROR)protocolError)
            {
                // Same mapping as SetEntry: true on NOERROR, and a server or ROSE ErrorInfo plus
                // an Error log otherwise.
                case Jallavik.Shared.Common.E_PROTOCOLERROR.NOERROR:
                    return true;
                case Jallavik.Shared.Common.E_PROTOCOLERROR.SERVICE_ERROR:
                    error4User = new ErrorInfo(protocolError, (Com.Garlabex.Asn1.Runtime.Asn1Type)asnError,
                                               Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
                default:
                    error4User = new ErrorInfo(protocolError, protocolError,
                                               "ROSE_Error: " +
                                               ENetCLRLib.SnaccROSEBase.GetErrorString(protocolError),
                                               Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
            }
        }
 
        /// <summary>
        /// Gets a list of appointmet entries from the server (uses eTag caching)
        /// </summary>
        internal List<AppointmentEntry> GetAllEntriesForUser(Guid userGuid, string sOwner,
                                                            AppointmentEntryFindExtendedOptions findOptions,
                                                            out ErrorInfo error4User)
        {
            error4User = null;
            var result = new List<AppointmentEntry>();
            // newSearch works as three states. Null means fetch with no caching. True means fetch,
            // filter, and store the result under eTag. False means answer only from the cache. Any
            // non-null newSearch needs a non-empty eTag: newSearch=true with Guid.Empty returns
            // null with -2015 and makes no server call.
            if (findOptions.newSearch.HasValue && findOptions.eTag == Guid.Empty)
            {
                error4User = new ErrorInfo(-6, -2015, "Es wurde kein ETag angebenen.", Jallavik.Shared.Common.E_ERRORSOURCE.LOCAL);
                return null;
            }
            else if (!findOptions.newSearch.GetValueOrDefault() && findOptions.newSearch.HasValue && findOptions.eTag != Guid.Empty) //Cache
            {
                // The lookup is keyed by both the user Guid and the eTag. A hit returns the stored
                // list without a server call, so this request's dateFrom/dateTo are not applied;
                // the list reflects the filters of the request that stored it.
                var cachedDatas = (AppointmentCacheResult)m_cacheManager.GetCacheResultDatas(userGuid, findOptions.eTag);
                if (cachedDatas != null)
                    return cachedDatas.Appointments;
                else
                {
                    // Nothing is stored under this user and eTag, so the call fails with -2016
                    // instead of falling back to a server fetch.
                    error4User = new ErrorInfo(-6, -2016, "Der ETag ist ungültig.", Jallavik.Shared.Common.E_ERRORSOURCE.LOCAL);
                    return null;
                }
            }
            
            // Reached when newSearch is null or true. Only the owner string is sent, so all date
            // filtering happens locally below.
            var callArgument = new AsnAppointmentGetAllEntriesForUserArgument(sOwner);
            var asnResult = new AsnAppointmentGetAllEntriesForUserResult();
            var asnError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnAppointmentGetAllEntriesForUser {0}", m_Client.ToLogString());

            //Aufruf Dienst
            long protocolError = m_Connection.protocol.Invoke_asnAppointmentGetAllEntriesForUser(callArgument, asnResult, asnError, -1);

            // Ergebnisbehandlung
            switch ((Jallavik.Shared.Common.E_PROTOCOLERROR)protocolError)
            {
                case Jallavik.Shared.Common.E_PROTOCOLERROR.NOERROR:
                    // Logs the count received from the server, before the date filters reduce it.
                    var infoMsg = string.Format("{0} Appointment get for user {1}", asnResult.listAppointments.elements.Length, sOwner);
                    m_Log.Info(infoMsg);
                    foreach (AsnAppointmentEntry appointment in asnResult.listAppointments.elements)
                    {
                        result.Add(new AppointmentEntry(appointment));
                    }

                    // DateTime.MinValue, the default, means no lower bound. Otherwise only entries
                    // starting at or after dateFrom are kept.
                    if (findOptions.dateFrom > DateTime.MinValue)
                        result = result.Where(a => a.dateStart >= findOptions.dateFrom).ToList();
                    // The upper bound tests the entry's end, not its start. An entry that starts
                    // inside the range but ends after dateTo is dropped, so only entries fully
                    // inside both bounds remain.
                    if (findOptions.dateTo > DateTime.MinValue)
                        result = result.Where(a => a.dateEnd <= findOptions.dateTo).ToList();

                    // Only when newSearch is true. The filtered list, not the raw server list, is
                    // what later cached reads return.
                    if (findOptions.newSearch.GetValueOrDefault() && findOptions.newSearch.HasValue)
                    {
                        m_cacheManager.AddOrUpdateCache(userGuid, findOptions.eTag, new AppointmentCacheResult(result), 0);
                    }

                    return result;

                // On either failure path the method returns null rather than an empty list, so
                // callers must check for null or error4User.
                case Jallavik.Shared.Common.E_PROTOCOLERROR.SERVICE_ERROR:
                    error4User = new ErrorInfo(protocolError, (Com.Garlabex.Asn1.Runtime.Asn1Type)asnError,
                           Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                    return null;
                default:
                    error4User = new ErrorInfo(protocolError, protocolError,
                                               "ROSE_Error: " +
                                               ENetCLRLib.SnaccROSEBase.GetErrorString(protocolError),
                                               Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                    return null;
            }
        }        

        /// <summary>
        /// Gets a list of current actual appointment entries from the server
        /// </summary>
        internal List<AppointmentEntry> GetActualEntriesForUser(string sOwner,
                                                            AppointmentEntryFindExtendedOptions findOptions,
                                                            out ErrorInfo error4User)
        {
            error4User = null;
            var result = new List<AppointmentEntry>();            

            // Only the owner is sent. The returned entries are wrapped as they come, with no local
            // date filtering or caching.
            var callArgument = new AsnAppointmentGetActualEntryForUserArgument(sOwner);
            var asnResult = new AsnAppointmentGetActualEntryForUserResult();
            var asnError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnAppointmentGetActualEntrysForUser {0}", m_Client.ToLogString());

            //Aufruf Dienst
            long protocolError = m_Connection.protocol.Invoke_asnAppointmentGetActualEntrysForUser(callArgument, asnResult, asnError, -1);

            // Ergebnisbehandlung
            switch ((Jallavik.Shared.Common.E_PROTOCOLERROR)protocolError)
            {
                case Jallavik.Shared.Common.E_PROTOCOLERROR.NOERROR:
                    // Uses the same log text as GetAllEntriesForUser, so the two calls cannot be
                    // told apart by this Info line.
                    var infoMsg = string.Format("{0} Appointment get for user {1}", asnResult.listAppointments.elements.Length, sOwner);
                    m_Log.Info(infoMsg);
                    foreach (AsnAppointmentEntry appointment in asnResult.listAppointments.elements)
                    {
                        result.Add(new AppointmentEntry(appointment));
                    }

                    return result;

                case Jallavik.Shared.Common.E_PROTOCOLERROR.SERVICE_ERROR:
                    error4User = new ErrorInfo(protocolError, (Com.Garlabex.Asn1.Runtime.Asn1Type)asnError,
                           Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                    return null;
                default:
                    error4User = new ErrorInfo(protocolError, protocolError,
                                               "ROSE_Error: " +
                                               ENetCLRLib.SnaccROSEBase.GetErrorString(protocolError),
                                               Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());

                    return null;
            }
        }

        /// <summary>
        /// Sets a list of appointment entries on te server at once
        /// </summary>
        internal bool SetSeriesEntriesList(string sOwner, string sDataSource, List<AppointmentEntry> appointmentsList, out ErrorInfo error4User)
        {
            error4User = null;
            // The array is sized to the list count and filled in enumeration order. An empty list
            // still produces a zero-length sequence and a server call.
            AsnAppointmentEntry[] appointments = new AsnAppointmentEntry[appointmentsList.Count];
            int i = 0;
            foreach (AppointmentEntry entry in appointmentsList)
            {
                appointments[i] = entry.GetAsnObject();
                i++;
            }
            var appointmentList = new SEQAppointmentList(appointments);

            // Owner, data source and the whole list go out in one call, and the outcome is a
            // single protocol code for all entries.
            var callArgument = new AsnAppointmentSetSeriesEntriesListArgument(sOwner, sDataSource, appointmentList);

            var result = new AsnAppointmentSetSeriesEntriesListResult();
            var asnError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnAppointmentSetSeriesEntriesList {0}", m_Client.ToLogString());

            //Aufruf Dienst
            long protocolError = m_Connection.protocol.Invoke_asnAppointmentSetSeriesEntriesList(callArgument, result, asnError, -1);

            // Ergebnisbehandlung
            switch ((Jallavik.Shared.Common.E_PROTOCOLERROR)protocolError)
            {
                // Same result mapping as the other methods; the result object is not read.
                case Jallavik.Shared.Common.E_PROTOCOLERROR.NOERROR:
                    return true;
                case Jallavik.Shared.Common.E_PROTOCOLERROR.SERVICE_ERROR:
                    error4User = new ErrorInfo(protocolError, (Com.Garlabex.Asn1.Runtime.Asn1Type)asnError,
                                               Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
                default:
                    error4User = new ErrorInfo(protocolError, protocolError,
                                               "ROSE_Error: " +
                                               ENetCLRLib.SnaccROSEBase.GetErrorString(protocolError),
                                               Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
            }
        }

        /// <summary>
        /// Sets a list of entries on the server at once based on an entries datasource (1)
        /// </summary>
        internal bool SetEntryList(string sOwner, List<AppointmentEntry> appointmentsList, string datasource, out ErrorInfo error4User)
        {
            error4User = null;
            // Converted the same way as in SetSeriesEntriesList: one ASN entry per model entry, in
            // list order.
            AsnAppointmentEntry[] appointments = new AsnAppointmentEntry[appointmentsList.Count];
            int i = 0;
            foreach (AppointmentEntry entry in appointmentsList)
            {
                appointments[i] = entry.GetAsnObject();
                i++;
            }
            var appointmentList = new SEQAppointmentList(appointments);

            // Note the order: datasource is this method's third parameter but the argument's
            // second, between owner and list.
            var callArgument = new AsnAppointmentSetEntryListArgument(sOwner, datasource, appointmentList);

            var result = new AsnAppointmentSetEntryListResult();
            var asnError = new AsnRequestError();

            if (m_Log.IsDebugEnabled)
                m_Log.Debug("asn1Call Invoke_asnAppointmentSetEntryList {0}", m_Client.ToLogString());

            //Aufruf Dienst
            long protocolError = m_Connection.protocol.Invoke_asnAppointmentSetEntryList(callArgument, result, asnError, -1);

            // Ergebnisbehandlung
            switch ((Jallavik.Shared.Common.E_PROTOCOLERROR)protocolError)
            {
                // Same result mapping as SetEntry: true on NOERROR, ErrorInfo and Error log
                // otherwise.
                case Jallavik.Shared.Common.E_PROTOCOLERROR.NOERROR:
                    return true;
                case Jallavik.Shared.Common.E_PROTOCOLERROR.SERVICE_ERROR:
                    error4User = new ErrorInfo(protocolError, (Com.Garlabex.Asn1.Runtime.Asn1Type)asnError,
                                               Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
                default:
                    error4User = new ErrorInfo(protocolError, protocolError,
                                               "ROSE_Error: " +
                                               ENetCLRLib.SnaccROSEBase.GetErrorString(protocolError),
                                               Jallavik.Shared.Common.E_ERRORSOURCE.SERVER);
                    m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
                    return false;
            }
        }
        
        #endregion //methods

        #region private helper methods

        /// <summary>
        /// Returns the span in whole minutes, truncated: 10:00 to 11:30:40 gives 90.67 minutes and
        /// returns 90. A start equal to or after the end returns 0, which SetEntry treats as
        /// invalid.
        /// </summary>
        private long CalculateDuration(DateTime dateTimeFrom, DateTime dateTimeTo)
        {
            // A strict less-than, so identical start and end fall to the 0 branch.
            if (DateTime.Compare(dateTimeFrom, dateTimeTo) < 0)
            {
                TimeSpan result = dateTimeTo.Subtract(dateTimeFrom).Duration();
                return (long)result.TotalMinutes;
            }
            else
            {
                return 0; 
            }
        }

        #endregion //private helper methods
    }
}
