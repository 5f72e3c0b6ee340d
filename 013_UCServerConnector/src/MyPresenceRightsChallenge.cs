/*
 * Converts a presence-rights challenge argument from ASN.1 into an array of the contacts that are
 * challenging, plus its optional parameters. When the contact sequence or its element array is
 * missing, the result is an empty array rather than null.
 */
using ENetASNLibV4;

namespace UCServerConnector
{
    public class MyPresenceRightsChallenge
    {
        public Model.NetDatabaseContact[] NetDatabaseContactList;
        private Model.OptionalParameters optionalParams;

        public MyPresenceRightsChallenge(AsnMyPresenceRightsChallengeArgument MyPresenceRightsChallengeArgument)
        {
            int n = 0;
            if (MyPresenceRightsChallengeArgument.contactsChallenging != null && MyPresenceRightsChallengeArgument.contactsChallenging.elements != null)
            {
                n = MyPresenceRightsChallengeArgument.contactsChallenging.elements.Length;
            }
            this.NetDatabaseContactList = new Model.NetDatabaseContact[n];
            for (int i = 0; i < n; i++)
            {
                // Contacts keep the order of the ASN.1 sequence.
                this.NetDatabaseContactList[i] = new Model.NetDatabaseContact(null, MyPresenceRightsChallengeArgument.contactsChallenging.elements[i]);
            }
            // The OptionalParameters constructor accepts null and then gives an empty list.
            this.optionalParams = new Model.OptionalParameters(MyPresenceRightsChallengeArgument.optionalParams);
        }
    }
}
