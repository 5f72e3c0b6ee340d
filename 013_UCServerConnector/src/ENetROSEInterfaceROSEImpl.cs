/*
 * Routes each incoming ROSE invoke through a fixed chain of per-interface handlers and returns the
 * first result that is not the "not handled" code 256. The handlers are tried in the written
 * order, so when two would accept the same operation, the earlier one wins and the later never
 * sees it. If no handler takes the invoke, 256 itself goes back to the caller. Each call's invoke
 * ID, operation, result and elapsed time are logged when info logging is on.
 */
using System;

using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;
using ENetASNLibV4;

using Jallavik.Shared.Common;

namespace UCServerConnector
{
    /// <summary>
    /// Server-Implementation des Roseinterfaces
    /// </summary>
    public class ENetROSEInterfaceROSEImpl : ENetROSEInterfaceROSE
    {
        #region Constants

        /// <summary>
        /// Ergebnis, wenn die Operation von der Schnittstelle nicht behandelt wurde
        /// </summary>
        private const long ROSE_NOT_HANDLED = 256L;

        #endregion

        #region Methods

        #region OnInvoke

        /// <summary>
        /// Reicht den Invoke der Reihe nach an die Schnittstellen weiter, bis eine ihn behandelt
        /// </summary>
        /// <param name="pinvoke">PDU Invoke</param>
        /// <returns>Resultcode</returns>
        public override Int64 OnInvoke(InvokePDU pinvoke)
        {
            // The invoke ID and operation are read before dispatch only so they can appear in the
            // log line afterwards.
            long invokeID = ((Asn1Integer)pinvoke.invokeID).mValue;
            long operation = pinvoke.operationValue.mValue;
            // The timing window spans every handler tried, including those that decline with 256.
            DateTime timeStart = DateTime.UtcNow;


            Int64 rc = OnInvokeENetUC_TransportROSE(pinvoke);
            if (rc == ROSE_NOT_HANDLED)
            {
                // Each later step runs only while rc is still 256, so if this handler returns any
                // other value, none of the following handlers are called.
                rc = OnInvokeENetUC_AuthROSE(pinvoke);
            }
            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetROSEInterfaceROSE(pinvoke);
            }
            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetUC_CommonROSE(pinvoke);
            }
            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetUC_AVROSE(pinvoke);
            }
            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetUC_AdminROSE(pinvoke);
            }
            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetUC_CTIROSE(pinvoke);
            }
            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetUC_UMReplicatorROSE(pinvoke);
            }
            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetUC_ChatV2ROSE(pinvoke);
            }
            if (rc == ROSE_NOT_HANDLED)
            {
                // The older chat handler is reached only after the V2 handler has declined.
                rc = OnInvokeENetUC_ChatROSE(pinvoke);
            }

            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetUC_JournalROSE(pinvoke);
            }
            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetUC_PresenceV2ROSE(pinvoke);
            }

            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetUC_ClientContentROSE(pinvoke);
            }

            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetUC_ClientUpdateROSE(pinvoke);
            }

            if (rc == ROSE_NOT_HANDLED)
            {
                rc = OnInvokeENetUC_SystemROSE(pinvoke);
            }
            DateTime timeStop = DateTime.UtcNow;
            TimeSpan delta = timeStop - timeStart;

            if (SnaccROSEBase.m_Log.IsInfoEnabled)
            {
                // rc is logged both as a raw number and cast to E_PROTOCOLERROR.
                SnaccROSEBase.m_Log.Info("ENetROSEInterface/OnInvoke [Invoke={0}/{1}] [Result={2}/{3}] [Time={4}ms]", invokeID, operation, rc, (E_PROTOCOLERROR)rc, delta.TotalMilliseconds);
            }

            // This is the code from whichever handler accepted the invoke, or 256 if all fifteen
            // declined.
            return rc;
        }
        #endregion
        #endregion
    }
}
