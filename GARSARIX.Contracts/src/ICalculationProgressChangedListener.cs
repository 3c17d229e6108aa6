using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;

    using SellaVia.Common;

    /// <summary>
    /// Interface ICalculationProgressChangedListener
    /// </summary>
    public interface ICalculationProgressChangedListener 
    {
        /// <summary>
        /// Called when [progress changed].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref=" ProgressChangedEventArgs"/> instance containing the event data.</param>
        void OnProgressChanged(object sender, ProgressChangedEventArgs e);
    }
}
