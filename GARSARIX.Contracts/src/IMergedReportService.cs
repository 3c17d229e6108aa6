using System;

namespace GARSARIX.Contracts
{
   
    using GARSARIX.Contracts;
    using SellaVia.Common;

    /// <summary>
    /// Defines the merge report service
    /// </summary>
    public interface IMergedReportService :  IService
    {
        /// <summary>
        /// Occurs when [progress start].
        /// </summary>
        event EventHandler ProgressStart;

        /// <summary>
        /// Occurs when [progress end].
        /// </summary>
        event EventHandler ProgressEnd;
         
        /// <summary>
        /// Shows the specified with preview.
        /// </summary>
        /// <param name="withPreview">if set to <c>true</c> [with preview].</param>
        void Show(bool withPreview);

        /// <summary>
        /// Cancels the progress.
        /// </summary>
        void CancelProgress();
    }
}
