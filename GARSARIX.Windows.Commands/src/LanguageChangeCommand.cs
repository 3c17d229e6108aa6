using System;
using System.Globalization;
using System.Threading;
using SellaVia.WPF.Controlls;

namespace GARSARIX.Windows.Commands
{
    /// <summary>
    /// Switches the language of the program (its culture and UI culture) to the culture given to
    /// Execute and then raises CanExecuteChanged, which its listeners take as "language changed".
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
            // The program reads its language from the culture too: the calculation's worker takes
            // it as its UI culture, the approvals and the splash's list are chosen by its name.
            Thread.CurrentThread.CurrentCulture = culture;
            CultureInfo.DefaultThreadCurrentCulture = culture;
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
