/*
 * Contract that resolves a user's effective dynamic rights for an owner and the lowest possible
 * right level for a contact.
 */
namespace UCServerConnector.Model
{
    public interface IDynamicRightProvider
    {
        UserDynamicRights GetEffectivRightLevel(string ownerId, DynamicRights userIndividualDynamicRights);

        E_DYNAMIC_RIGHT_LEVEL PossibleMinRightLevel(string contactID);
    }
}
