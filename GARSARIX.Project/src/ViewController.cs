using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using GARSARIX.Contracts;
using SellaVia.Common;

namespace GARSARIX.Project
{
    /// <summary>
    /// Holds the current model (the selected position) and tells its listeners and attached views of
    /// every change of it under the change's dotted name, and of a new model as "IModel". While not
    /// Enabled nothing is passed on; Refresh then tells of the current model as "IModel".
    /// </summary>
    internal class ViewController : GARSARIX.Contracts.IViewController, INotifyPropertyChanged
    {
        private readonly List<IView> views = new List<IView>();
        private IModel model;

        public event PropertyChangedEventHandler PropertyChanged;

        public string Name
        {
            get { return GetType().FullName; }
        }

        public bool Enabled { get; set; } = true;

        public IModel Model
        {
            get { return model; }
            set
            {
                if (ReferenceEquals(value, model))
                    return;
                IModel oldValue = model;
                if (model != null)
                    model.PropertyChanged -= OnModelChanged;
                model = value;
                if (model != null)
                    model.PropertyChanged += OnModelChanged;
                firePropertyChanged(new PropertyChangedEventArgs<IModel>("IModel", oldValue, value));
            }
        }

        public void Refresh()
        {
            firePropertyChanged(new PropertyChangedEventArgs<IModel>("IModel", model, model));
        }

        public void Clear()
        {
            Model = null;
        }

        public void Attach(IView view)
        {
            if (!views.Contains(view))
                views.Add(view);
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        /// <summary>The views go with the program, so they are told of no model of null.</summary>
        public void Dispose()
        {
            Enabled = false;
            Model = null;
            views.Clear();
        }

        private void OnModelChanged(object sender, PropertyChangedEventArgs e)
        {
            firePropertyChanged(e);
        }

        private void firePropertyChanged(PropertyChangedEventArgs e)
        {
            if (!Enabled)
                return;
            PropertyChanged?.Invoke(this, e);
            foreach (IView view in views.ToList())
                view.ModelPropertyChanged(this, e);
        }
    }

    public class ViewControllerFactory : IServiceFactory
    {
        /// <summary>
        /// Every call returns a separate service instance.
        /// </summary>
        public SellaVia.Common.IService CreateService()
        {
            return new ViewController();
        }
    }
}
