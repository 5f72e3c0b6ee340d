/*
 * Internal handler signature taking a sender object and MyUpdateClientContentArgument; it is not
 * visible outside the assembly.
 */
using UCServerConnector.EventingArgs;
using UCServerConnector.Model;

namespace UCServerConnector.Controller
{
    internal delegate void UpdateClientContentEvent(object o, MyUpdateClientContentArgument e);
}
