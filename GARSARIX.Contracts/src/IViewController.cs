using System.Windows;

namespace GARSARIX.Contracts
{
    using SellaVia.Common;
    using SellaVia.Data;
    using GARSARIX.Contracts;

    /// <summary>
    /// Interface IViewController
    /// </summary>
    public interface IViewController : SellaVia.Common.IViewController, IService
    {
        /// <summary>
        /// Clears this instance.
        /// </summary>
        void Clear();
    }
}
