/*
 * Gives other parts new model objects (measurement properties, design loads, anchors, results)
 * through their contract interfaces, so they need not know the concrete classes. Each create
 * method returns a fresh instance on every call, and the service keeps no state between calls.
 */
using GARSARIX.Contracts;
using SellaVia.Common;
using SellaVia.Measurement;

namespace GARSARIX.Project
{
    /// <summary>
    /// Creates the model objects that other parts need without knowing their classes.
    /// </summary>
    internal class FactoryService : IFactoryService
    {
        public string Name
        {
            get { return GetType().FullName; }
        }

        /// <summary>
        /// The name is passed on unchanged; the new() constraint lets callers pick any measurement
        /// type with a parameterless constructor.
        /// </summary>
        public IMeasurementProperty<MeasurementType> createMeasurementProperty<MeasurementType>(string propertyName) where MeasurementType : MeasurementBase, new()
        {
            return new MeasurementProperty<MeasurementType>(propertyName);
        }

        public IDesignLoad createDesignLoad()
        {
            return new DesignLoad();
        }

        public IGarsarixAnchor createGarsarixAnchor()
        {
            return new GarsarixAnchor();
        }

        public IResults createResults()
        {
            return new Results();
        }

        /// <summary>
        /// Holds no references to other services, so nothing is wired up here.
        /// </summary>
        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        /// <summary>
        /// The service keeps nothing of the objects it creates, so there is nothing to release.
        /// </summary>
        public void Dispose()
        {
        }
    }

    public class FactoryServiceFactory : IServiceFactory
    {
        /// <summary>
        /// Every call returns a separate service instance.
        /// </summary>
        public SellaVia.Common.IService CreateService()
        {
            return new FactoryService();
        }
    }
}
