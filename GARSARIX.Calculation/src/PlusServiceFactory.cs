using SellaVia.Common;

namespace GARSARIX.Calculation
{
    public class PlusServiceFactory : IServiceFactory
    {
        /// <summary>
        /// Every call returns a separate service instance, locked.
        /// </summary>
        public IService CreateService()
        {
            return new PlusService();
        }
    }
}
