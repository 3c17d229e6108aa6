// Stand-in for the maker's SellaVia.Globalization library (not available): the languages the
// program offers, which are the cultures it has resources for, and their national flags.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;

namespace SellaVia.Globalization
{
    /// <summary>A culture with the name it is listed under.</summary>
    public class CultureInfoDisplayItem
    {
        public CultureInfoDisplayItem(CultureInfo cultureInfo, string displayName)
        {
            CultureInfo = cultureInfo;
            DisplayName = displayName;
        }

        public CultureInfo CultureInfo { get; private set; }

        public string DisplayName { get; private set; }
    }

    public class LanguageCollector
    {
        public enum LanguageNameDisplay
        {
            CultureInfoNativeName,
        }

        /// <summary>
        /// The language of the program's own resources (the entry assembly's neutral resources
        /// language, English where it names none), then each culture whose satellite resources stand
        /// in a folder of that name beside the program. selected is the index of the current UI
        /// culture, or -1.
        /// </summary>
        public CultureInfoDisplayItem[] GetLanguages(LanguageNameDisplay display, out int selected)
        {
            var neutral = Assembly.GetEntryAssembly()?.GetCustomAttribute<NeutralResourcesLanguageAttribute>();
            var cultures = new List<CultureInfo> { CultureInfo.CreateSpecificCulture(neutral?.CultureName ?? "en-GB") };
            foreach (string folder in Directory.GetDirectories(AppDomain.CurrentDomain.BaseDirectory))
            {
                CultureInfo culture = CultureInfo.GetCultures(CultureTypes.AllCultures)
                    .FirstOrDefault(c => c.Name.Length > 0 && string.Equals(c.Name, Path.GetFileName(folder), StringComparison.OrdinalIgnoreCase));
                if (culture != null && Directory.GetFiles(folder, "*.resources.dll").Length > 0 && !cultures.Contains(culture))
                    cultures.Add(culture);
            }
            selected = cultures.IndexOf(CultureInfo.CurrentUICulture);
            return cultures.Select(c => new CultureInfoDisplayItem(c, c.NativeName)).ToArray();
        }

        /// <summary>The flag of the culture's country; the stand-in holds no flag images, so there is none.</summary>
        public Bitmap GetNationalFlag(CultureInfo culture)
        {
            return null;
        }
    }
}
