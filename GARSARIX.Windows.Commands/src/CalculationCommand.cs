using System;
using System.Windows.Input;
using GARSARIX.Contracts;
using GARSARIX.Services;

namespace GARSARIX.Windows.Commands
{
    /// <summary>
    /// Calculates the current position, the model of the view controller, which is the position the
    /// calculation service works on and the one every caller passes. It can run when the
    /// calculation service is free and the position's input is valid.
    /// </summary>
    public class CalculationCommand : ICommand
    {
        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            ICalculationService service = ApplicationServices.getService<ICalculationService>();
            return service != null && !service.IsBusy && service.Position != null && service.Position.Results.IsInputValid;
        }

        public void Execute(object parameter)
        {
            if (CanExecute(parameter))
                ApplicationServices.getService<ICalculationService>().Start();
        }
    }
}
