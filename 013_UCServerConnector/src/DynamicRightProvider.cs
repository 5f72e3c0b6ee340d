/*
 * Answers per-contact dynamic-right queries by handing a stored snapshot of provider data to the
 * client's dynamic rights controller. Either constructor rejects a null client or user and keeps
 * the snapshot exactly as given, so every later query is evaluated against that same snapshot.
 */
using System;
using NLog;
using UCServerConnector.Model;

namespace UCServerConnector
{
    public class DynamicRightProvider : IDynamicRightProvider
    {
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        private Client m_Client;
        private DynamicRightProviderDatas _providerDataSnapshot;

        private DynamicRightProviderDatas RightDatas
        {
            get { return _providerDataSnapshot; }
        }
        
        internal DynamicRightProvider(Client client, DynamicRightProviderDatas datas)
        {
            if (client == null)
                throw new ArgumentNullException("client");
            
            m_Client = client;
            _providerDataSnapshot = datas;
        }

        /// <summary>
        /// Returns the dynamic right provider for the specified user object.
        /// </summary>
        /// <param name="user"></param>
        /// <param name="datas"></param>
        public DynamicRightProvider(User user, DynamicRightProviderDatas datas)
        {
            if (user == null)
                throw new ArgumentNullException("user");
            
            // The user constructor resolves the client through the user, so both constructors end
            // with the same client-and-snapshot pair.
            m_Client = user._Client;
            _providerDataSnapshot = datas;
        }
        
        /// <summary>
        /// A null or empty contact id returns LOCKED without calling the controller; any other id
        /// gets the controller's minimum level computed against the snapshot.
        /// </summary>
        public E_DYNAMIC_RIGHT_LEVEL PossibleMinRightLevel(string contactID)
        {
            E_DYNAMIC_RIGHT_LEVEL result = E_DYNAMIC_RIGHT_LEVEL.LOCKED;
            if (String.IsNullOrEmpty(contactID))
            {
                return result;
            }

            result = m_Client._DynamicRightsController.GetEffectivMinRightLevel(contactID, RightDatas);

            return result;
        }

        /// <summary>
        /// Rights with no contact id are logged and returned unchanged; otherwise the controller
        /// merges them with the snapshot and the merged result is logged before being returned.
        /// </summary>
        public UserDynamicRights GetEffectivRightLevel(string ownerId, DynamicRights userIndividualDynamicRights)
        {
            if (String.IsNullOrEmpty(userIndividualDynamicRights.sContactID))
            {
                userIndividualDynamicRights.LogDynamicRights(m_Log);
                return userIndividualDynamicRights;
            }
            var contactID = userIndividualDynamicRights.sContactID;
            
            var result = m_Client._DynamicRightsController.GetEffectivUserRights(contactID, RightDatas, userIndividualDynamicRights);
            result.LogDynamicRights(m_Log);
            return result;
        }
    }
}
