using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using GARSARIX.ViewModel;
using GARSARIX.Windows.Commands;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// A control with its own view model, which is also its data context. The control hears every
    /// change the view model tells in OnPropertyChanged; OnUpdate runs when the control is loaded
    /// and after each change of language.
    /// </summary>
    public class InputControlBase<TViewModel> : UserControl where TViewModel : ViewModelBase, new()
    {
        public InputControlBase()
        {
            ViewModel = new TViewModel();
            DataContext = ViewModel;
            ViewModel.PropertyChanged += OnPropertyChanged;
            Loaded += OnUpdate;
            CommandProvider.cmdCultureChange.CanExecuteChanged += OnUpdate;
        }

        public TViewModel ViewModel { get; private set; }

        protected virtual void OnUpdate(object sender, EventArgs e)
        {
        }

        protected virtual void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
        }
    }
}
