/*
 * Backs the splash screen: on construction it fills Countries with the specific cultures reported
 * by LanguageCollector, each with a flag image. It preselects the culture stored under
 * "Culture/CurrentCulture", or else the thread's current culture, or else the first entry. Start
 * saves the chosen culture name back to that same setting. FrmRegVisibility asks the registration
 * object whether the registration form should be shown.
 */
using GARSARIX.ViewModel.Resources;
using SellaVia.Globalization;
using SellaVia.SoftReg;
using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Globalization;
using System.Threading;
using System.Windows;
using System.Windows.Media;

namespace GARSARIX.ViewModel
{
    public class SplashScreenViewModel : ViewModelBase
    {
        private readonly ObservableCollection<Country> countries = new ObservableCollection<Country>();
        private int selectedCountryIndex = -1;
        /// <summary>
        /// Created once per view model with fixed arguments and queried on every read of
        /// FrmRegVisibility.
        /// </summary>
        private IHDSoftReg softReg = SRFactory.SoftReg("E2A", "REGISTRATION_KEY");
        public SplashScreenViewModel()
        {
            InitializeCountries();
        }
        public ObservableCollection<Country> Countries
        {
            get { return countries; }
        }
        public string WindowHeader
        {
            get { return SplashScreenResource.DalnonoProgramName; }
        }
        public string StartDescription
        {
            get { return SplashScreenResource.Start; }
        }
        /// <summary>
        /// Stays at -1 until a valid index is set. A value that IsValidIndex rejects for the
        /// current count is dropped without notice, and the change event fires only when the stored
        /// index actually changes.
        /// </summary>
        public int SelectedCountryIndex
        {
            get
            {
                return selectedCountryIndex;
            }
            set
            {
                if (IsValidIndex(value, countries.Count))
                {
                    if (value != selectedCountryIndex)
                    {
                        selectedCountryIndex = value;
                        this.firePropertyChangedEvent("SelectedCountryIndex");
                    }
                }
            }
        }
        /// <summary>
        /// Uses Hidden rather than Collapsed, so the form keeps its layout space when not shown. A
        /// RemainingTerm of 29 shows the form and 30 hides it, even when IsOk is true.
        /// </summary>
        public Visibility FrmRegVisibility
        {
            get
            {
                if (!softReg.IsOk || (softReg.RemainingTerm < 30))
                {
                    return Visibility.Visible;
                }
                else
                {
                    return Visibility.Hidden;
                }
            }
        }
        /// <summary>
        /// Fills the collection and then sets the selection through the SelectedCountryIndex
        /// property, so validation and the change event apply during construction.
        /// </summary>
        private void InitializeCountries()
        {
            LanguageCollector languageCollector = new LanguageCollector();
            int nSelectedLanguage = 0;
            CultureInfoDisplayItem[] cultures = languageCollector.GetLanguages(LanguageCollector.LanguageNameDisplay.CultureInfoNativeName, out nSelectedLanguage);
            string currentculturelanguage = Thread.CurrentThread.CurrentCulture.Name;
            Debug.WriteLine("selected culture: " + currentculturelanguage);
            int preselectedIndex = -1;
            //ckeck if in registry ic current language selected
            string culturefromreg = SellaVia.Setting.GetValue<string>("Culture", "CurrentCulture", "");
            ImageSource source = null;
            if (cultures.Length > 0)
            {
                int ncountryindex = -1;
                for (int i = 0; i <= cultures.Length - 1; i++)
                {
                    // Accepts only names shaped like "de-DE": two word characters, a hyphen and
                    // two upper-case letters. Neutral cultures such as "de" and names such as
                    // "sr-Latn-RS" or "es-419" are skipped.
                    if (System.Text.RegularExpressions.Regex.IsMatch(cultures[i].CultureInfo.Name, @"^\w\w-\p{Lu}\p{Lu}$"))
                    {
                        // Counts only accepted cultures, so it always equals the index the next
                        // Add gives in countries.
                        ncountryindex++;
                        source = LoadBitmap(languageCollector.GetNationalFlag(cultures[i].CultureInfo));
                        // Cultures without a flag get a plain white 16 by 16 image, so every
                        // Country has a non-null image.
                        if (source == null)
                        {
                            System.Drawing.Bitmap blankBitmap = new System.Drawing.Bitmap(16, 16);
                            System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(blankBitmap);
                            graphics.Clear(System.Drawing.Color.White);
                            source = LoadBitmap(blankBitmap);
                        }
                        countries.Add(new Country(cultures[i].CultureInfo, cultures[i].DisplayName, source));
                        //if currentculturelanguage is in langugages selected this
                        if (culturefromreg.Length > 0)
                        {
                            if (cultures[i].CultureInfo.Name == culturefromreg)
                                preselectedIndex = ncountryindex;
                        }
                        else
                        {
                            if (cultures[i].CultureInfo.Name == currentculturelanguage)
                                preselectedIndex = ncountryindex;
                        }
                    }
                }
            }
            else
            {
                // When the collector reports no languages at all, the thread's current culture
                // becomes the only entry and is preselected.
                source = LoadBitmap(languageCollector.GetNationalFlag(Thread.CurrentThread.CurrentCulture));
                if (source == null)
                {
                    System.Drawing.Bitmap blankBitmap = new System.Drawing.Bitmap(16, 16);
                    System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(blankBitmap);
                    graphics.Clear(System.Drawing.Color.White);
                    source = LoadBitmap(blankBitmap);
                }
                countries.Add(new Country(Thread.CurrentThread.CurrentCulture, Thread.CurrentThread.CurrentCulture.NativeName, source));
                preselectedIndex = 0;
            }
            // If nothing matched, including when every culture was filtered out, the first entry
            // is chosen; with an empty list the selection stays -1.
            if (preselectedIndex > -1)
            {
                SelectedCountryIndex = preselectedIndex;
            }
            else
            {
                if (countries.Count > 0)
                    SelectedCountryIndex = 0;
            }
        }
        /// <summary>
        /// Converts a GDI bitmap into a WPF image; a null input gives null, which callers use to
        /// detect a missing flag.
        /// </summary>
        private static System.Windows.Media.Imaging.BitmapSource LoadBitmap(System.Drawing.Bitmap source)
        {
            if (source != null)
                return System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(
                      source.GetHbitmap(), IntPtr.Zero, Int32Rect.Empty,
                      System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions());
            else
                return null;
        }
        /// <summary>
        /// Returns false, and saves nothing, when there is no valid selection or the selected entry
        /// has no culture. Otherwise it stores the culture name where InitializeCountries looks
        /// first on the next start.
        /// </summary>
        public bool Start()
        {
            if (IsValidIndex(SelectedCountryIndex, countries.Count))
            {
                CultureInfo info = countries[selectedCountryIndex].CultureInfo;
                if (info != null)
                {
                    SellaVia.Setting.SetValue("Culture", "CurrentCulture", info.Name);
                    return true;
                }
            }
            return false;
        }
    }
}
