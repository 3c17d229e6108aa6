/*
 * Code-behind for a status bar whose double-click handler opens the PlusServiceWindow as a modal
 * dialog, but only while Alt is held.
 */
using GARSARIX.Extended;
using GARSARIX.ViewModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// Interaction logic for StatusBar.xaml
    /// </summary>
    public partial class StatusBar : InputControlBase<StatusBarViewModel>
    {
        public StatusBar()
        {
            InitializeComponent();
        }

        PlusServiceWindow plusServiceWindow = null;
        private void OnDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if ((Keyboard.Modifiers & ModifierKeys.Alt) != 0)
            {
                plusServiceWindow = new PlusServiceWindow();
                // ShowDialog blocks until the window closes; the field keeps the last window
                // created.
                plusServiceWindow.ShowDialog();
            }
        }
    }
}
