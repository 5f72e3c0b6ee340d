/*
 * Internal contract that redeclares Equals(object), which every class already satisfies through
 * its inherited object.Equals.
 */
namespace UCServerConnector.Model
{
    interface IFindOptions
    {
        bool Equals(object obj);
    }
}
