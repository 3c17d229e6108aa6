using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using System.Windows;

    using SellaVia.Data;


    /// <summary>
    /// File stamp: version, timestamp, user ID and operating system.
    /// </summary>
    public interface IStamp : INotifyPropertyChanged, IDataXMLValues
    {
        string VersionNo { get; set; }
        string TS { get; set; }
        string UID { get; set; }
        string OS { get; set; }

        /// <summary>
        /// Equalizes the two garsarix stamp which compared.
        /// </summary>
        /// <param name="obj">The IStamp to be compared.</param>
        /// <returns></returns>
        bool Equals(IStamp obj);
    }
}
