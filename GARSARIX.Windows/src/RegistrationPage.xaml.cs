/*
 * Shows a registration dialog over a fresh RegistrationViewModel: Activate checks the typed key
 * and reports the result, OK closes with a true DialogResult, and any other close rolls the view
 * model back through Undo.
 */
using GARSARIX.ViewModel;
using System.CodeDom;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace GARSARIX.Windows
{
    /// <summary>
    /// Interaction logic for RegistrationPage.xaml
    /// </summary>
    public partial class RegistrationPage : Window
    {
        public RegistrationPage()
        {
            InitializeComponent();
            DataContext = new RegistrationViewModel();

        }

        private void OkButton_Click(object sender, RoutedEventArgs e)
        {
            // DialogResult is true only when the sender is OkButton.
            DialogResult = sender == OkButton;
            Close();          
        }

        private void ActivateButton_Click(object sender, RoutedEventArgs e)
        {
            RegistrationViewModel vm = this.DataContext as RegistrationViewModel;

            if (vm.CheckAnswerKey(AnswerKeyTextBox.Text))
            {
                // Setting DataContext to null and back makes every binding re-read the view model
                // after a valid key.
                this.DataContext = null;
                this.DataContext = vm;
                MessageBox.Show("Der Registrierungsschlüssel ist gültig.");
            }
            else
                MessageBox.Show("Der Registrierungsschlüssel ist ungültig!");
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Any close other than OK leaves DialogResult null or false, so the changes are
            // undone.
            if( DialogResult == null || !DialogResult.Value )
            {
                RegistrationViewModel vm = this.DataContext as RegistrationViewModel;
                vm.Undo();
            }
        }
    }
}
