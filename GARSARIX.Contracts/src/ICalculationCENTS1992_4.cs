namespace GARSARIX.Contracts
{
    /// <summary>
    /// The calculation core after CEN/TS 1992-4.
    /// </summary>
    public interface ICalculationCENTS1992_4 : ICalculationBase
    {
    }
}
