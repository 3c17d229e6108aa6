namespace GARSARIX.Contracts
{
    /// <summary>
    /// Provides the commands of a database connection.
    /// </summary>
    public interface IDataBaseCommandProvider
    {
    }
}
