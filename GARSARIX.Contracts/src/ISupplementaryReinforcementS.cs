using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;
    using SellaVia.Measurement;
    using System.Windows;
    using SellaVia.Common;


    /// <summary>
    /// Interface ISupplementaryReinforcementS
    /// </summary>
    public interface ISupplementaryReinforcementS : INotifyPropertyChanged, IDataXMLValues
    {
        /// <summary>
        /// Gets or sets the diameter of shear reinforcement.
        /// </summary>
        /// <value>The diameter of shear reinforcement.</value>
        double ReS_Ds { get; set; }
        /// <summary>
        /// Gets or sets the first tensile elongation limit of shear reinforcement in N/mm2.
        /// </summary>
        /// <value>The first tensile elongation limit of shear reinforcement.</value>
        double ReS_Fyk { get; set; }
        /// <summary>
        /// Gets or sets the shape of shear reinforcement.
        /// </summary>
        /// <value>The shape of shear reinforcement.</value>
        int ReS_Shape { get; set; }
        /// <summary>
        /// Gets or sets the bond condition of shear reinforcement.
        /// </summary>
        /// <value>The bond condition of shear reinforcement.</value>
        int ReS_Bond { get; set; }
        /// <summary>
        /// Gets or sets the count of shear reinforcement.
        /// </summary>
        /// <value>The count of shear reinforcement.</value>
        int ReS_Count { get; set; }

        /// <summary>
        /// Equalizes the two shear supply reinforcement which compared.
        /// </summary>
        /// <param name="obj">The ISupplementaryReinforcementS to be compared.</param>
        /// <returns></returns>
        bool Equals(ISupplementaryReinforcementS obj);
    }
}
