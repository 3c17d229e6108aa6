// Stand-in for the maker's SellaVia library (not available): the XML value helpers. Every value is
// an element whose "value" attribute holds the data, written and read in the current culture.
using System;
using System.Globalization;
using System.Security;
using System.Xml;

namespace SellaVia
{
    public static class XML
    {
        /// <summary>Writes &lt;elementName value="..."/&gt; with the value escaped.</summary>
        public static string ValueString(string elementName, string value)
        {
            return "<" + elementName + " value=\"" + SecurityElement.Escape(value ?? string.Empty) + "\"/>";
        }

        /// <summary>Reads an attribute of a node as T; a missing node or attribute, or a value that does
        /// not parse, gives the default.</summary>
        public static T GetAttributes<T>(this XmlNode node, string attribute, T defaultValue)
        {
            XmlAttribute att = node == null || node.Attributes == null ? null : node.Attributes[attribute];
            return att == null ? defaultValue : ChangeType(att.Value, defaultValue, CultureInfo.CurrentCulture);
        }

        /// <summary>Converts the text to T in the culture; a value that does not parse gives the default.</summary>
        internal static T ChangeType<T>(string text, T defaultValue, IFormatProvider culture)
        {
            try
            {
                return (T)Convert.ChangeType(text, typeof(T), culture);
            }
            catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException)
            {
                return defaultValue;
            }
        }

        /// <summary>Reads an attribute of a node as the name of an enum member.</summary>
        public static T ParseEnum<T>(XmlNode node, string attribute, T defaultValue) where T : struct
        {
            T result;
            return Enum.TryParse(GetAttributes(node, attribute, string.Empty), out result) ? result : defaultValue;
        }
    }
}
