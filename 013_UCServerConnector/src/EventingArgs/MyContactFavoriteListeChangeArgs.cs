/*
 * Carries a favorites-list change: the new revision string, the contact lists before and after,
 * and optional parameters. The lists are the caller's references, so changes made to them later
 * show through the getters.
 */
using System;
using System.Collections.Generic;
using UCServerConnector.Model;

namespace UCServerConnector.EventingArgs
{
    public class MyContactFavoriteListeChangeArgs : EventArgs
    {
        private OptionalParameters _optionalParameters;
        public string Revision
        {
            get { return _revision; }
        }

        public List<ClientContentContact> OldValues
        {
            get { return _oldValues; }
        }

        public List<ClientContentContact> NewValues
        {
            get { return _newValues; }
        }
        /// <summary>
        /// The empty initializer is always overwritten by the constructor, which may store null.
        /// </summary>
        private string _revision = "";
        private List<ClientContentContact> _oldValues;
        private List<ClientContentContact> _newValues;

        internal MyContactFavoriteListeChangeArgs(string newRevision, List<ClientContentContact> oldValues, List<ClientContentContact> newValues, OptionalParameters optionalParameters)
        {
            _optionalParameters = optionalParameters;
            _revision = newRevision;
            _oldValues = oldValues;
            _newValues = newValues;
        }
    }
}
