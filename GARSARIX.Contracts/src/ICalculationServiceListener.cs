namespace GARSARIX.Contracts
{
    using SellaVia.Common;

    /// <summary>
    /// A listener that attaches to the calculation service.
    /// </summary>
    public interface ICalculationServiceListener : IServiceListener
    {
    }
}
