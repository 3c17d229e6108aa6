namespace GARSARIX.Contracts
{
    using System.ComponentModel;

    using SellaVia.Data;
    using SellaVia.Common;

    /// <summary>
    /// Shows services as expandable objects in property grids.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public interface IService : SellaVia.Common.IService
    {
        /// <summary>
        /// Called when [application service load finished].
        /// </summary>
        /// <param name="sender">The sender.</param>
        void OnApplicationServiceLoadFinished(IApplicationService sender);
    }
}
