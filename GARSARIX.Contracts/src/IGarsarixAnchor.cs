using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;
    using SellaVia.Measurement;
    using System.Windows;


    /// <summary>
    /// Anchor product with its geometry and section values; Name, TabName and MatName are derived
    /// and read-only.
    /// </summary>
    public interface IGarsarixAnchor : INotifyPropertyChanged, IDataXMLValues
    {
        EAnchorType AnchorType { get; set; }

        string Thread { get; set; }

        IMeasurementProperty<Linear> Length { get; set; }

        /// <summary>
        /// anchor name
        /// </summary>
        string Name { get; }

        /// <summary>
        /// anchor name
        /// </summary>
        string TabName { get; }

        /// <summary>
        /// Material name
        /// </summary>
        string MatName { get; }

        /// <summary>
        /// Plain doubles with no unit type, unlike Length.
        /// </summary>
        double Hef { get; set; }
        double Hnom { get; set; }
        double Smin { get; set; }
        double Cmin { get; set; }
        double Df { get; set; }
        double AS { get; set; }
        double AH { get; set; }
        double Dnom { get; set; }
        double Lf { get; set; }
        double K3 { get; set; }
        double Len { get; set; }

        /// <summary>
        /// Equalizes the two anchor which compared.
        /// </summary>
        /// <param name="obj">The IGarsarixAnchor to be compared.</param>
        /// <returns></returns>
        bool Equals(IGarsarixAnchor obj);
    }
}
