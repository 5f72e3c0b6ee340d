/*
 * Hands the ClientManager singleton's client list and client event store to callers as DataSets
 * for analysis.
 */
using System.Data;

namespace UCServerConnector
{
    public class ConnectorAnalyse
    {
        public DataSet getUserGUIDs()
        {
			ClientManager ClientMgr = ClientManager.Instance;

			return ClientMgr.GetClients4Analyse();
        }

       	public DataSet getClientEventStore()
        {
			ClientManager ClientMgr = ClientManager.Instance;

			return ClientMgr.GetEventStore4Analyse();
        }
    }
}
