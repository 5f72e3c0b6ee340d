using ENetASNLibV4;
using ENetCLRLib;
using Jallavik.Shared.Common;
using NLog;
using System.Collections.Generic;
using System.Linq;
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector.Controller
{
	internal class ActivityController : ControllerBase
	{
		private static Logger m_Log = LogManager.GetCurrentClassLogger();
		public event ActivitySourceContentPushEvent SourceContentPush;

		internal ActivityController(Client client)
				: base(client)
		{
			// Subscribes for the controller's whole lifetime; CleanUp is the only place where the
			// handler is removed.
			m_Connection.protocol.ActivitySourceContentPush += new ENetROSEInterfaceROSE.asnActivitySourceContentPush(protocol_ActivitySourceContentPush);
		}

		protected internal override void CleanUp()
		{
			// The handler has to be detached before the cache is cleared; otherwise the connection
			// keeps this controller alive and pushes keep firing events after cleanup. Removing
			// works with a new delegate because delegates to the same method on the same instance
			// compare equal.
			m_Connection.protocol.ActivitySourceContentPush -= new ENetROSEInterfaceROSE.asnActivitySourceContentPush(protocol_ActivitySourceContentPush);
			base.CleanUp();
		}

		#region Methoden eines Benutzer-Clients

		#region Activity Source Interface

		/// <summary>
		/// This function sets a new personal calllist.
		/// </summary>
		/// <param name="activitiesList">A List of activityEntry.</param>
		/// <param name="datasource">Eine Zeichenkette, die als datasource Parameter übergeben wird.</param>
		/// <param name="error4User">Returns ErrorInfo datas, if an unsuccessful result.</param>
		/// <returns>true, if successful, false otherwise</returns>
		internal bool SetEntryList(int iOperation, string sOwner, List<ActivityEntry> activitiesList, string datasource, out ErrorInfo error4User)
		{
			error4User = null;

			// The array is sized to the list and filled in the list's order, so the server
			// receives the entries in the same sequence. An empty list sends an empty activity
			// list.
			AsnActivitiesSetEntry[] asnActivitiesEntryArray = new AsnActivitiesSetEntry[activitiesList.Count];
			int countActivitiesEntry = 0;

			foreach (ActivityEntry newActivitiesListEntry in activitiesList)
			{
				asnActivitiesEntryArray[countActivitiesEntry] = newActivitiesListEntry.GetAsnObject();
				countActivitiesEntry++;
			}

			SEQActivityList activityList = new SEQActivityList(asnActivitiesEntryArray);

			AsnActivitiesSetEntryListArgument asnArgument = new AsnActivitiesSetEntryListArgument(iOperation, sOwner, datasource, activityList);

			AsnActivitiesSetEntryListResult asnResult = new AsnActivitiesSetEntryListResult();
			AsnRequestError asnError = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnActivitiesSetEntryList {0}", m_Client.ToLogString());
			}

			// The -1 passed as the final argument is handed to the protocol call unchanged, as in
			// SetContentPush.
			long lResult = m_Connection.protocol.Invoke_asnActivitiesSetEntryList(asnArgument, asnResult, asnError, -1);
			switch ((E_PROTOCOLERROR)lResult)
			{
				case E_PROTOCOLERROR.ok:
					{
						return true;
					}
				// errorROSE means the server answered with an error, so the details come from
				// asnError. Any other code is a local protocol failure, and only its numeric value
				// and error string are available.
				case E_PROTOCOLERROR.errorROSE:
					{
						error4User = new ErrorInfo(lResult, asnError, E_ERRORSOURCE.None);
						m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
						return false;
					}
				default:
					{
						error4User = new ErrorInfo(lResult, lResult,
								"ROSE_Error: " + SnaccROSEBase.GetErrorString(lResult),
								E_ERRORSOURCE.None);
						m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
						return false;
					}
			}
		}

		#endregion

		#region Activity Service Interface

		/// <summary>
		/// Invokes asnSetActivityContentPush
		/// </summary>
		/// <param name="strTo">The targetaddress.</param>
		/// <param name="rgData">The relevant information.</param>
		/// <param name="strMIME">The types to push. The format is OBEX Objecttype of the PushService.</param>
		/// <param name="error4User">If there is a error, its containing information, otherwise null.</param>
		/// <returns>true, if successful, false otherwise</returns>
		internal bool SetContentPush(string strTo, byte[] rgData, string strMIME,
				out ErrorInfo error4User)
		{
			error4User = null;

			AsnSetActivityContentPushArgument asnArgument =
					new AsnSetActivityContentPushArgument("", strMIME, strTo, rgData);

			AsnSetActivityContentPushResult asnResult =
					new AsnSetActivityContentPushResult();
			AsnRequestError asnError = new AsnRequestError();

			if (m_Log.IsDebugEnabled)
			{
				m_Log.Debug("asn1Call Invoke_asnSetActivityContentPush {0}", m_Client.ToLogString());
			}

			long lResult =
					m_Connection.protocol.Invoke_asnSetActivityContentPush(asnArgument,
							asnResult, asnError, -1);

			switch ((E_PROTOCOLERROR)lResult)
			{
				case E_PROTOCOLERROR.ok:
					{
						// Keine weiteren Aktionen
						return true;
					}
				case E_PROTOCOLERROR.errorROSE:
					{
						// Lockup in ErrorList, weitere Infos besorgen, per error4User
						// zurückgeben; error AsnRequestError zu "Code + Meldung Servertext" umbauen
						error4User = new ErrorInfo(lResult, asnError,
								E_ERRORSOURCE.None);
						m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
						return false;
					}
				default:
					{
						error4User = new ErrorInfo(lResult, lResult,
								"ROSE_Error: " + SnaccROSEBase.GetErrorString(lResult),
								E_ERRORSOURCE.None);
						m_Log.Error("{0} {1}", error4User.GetError4Log(), m_Client.ToLogString());
						return false;
					}
			}
		}

		#endregion

		#endregion
		#region Eventing

		#region protocol_ActivitySourceContentPush
		/// <summary>
		/// This function is called when an ActivitySourceContentPush event from the server appears.
		/// It triggers the SourceContentPush event of the own class.
		/// </summary>
		/// <param name="sender">The ROSE-Stack.</param>
		/// <param name="argument">Includes the parameters given from the server.</param> 
		void protocol_ActivitySourceContentPush(object sender, AsnGetActivityContentPushArgument argument)
		{
			// The handler runs on the protocol's thread, and subscribers are invoked synchronously
			// on it.
			GetActivityContentPushArgs eArgs = new GetActivityContentPushArgs(
					argument.u8sAccept.mValue,
					argument.u8sFrom.mValue,
					argument.u8sContentURL.mValue,
					new OptionalParameters());

			// The null check and the invocation each read the event field separately, so a
			// subscriber removed between the two reads can still lead to a null invocation.
			if (SourceContentPush != null)
			{
				SourceContentPush(this, eArgs);
			}
		}
		#endregion

		#endregion
	}
}
