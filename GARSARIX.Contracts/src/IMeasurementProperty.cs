using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;
    using System.Windows;
    using SellaVia.Measurement;

    /// <summary>
    /// defines the measurement property which provides a task implementation of a property of a specified measurement unit type.
    /// </summary>
    /// <typeparam name="MeasurementType"></typeparam>
    public interface IMeasurementProperty<MeasurementType> : INotifyPropertyChanged
        where MeasurementType : MeasurementBase, new()
    {
        /// <summary>
        /// Gets or sets the value of the measurement unit property for a specified measurement unit.
        /// </summary>
        /// <param name="unit">The specified measurement unit.</param>
        /// <returns></returns>
        double this[MeasurementUnit<MeasurementType> unit] { get; set; }

        /// <summary>
        /// Formats the value in the given unit.
        /// </summary>
        string ToString(MeasurementUnit<MeasurementType> unit);
    }
}
