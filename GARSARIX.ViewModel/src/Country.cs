using System.Globalization;
using System.Windows.Media;

namespace GARSARIX.ViewModel
{
    /// <summary>A language of the splash screen's list: its culture, name and national flag.</summary>
    public class Country
    {
        public Country(CultureInfo cultureInfo, string displayName, ImageSource flag)
        {
            CultureInfo = cultureInfo;
            DisplayName = displayName;
            Flag = flag;
        }

        public CultureInfo CultureInfo { get; private set; }

        public string DisplayName { get; private set; }

        public ImageSource Flag { get; private set; }

        public override string ToString()
        {
            return DisplayName;
        }
    }
}
