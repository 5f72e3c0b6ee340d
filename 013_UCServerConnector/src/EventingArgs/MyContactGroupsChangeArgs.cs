/*
 * Defines two argument types with the same shape: a public one for contact-group data changes and
 * an internal one for client-content updates. Each stores a revision, old and new data, and
 * optional parameters, all as given.
 */
using System;
using UCServerConnector.Model;

namespace UCServerConnector.EventingArgs
{
    public class MyContactGroupsChangeArgs : EventArgs
    {
        private OptionalParameters _optionalParameters;
        public string Revision
        {
            get { return _revision; }
        }

        public ClientContentGroupData OldValues
        {
            get { return _oldValues; }
        }

        public ClientContentGroupData NewValues
        {
            get { return _newValues; }
        }
        private string _revision = "";
        private ClientContentGroupData _oldValues;
        private ClientContentGroupData _newValues;

        /// <summary>
        /// optionalParameters defaults to null, not to an empty OptionalParameters, when omitted.
        /// </summary>
        internal MyContactGroupsChangeArgs(string newRevision, ClientContentGroupData oldValues, ClientContentGroupData newValues, OptionalParameters optionalParameters = null)
        {
            _optionalParameters = optionalParameters;
            _revision = newRevision;
            _oldValues = oldValues;
            _newValues = newValues;
        }
    }

    /// <summary>
    /// Internal counterpart for client-content updates; its properties are public but the type
    /// itself is visible only inside the assembly.
    /// </summary>
    internal class MyUpdateClientContentArgument : EventArgs
    {
        private OptionalParameters _optionalParameters;
        public string Revision
        {
            get { return _revision; }
        }

        public ClientContentData oldValues
        {
            get { return _oldValues; }
        }

        public ClientContentData newValues
        {
            get { return _newValues; }
        }
        private string _revision = "";
        private ClientContentData _oldValues;
        private ClientContentData _newValues;

        /// <summary>
        /// Stores all values unchecked; omitted optional parameters become null.
        /// </summary>
        internal MyUpdateClientContentArgument(string newRevision, ClientContentData oldValues, ClientContentData newValues, OptionalParameters optionalParameters = null)
        {
            _optionalParameters = optionalParameters;
            _revision = newRevision;
            _oldValues = oldValues;
            _newValues = newValues;
        }
    }
}
