/*
 * Three request kinds with explicit int values 0 to 2; CONTACTID is the default.
 */
namespace UCServerConnector.Model
{
	public enum E_CONTACTSTATUSREQUESTTYPE : int
	{
		CONTACTID = 0,
		PHONENUMBER = 1,
		EMAIL = 2
	}
}
