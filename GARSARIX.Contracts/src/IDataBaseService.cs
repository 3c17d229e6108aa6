namespace GARSARIX.Contracts
{
    /// <summary>
    /// The service that reads the product and material tables of the calculation.
    /// </summary>
    public interface IDataBaseService : IService, IDataBaseConnection
    {
    }
}
