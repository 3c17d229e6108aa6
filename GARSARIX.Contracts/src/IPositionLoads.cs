using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;

    using SellaVia.Common;

    /// <summary>
    /// Design load cases of a position; one of them is active.
    /// </summary>
    public interface IPositionLoads : INotifyPropertyChanged, IDataXMLValues
    {
        INotifyPropertyChangedList<IDesignLoad> Pointloads { get; set; }

        void AddDesignLoad();

        IDesignLoad ActiveLoad { get; }

        /// <summary>
        /// Index of ActiveLoad within Pointloads.
        /// </summary>
        int ActiveLoadCase { get; }

        /// <summary>
        /// Equalizes the two potsition load which compared.
        /// </summary>
        /// <param name="obj">The IPositionLoads to be compared.</param>
        /// <returns></returns>
        bool Equals(IPositionLoads obj);
    }
}
