using System.ComponentModel;
using System.Windows.Threading;
using GARSARIX.Contracts;
using GARSARIX.Services;

namespace GARSARIX.ViewModel
{
    /// <summary>
    /// Base of the view models. It holds the services of the current runtime; Position is the
    /// model of the view controller, the position being edited. A new model of the view controller
    /// is told as "IModel". Dispatcher is the one of the thread that made the view model.
    /// </summary>
    public class ViewModelBase : INotifyPropertyChanged
    {
        public ViewModelBase()
        {
            ViewController = ApplicationServices.getService<GARSARIX.Contracts.IViewController>();
            CalculationService = ApplicationServices.getService<ICalculationService>();
            FactoryService = ApplicationServices.getService<IFactoryService>();
            var notifier = ViewController as INotifyPropertyChanged;
            if (notifier != null)
                notifier.PropertyChanged += OnViewControllerPropertyChanged;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public IPosition Position
        {
            get { return ViewController == null ? null : ViewController.Model as IPosition; }
        }

        public GARSARIX.Contracts.IViewController ViewController { get; private set; }

        public ICalculationService CalculationService { get; private set; }

        public IFactoryService FactoryService { get; private set; }

        public Dispatcher Dispatcher { get; } = Dispatcher.CurrentDispatcher;

        protected void firePropertyChangedEvent(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        protected void OnPropertyChanged(string propertyName)
        {
            firePropertyChangedEvent(propertyName);
        }

        protected bool IsValidIndex(int index, int count)
        {
            return index >= 0 && index < count;
        }

        protected internal virtual void OnLoaded()
        {
        }

        protected internal virtual void OnUnLoaded()
        {
        }

        private void OnViewControllerPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IModel")
                firePropertyChangedEvent("IModel");
        }
    }
}
