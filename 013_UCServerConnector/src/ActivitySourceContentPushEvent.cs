/*
 * Handler signature that receives a sender object and a GetActivityContentPushArgs.
 */
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector
{
	public delegate void ActivitySourceContentPushEvent(object o, GetActivityContentPushArgs e);
}
