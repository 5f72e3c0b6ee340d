/*
 * Names the kinds of contact change; values follow declaration order, with UPDATE_APPOINTMENT as
 * 0.
 */
namespace UCServerConnector.EventingArgs
{
	public enum ContactChangeEventType
	{
		UPDATE_APPOINTMENT,
		UPDATE_ABSENTSTATE,
		UPDATE_CUSTOMNOTE,
		UPDATE_CALLINFORMATION,
		UPDATE_PHONEFORWARDSTATE,
		UPDATE_CONTACTSTATUSRESULT,
		UPDATE_PRESENCESTATE,
		UPDATE_DYNAMICRIGHTS,
		UPDATE_CLIENTCAPABILITIES
	}
}
