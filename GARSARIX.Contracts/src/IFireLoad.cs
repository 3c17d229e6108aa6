/*
 * Fire settings of a design load: its FireDuration and the Multiside flag.
 */
using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;
    using SellaVia.Measurement;
    using System.Windows;

    public interface IFireLoad : INotifyPropertyChanged, IDataXMLValues
    {
        FireDuration Duration { get; set; }

        bool Multiside { get; set; }
    }
}
