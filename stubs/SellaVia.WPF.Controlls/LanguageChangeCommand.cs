// Stand-in for the maker's SellaVia.WPF.Controlls library (not available): the contract of the
// command that switches the language of the user interface.
using System.Windows.Input;

namespace SellaVia.WPF.Controlls
{
    /// <summary>
    /// Switches the language to the culture given to Execute; CanExecuteChanged tells its listeners
    /// that the language has changed.
    /// </summary>
    public interface ILanguageChangeCommand : ICommand
    {
    }
}
