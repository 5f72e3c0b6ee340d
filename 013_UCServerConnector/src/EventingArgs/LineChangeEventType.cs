/*
 * Names the line change kinds, numbered 0 to 9 in declaration order, with CALLINFORMATIONCHANGED
 * first.
 */
namespace UCServerConnector.EventingArgs
{
	public enum LineChangeEventType
	{
		CALLINFORMATIONCHANGED,
		DONOTDISTURBCHANGED,
		FORWARDINGCHANGED,
		LINEADDED,
		LINEREMOVED,
		LINEINFORMATIONCHANGED,
		CONFERENCECHANGED,
		CONFERENCEPARTYCHANGED,
		CALLFEATURESCHANGED,
		REMOTEOFFICECHANGED
	}
}
