namespace GARSARIX.Contracts
{
    using System.Windows;

    using SellaVia.Data;
    using SellaVia.Common;
    using GARSARIX.Contracts;


    /// <summary>
    /// Central service locator; each runtime holds its own set of services.
    /// </summary>
    public interface IApplicationService : IApplicationServices, IService
    {
        /// <summary>
        /// Gets the Service. The Service must be derived from SellaVia.Common.IService
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        T GetService<T>() where T : class, IService;

        /// <summary>
        /// Looks up service T but returns it typed as R, which T must implement.
        /// </summary>
        R GetService<T, R>()
            where T : class, IService, R
            where R : class;

        /// <summary>
        /// Creates a separate runtime; CurrentRuntime tells which one is active.
        /// </summary>
        IApplicationService CreateNewRuntime();

        int CurrentRuntime { get; }
    }
}
