// Stand-in for the maker's SellaVia.Common framework library (not available): the service,
// controller, model and view contracts that GARSARIX builds on, with only the members it uses.
using System;
using System.ComponentModel;

namespace SellaVia.Common
{
    /// <summary>A service of the application; it has a name and is disposed when the application ends.</summary>
    public interface IService : IDisposable
    {
        string Name { get; }
    }

    /// <summary>Creates one service; the application loads services through their factories.</summary>
    public interface IServiceFactory
    {
        IService CreateService();
    }

    /// <summary>The service locator of the application.</summary>
    public interface IApplicationServices
    {
    }

    /// <summary>A listener that attaches to a service.</summary>
    public interface IServiceListener
    {
    }

    /// <summary>A model shown by views; it tells of its changes.</summary>
    public interface IModel : INotifyPropertyChanged
    {
    }

    /// <summary>A view that is told of every change of the model of its controller.</summary>
    public interface IView
    {
        void ModelPropertyChanged(object sender, PropertyChangedEventArgs e);
    }

    /// <summary>Holds a model.</summary>
    public interface IController
    {
        IModel Model { get; }
    }

    /// <summary>Holds the current model and the views attached to it.</summary>
    public interface IViewController : IController
    {
        new IModel Model { get; set; }

        bool Enabled { get; set; }

        void Refresh();

        void Attach(IView view);
    }
}
