using System;

namespace GARSARIX.Contracts
{
    using SellaVia.Common;
    using SellaVia.Data;

    /// <summary>
    /// One design case: all inputs, the anchor and the results, which can be cloned and saved as
    /// XML.
    /// </summary>
    public interface IPosition : IModel, IDataXMLValues, IClonable<IPosition>
    {
        /// <summary>
        /// Gets or sets the position name.
        /// </summary>
        /// <value>The name.</value>
        String Name { get; set; }

        ICommon Common { get; }

        IStamp Stampel { get; }

        IGeometry Geometry { get; }

        IPositionLoads Loads { get; }

        IBasement Basement { get; }

        IGarsarixAnchor GarsarixAnchor { get; set; }
        IResults Results { get; }
        ISupplementaryReinforcementT SupReT { get; }
        ISupplementaryReinforcementS SupReS { get; }

        string ScrewStrengthClass { get; set; }

        /// <summary>
        /// Determines whether this instance is biaxial bending.
        /// </summary>
        /// <returns><c>true</c> if this instance is biaxial bending; otherwise, <c>false</c>.</returns>
        Boolean IsBiaxialBending { get; }
        /// <summary>
        /// Edge and fire closeness flags, derived from the geometry.
        /// </summary>
        Boolean IsNearToEdge { get; }
        Boolean IsNearToEdgeFire { get; }

        Boolean IsToFillHoles { get; }

        /// <summary>
        /// Calculates the supply reinforcement anchorage length.
        /// </summary>
        /// <param name="dH"></param>
        /// <param name="dR"></param>
        /// <returns></returns>
        /// <exception cref="System.ArgumentOutOfRangeException">fyk;fyk is zero!</exception>
        double SupReTAnchorageLength(out double dH, out double dR);

        /// <summary>
        /// Gets the minimum basement thickness in mm.
        /// </summary>
        /// <value>The minimum basement cover in mm.</value>
        double MinBasementT { get; }


        /// <summary>
        /// Equalizes the two anchor which compared.
        /// </summary>
        /// <param name="obj">The IPosition to be compared.</param>
        /// <returns></returns>
        bool Equals(IPosition obj);
    }
}
