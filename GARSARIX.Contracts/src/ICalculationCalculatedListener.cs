/*
 * Receives the IResults of a calculation, with its sender, through OnCalculated.
 */
namespace GARSARIX.Contracts
{
    using SellaVia.Common;
    using SellaVia.Data;
    using GARSARIX.Contracts;

    public interface ICalculationCalculatedListener : ICalculationServiceListener
    {
        void OnCalculated(object sender, IResults result);
    }
}
