using System.Collections.Generic;
using System.Linq;

namespace GARSARIX.Services
{
    using GARSARIX.Contracts;
    using SellaVia.Common;

    /// <summary>
    /// The program's service locator. It creates every service through its factory; LoadFinished
    /// then tells each service that all are loaded.
    /// </summary>
    public class ApplicationService : IApplicationService
    {
        private static int runtimeCount;
        private readonly IServiceFactory[] factories;
        private readonly List<SellaVia.Common.IService> services = new List<SellaVia.Common.IService>();

        public ApplicationService(params IServiceFactory[] factories)
        {
            this.factories = factories;
            CurrentRuntime = runtimeCount++;
            foreach (IServiceFactory factory in factories)
                services.Add(factory.CreateService());
        }

        /// <summary>Tells every service that all are loaded.</summary>
        internal void LoadFinished()
        {
            foreach (GARSARIX.Contracts.IService service in services.OfType<GARSARIX.Contracts.IService>())
                service.OnApplicationServiceLoadFinished(this);
        }

        public string Name
        {
            get { return GetType().FullName; }
        }

        public int CurrentRuntime { get; private set; }

        public T GetService<T>() where T : class, GARSARIX.Contracts.IService
        {
            return services.OfType<T>().FirstOrDefault();
        }

        public R GetService<T, R>() where T : class, GARSARIX.Contracts.IService, R where R : class
        {
            return GetService<T>();
        }

        public IApplicationService CreateNewRuntime()
        {
            var runtime = new ApplicationService(factories);
            runtime.LoadFinished();
            return runtime;
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public void Dispose()
        {
            foreach (SellaVia.Common.IService service in services)
                service.Dispose();
            services.Clear();
        }
    }

    /// <summary>
    /// Gives every part the services of the current runtime.
    /// </summary>
    public static class ApplicationServices
    {
        private static IApplicationService current;

        /// <summary>
        /// Creates the services through their factories; they make up the current runtime.
        /// </summary>
        public static IApplicationService Load(params IServiceFactory[] factories)
        {
            var runtime = new ApplicationService(factories);
            // Current before the services are told, so that what they make then finds the others
            // here (the start's position reads its anchor's product values).
            current = runtime;
            runtime.LoadFinished();
            return current;
        }

        public static T getService<T>() where T : class, GARSARIX.Contracts.IService
        {
            return current == null ? null : current.GetService<T>();
        }

        public static void Destroy()
        {
            if (current != null)
                current.Dispose();
            current = null;
        }
    }
}
