using SellaVia.Common;

namespace GARSARIX.Calculation
{
    public class DataBaseServiceFactory : IServiceFactory
    {
        /// <summary>
        /// Every call returns a separate service with its own database.
        /// </summary>
        public IService CreateService()
        {
            return new DataBaseService();
        }
    }
}
