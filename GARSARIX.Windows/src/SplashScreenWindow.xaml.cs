/*
 * Runs the splash screen that gates start-up. It shows the version in the title, applies the
 * culture of the chosen country through the culture change command, and checks the software
 * registration once loaded. The start path asks the view model to start, records the result and
 * closes the window. Cancelling closes it with the window still marked as aborted, so the caller
 * skips the main window. While open, it listens to the culture command so its bindings refresh on
 * a language change.
 */
using GARSARIX.Contracts;
using GARSARIX.ViewModel;
using GARSARIX.Windows.Commands;
using SellaVia.ExceptionHandling;
using SellaVia.SoftReg;
using SellaVia.SoftRegAuto;
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace GARSARIX.Windows
{
    /// <summary>
    /// Interaction logic for SplashScreenWindow.xaml
    /// </summary>
    public partial class SplashScreenWindow : Window
    {
        #region public fields
        #endregion

        #region protected fields
        #endregion

        #region private fields
        /// <summary>
        /// Starts true, and only a successful Start on the view model clears it, so closing the
        /// window any other way counts as an abort.
        /// </summary>
        bool aborted = true;
        private SplashScreenViewModel mViewModel = null;
        EventHandler mLanguageChangedEventListener = null;

        IHDSoftReg softReg = SRFactory.SoftReg("E2A", "<SOFTREG_KEY>");

        #endregion

        #region public properties
        public bool Aborted
        {
            get
            {
                return aborted;
            }
        }
        #endregion

        #region protected properties
        #endregion

        #region ctor (de)initialization

        public SplashScreenWindow()
        {
            InitializeComponent();

            // The description of the entry assembly becomes the version part of the title, which
            // stays empty if that description is missing.
            var desc = Assembly.GetEntryAssembly().GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false)[0] as AssemblyDescriptionAttribute;
            string appVersionString = string.Empty;
            if (desc != null)
            {
                appVersionString = desc.Description;
            }
            Title = "GARSARIX " + appVersionString;

            mViewModel = new SplashScreenViewModel();

            DataContext = mViewModel;
            
            mLanguageChangedEventListener = new EventHandler(OnLanguageChanged);

            CommandProvider.cmdCultureChange.CanExecuteChanged += mLanguageChangedEventListener;
        }

        #endregion

        #region public methods
        private void StartButton_Click(object sender, RoutedEventArgs e)
        {
            if (mViewModel != null)
            {
                // aborted becomes false only when Start returns true.
                aborted = !mViewModel.Start();
            }
            // Unhooked before closing so the culture command no longer refreshes this window.
            CommandProvider.cmdCultureChange.CanExecuteChanged -= mLanguageChangedEventListener;
            Close();
        }

        private void DalnonoRegistrationBorder_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Rechecked each time the registration area shows or hides: the start button is hidden
            // while the registration is not valid.
            StartButton.Visibility = !softReg.IsOk ? Visibility.Hidden : Visibility.Visible;
        }
        private void DalnonoRegistrationView_Canceled(object sender, EventArgs e)
        {
            Close();
        }
        private void ComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The culture of the country at the selected index is applied only when the command
            // reports that it can run.
            if (CommandProvider.cmdCultureChange.CanExecute(mViewModel.Countries[mViewModel.SelectedCountryIndex].CultureInfo))
                CommandProvider.cmdCultureChange.Execute(mViewModel.Countries[mViewModel.SelectedCountryIndex].CultureInfo);
        }

        public new void Close()
        {
            base.Close();
        }

        #endregion

        #region protected methods
        private void OnLanguageChanged(object sender, EventArgs e)
        {
            // Clearing and restoring the data context makes every binding read its values again,
            // so texts pick up the new language.
            object dataContext = DataContext;
            DataContext = null;
            DataContext = dataContext;
        }

        private void Image_MouseDown(object sender, MouseButtonEventArgs e)
        {
            
        }

        private void DalnonoRegistrationView_Started(object sender, EventArgs e)
        {
            StartButton_Click(sender, null);
        }

        public void CheckVersionLimit()
        {
            if (softReg != null)
            {
                // The panel appears when the stored registration fails its check or RemainingTerm
                // is below 30. For example, a remaining term of 12 shows it even with a valid
                // registration.
                if (!softReg.CheckFromSettings() | softReg.RemainingTerm < 30)
                {
                    RegistrationControl frmSoftReg = new RegistrationControl(softReg, true, false, true, false, "");
                    frmSoftReg.InitializeComponent();
                    DalnonoRegistrationBorder.Child = frmSoftReg;
                    DalnonoRegistrationBorder.Visibility = Visibility.Visible;
                    // Confirming in the panel takes the same path as the start button, while
                    // cancelling closes the splash with aborted still true.
                    frmSoftReg.OkStart += new EventHandler((s, e) => SplashRegistration_Start(s, null));
                    frmSoftReg.Canceling += new EventHandler((s, e) => Close());
                }
                else
                {
                    DalnonoRegistrationBorder.Visibility = Visibility.Collapsed;
                }
            }
        }

        #endregion

        #region private methods


        private void SplashRegistration_Start(object sender, EventArgs e)
        {
            StartButton_Click(sender, null);
        }
        /// <summary>
        /// Run on Loaded, so the registration check fills the border declared in XAML.
        /// </summary>
        private void SplashScreen_Loaded(object sender, RoutedEventArgs e)
        {
            CheckVersionLimit();
        }

        #endregion

        #region event handler for async calls
        #endregion

        #region static helper methods
        #endregion

        #region public classes
        #endregion
    }
}
