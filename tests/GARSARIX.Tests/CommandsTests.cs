using System.Globalization;
using System.Threading;
using GARSARIX.Windows.Commands;
using Xunit;

namespace GARSARIX.Tests
{
    /// <summary>
    /// The commands of 008 whose work needs no WPF; CommandProvider itself builds routed commands,
    /// which need WPF, so the commands are made here as it makes them.
    /// </summary>
    public class CommandsTests
    {
        [Fact]
        public void LanguageChangeSwitchesTheUICultureAndTellsItsListeners()
        {
            CultureInfo before = Thread.CurrentThread.CurrentUICulture;
            var command = new LanguageChangeCommand();
            string told = null;
            command.CanExecuteChanged += (sender, e) => told = Thread.CurrentThread.CurrentUICulture.Name;
            try
            {
                command.Execute(new CultureInfo("de-DE"));
                Assert.Equal("de-DE", told);
            }
            finally
            {
                Thread.CurrentThread.CurrentUICulture = before;
                CultureInfo.DefaultThreadCurrentUICulture = null;
            }
        }
    }
}
