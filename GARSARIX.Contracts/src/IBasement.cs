/*
 * Describes the concrete base member of a position: the concrete as a string, Cnom and Thickness
 * as Linear measurement properties, the cracked state and integer and boolean reinforcement
 * settings. Change notification comes from INotifyPropertyChanged and XML value handling from
 * IDataXMLValues.
 */
using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;
    using SellaVia.Measurement;
    using System.Windows;


    public interface IBasement : INotifyPropertyChanged, IDataXMLValues
    {
        string Concrete { get; set; }
        IMeasurementProperty<Linear> Cnom { get; set; }
        IMeasurementProperty<Linear> Thickness { get; set; }
        bool IsCracked { get; set; }
        int Reinforcement { get; set; }
        int EdgeReinforcement { get; set; }
        bool IsSplittingReinforced { get; set; }
        bool IsSupplementaryReinforced { get; set; }


        /// <summary>
        /// A flag separate from IsSupplementaryReinforced; IPosition likewise carries separate
        /// SupReT and SupReS settings.
        /// </summary>
        bool IsSupplementaryReinforcedShear { get; set; }

        /// <summary>
        /// Equalizes the two basement which compared.
        /// </summary>
        /// <param name="obj">The IBasement to be compared.</param>
        /// <returns></returns>
        bool Equals(IBasement obj);
    }
}
