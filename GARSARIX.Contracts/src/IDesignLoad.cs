using System;
using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;
    using SellaVia.Measurement;
    using System.Windows;

    /// <summary>
    /// Includes the design load types and the loads.
    /// </summary>
    public interface IDesignLoad : INotifyPropertyChanged, IDataXMLValues
    {
        /// <summary>
        /// Gets the design tensile force N (kN).
        /// </summary>
        IMeasurementProperty<Pointload> Nd { get; }
        /// <summary>
        /// Gets the design shear force Vx  (kN).
        /// </summary>
        IMeasurementProperty<Pointload> Vx { get; }
        /// <summary>
        /// Gets the design shear force Vy (kN).
        /// </summary>
        IMeasurementProperty<Pointload> Vy { get; }
        /// <summary>
        /// Gets design bending moment Mx (kNm).
        /// </summary>
        IMeasurementProperty<PointMoment> Mx { get; }
        /// <summary>
        /// Gets design bend moment My (kNm).
        /// </summary>
        IMeasurementProperty<PointMoment> My { get; }
        /// <summary>
        /// Gets design torsional moment Mz (kNm).
        /// </summary>
        IMeasurementProperty<PointMoment> Mz { get; }
        /// <summary>
        /// Sets or gets status to activ or disable.
        /// </summary>
        bool IsActiv { get; set; }
        /// <summary>
        /// Sets or gets Type of design load.
        /// </summary>
        ELoadType Type { get; set; }

        /// <summary>
        /// Fire data used when Type is FIRE.
        /// </summary>
        IFireLoad Fireload { get; set; }
    }
}
