using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;
    using SellaVia.Measurement;
    using System.Windows;


    /// <summary>
    /// General position data: design code, remark and a count.
    /// </summary>
    public interface ICommon : INotifyPropertyChanged, IDataXMLValues
    {
        EDesignCode DesignCode { get; set; }
        string Remark { get; set; }
        int Count { get; set; }

        /// <summary>
        /// Equalizes the two common which compared.
        /// </summary>
        /// <param name="obj">The ICommon to be compared.</param>
        /// <returns></returns>
        bool Equals(ICommon obj);
    }
}
