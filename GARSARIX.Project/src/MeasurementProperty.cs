using System;
using System.ComponentModel;
using GARSARIX.Contracts;
using SellaVia.Measurement;

namespace GARSARIX.Project
{
    /// <summary>
    /// A value of one measurement kind, kept in the base unit of that kind (mm, N, Nmm) and read or
    /// written in any of its units. A change is raised under the name the property was created with.
    /// </summary>
    [Serializable]
    public class MeasurementProperty<T> : NotifyPropertyChanged, IMeasurementProperty<T> where T : MeasurementBase, new()
    {
        private readonly string propertyName;
        private double value;

        public MeasurementProperty(string propertyName)
        {
            this.propertyName = propertyName;
        }

        public double this[MeasurementUnit<T> unit]
        {
            get { return value / unit.Factor; }
            set
            {
                double newValue = value * unit.Factor;
                if (newValue != this.value)
                {
                    double oldValue = this.value;
                    this.value = newValue;
                    firePropertyChanged(propertyName, oldValue, newValue);
                }
            }
        }

        public string ToString(MeasurementUnit<T> unit)
        {
            return this[unit] + " " + unit;
        }
    }
}
