using System.Collections.Generic;
using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;

    /// <summary>
    /// Interface INotifyPropertyChangedList
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public interface INotifyPropertyChangedList<T> : IList<T>, INotifyPropertyChanged, IDataXMLValues where T : class, INotifyPropertyChanged, IDataXMLValues
    {
        /// <summary>
        /// Adds the range.
        /// </summary>
        /// <param name="items">The items.</param>
        void AddRange(IEnumerable<T> items);

        /// <summary>
        /// Removes the range.
        /// </summary>
        /// <param name="items">The items.</param>
        void RemoveRange(IEnumerable<T> items);
    }
}
