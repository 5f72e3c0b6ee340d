/*
 * Handler signature pairing a sender object with TaskChangeArgs.
 */
using UCServerConnector.EventingArgs;

namespace UCServerConnector
{
	public delegate void TaskControllerEvent(object o , TaskChangeArgs e);
}
