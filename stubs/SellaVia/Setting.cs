// Stand-in for the maker's SellaVia library (not available): the program settings, values by
// section and key, kept per profile in an XML file.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace SellaVia
{
    public static class Setting
    {
        private static XElement settings = new XElement("Settings");
        private static string fileName;

        /// <summary>Reads the settings of the profile from the folder; an empty folder is the user's
        /// application data folder.</summary>
        public static void Load(string path, string profile)
        {
            if (string.IsNullOrEmpty(path))
                path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SellaVia");
            fileName = Path.Combine(path, profile + ".settings.xml");
            settings = File.Exists(fileName) ? XDocument.Load(fileName).Root : new XElement("Settings");
        }

        /// <summary>Writes the settings to the file of the last Load.</summary>
        public static void Save()
        {
            if (fileName == null)
                return;
            Directory.CreateDirectory(Path.GetDirectoryName(fileName));
            new XDocument(settings).Save(fileName);
        }

        public static T GetValue<T>(string section, string key, T defaultValue)
        {
            XElement value = Find(section, key);
            return value == null ? defaultValue : XML.ChangeType(value.Value, defaultValue, CultureInfo.InvariantCulture);
        }

        public static void SetValue(string section, string key, object value)
        {
            XElement element = Find(section, key);
            if (element == null)
                settings.Add(element = new XElement("Value", new XAttribute("section", section), new XAttribute("key", key)));
            element.Value = Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        private static XElement Find(string section, string key)
        {
            return settings.Elements("Value").FirstOrDefault(v => (string)v.Attribute("section") == section && (string)v.Attribute("key") == key);
        }
    }
}
