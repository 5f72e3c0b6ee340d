namespace UCServerConnector.Model
{
    /// <summary>A contact found in a server database (phone book); Id identifies it.</summary>
    public interface INetDatabaseContact
    {
        string Id { get; }
    }
}
