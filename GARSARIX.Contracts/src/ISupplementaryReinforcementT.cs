using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;
    using SellaVia.Measurement;
    using System.Windows;
    using SellaVia.Common;


    /// <summary>
    /// Interface ISupplementaryReinforcementT
    /// </summary>
    public interface ISupplementaryReinforcementT : INotifyPropertyChanged, IDataXMLValues
    {
        /// <summary>
        /// Gets or sets the diameter of tensile reinforcement.
        /// </summary>
        /// <value>The diameter of tensile reinforcement.</value>
        double ReT_Ds { get; set; }
        /// <summary>
        /// Gets or sets the yield stress of tensile reinforcement in N/mm2.
        /// </summary>
        /// <value>The yield stress of tensile reinforcement.</value>
        double ReT_Fyk { get; set; }
        /// <summary>
        /// Gets or sets the shape of supple tensile reinforcement.
        /// </summary>
        /// <value>The shape of tensile reinforcement.</value>
        int ReT_Shape { get; set; }
        /// <summary>
        /// Gets or sets the cionrecte condition for supple tensile reinforcement.
        /// </summary>
        /// <value>The cionrecte condition for tensile reinforcement.</value>
        int ReT_Bond { get; set; }
        /// <summary>
        /// Gets or sets the legs count of supple tensile reinforcement.
        /// </summary>
        /// <value>The count of tensile reinforcement.</value>
        int ReT_Count { get; set; }

        /// <summary>
        /// Equalizes the two common which compared.
        /// </summary>
        /// <param name="obj">The ISupplementaryReinforcementT to be compared.</param>
        /// <returns></returns>
        bool Equals(ISupplementaryReinforcementT obj);
    }
}
