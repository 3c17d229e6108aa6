namespace GARSARIX.Contracts
{
    /// <summary>
    /// The calculation core after EN 1992-4.
    /// </summary>
    public interface ICalculationEN_1992_4 : ICalculationBase
    {
    }
}
