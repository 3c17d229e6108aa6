/*
 * Lets listeners of one IServiceListener type register and unregister with a service, with attach
 * and detach each returning a bool.
 */
namespace GARSARIX.Contracts
{
    using SellaVia.Common;
    using SellaVia.Data;
    using GARSARIX.Contracts;


    public interface IAttachableService<ServiceListener> : IService where ServiceListener : IServiceListener
    {
        bool attach(ServiceListener client);

        bool detach(ServiceListener client);
    }
}
