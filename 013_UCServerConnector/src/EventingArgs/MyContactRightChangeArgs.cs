/*
 * Fixes the contact-change type to MY_PRESENCE_RIGHTS_CHALLENGE, which gets empty optional
 * parameters through the base constructor.
 */
namespace UCServerConnector.EventingArgs
{
    public class MyContactRightChangeArgs : MyContactChangeArgs
    {
        internal MyContactRightChangeArgs(object oldValue, object newValue) : base(MyContactChangeEventType.MY_PRESENCE_RIGHTS_CHALLENGE, oldValue, newValue)
        {
        }
    }
}
