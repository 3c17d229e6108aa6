using System.Windows;
using GARSARIX.Contracts;
using GARSARIX.Services;
using GARSARIX.ViewModel.Resources;

namespace GARSARIX.Extended
{
    /// <summary>
    /// Asks for the password of the Plus version. The Plus service checks it; a password it
    /// accepts unlocks and enables the Plus version, any other is refused.
    /// </summary>
    public partial class PlusServiceWindow : Window
    {
        public PlusServiceWindow()
        {
            InitializeComponent();
        }

        private void OkButton_Click(object sender, RoutedEventArgs e)
        {
            IPlusService plusService = ApplicationServices.getService<IPlusService>();
            if (plusService != null && plusService.WillUnlock(PasswordBox.Password))
            {
                plusService.Enabled = true;
                DialogResult = true;
            }
            else
                MessageBox.Show(this, GeneralResource.PasswordNotValid, Title, MessageBoxButton.OK, MessageBoxImage.Warning);
        }
    }
}
