using System;
using System.Globalization;
using System.Threading;
using SellaVia.WPF.Controlls;

namespace GARSARIX.Windows.Commands
{
    /// <summary>
    /// Switches the language of the user interface to the culture given to Execute and then raises
    /// CanExecuteChanged, which its listeners take as "language changed".
    /// </summary>
    public class LanguageChangeCommand : ILanguageChangeCommand
    {
        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return parameter is CultureInfo;
        }

        public void Execute(object parameter)
        {
            var culture = parameter as CultureInfo;
            if (culture == null)
                return;
            Thread.CurrentThread.CurrentUICulture = culture;
            CultureInfo.DefaultThreadCurrentUICulture = culture;
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
