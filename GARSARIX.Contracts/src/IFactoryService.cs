using System.Windows;

namespace GARSARIX.Contracts
{
    using SellaVia.Common;
    using SellaVia.Data;
    using SellaVia.Measurement;
    using GARSARIX.Contracts;

    /// <summary>
    /// Interface IFactoryService
    /// </summary>
    public interface IFactoryService : IService
    {
        /// <summary>
        /// Creates a measurement property.
        /// </summary>
        /// <returns>IMeasurementProperty&lt;MeasurementType&gt;.</returns>
        IMeasurementProperty<MeasurementType> createMeasurementProperty<MeasurementType>(string propertyName) where MeasurementType : MeasurementBase, new();

        /// <summary>
        /// Creates the design load.
        /// </summary>
        /// <returns>IDesignLoad.</returns>
        IDesignLoad createDesignLoad();

        /// <summary>
        /// Creates the garsarix anchor.
        /// </summary>
        /// <returns>IGarsarixAnchor.</returns>
        IGarsarixAnchor createGarsarixAnchor();

        /// <summary>
        /// Creates model IResults
        /// </summary>
        /// <returns>IResults.</returns>
        IResults createResults();
    }
}
