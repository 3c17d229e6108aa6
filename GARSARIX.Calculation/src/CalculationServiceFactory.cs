/*
 * Builds a new CalculationService on each CreateService call, returned as IService.
 */
using SellaVia.Common;

namespace GARSARIX.Calculation
{
    public class CalculationServiceFactory : IServiceFactory
    {
        public IService CreateService()
        {
            return new CalculationService();
        }
    }
}
