/*
 * Names the kinds of change to the own contact; members take the values 0 to 7 in declaration
 * order.
 */
namespace UCServerConnector.EventingArgs
{
	public enum MyContactChangeEventType
	{
		UPDATE_MY_ABSENTSTATE,
		UPDATE_MY_CUSTOMNOTE,
		UPDATE_MY_APPOINTMENT,
		UPDATE_MY_CALLINFORMATION,
		UPDATE_MY_CONTACTCONFIGURATION,
		MY_PRESENCE_RIGHTS_CHALLENGE,
		REQUEST_MY_PRESENCE_RIGHTS_CHALLENGE,
		UPDATE_MY_PHONE_FORWARD_STATE
	}
}
