/*
 * Turns a XAML string into a FlowDocument for the binding target and serializes the document back
 * to XAML for the source. Convert never lets a parse error escape. ConvertBack returns an empty
 * string for null and otherwise uses XamlWriter.
 */
using System;
using System.Linq;

using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Documents;

namespace GARSARIX.Windows.Controls
{
    /// <summary>
    /// Implements converting of FlowDocument from and to XAML 
    /// </summary>
    [ValueConversion( typeof( string ), typeof( System.Windows.Documents.FlowDocument ) )]
    public class FlowDocumentToXamlConverter : System.Windows.Data.IValueConverter
    {

        /// <summary>
        /// Converting of FlowDocument from a XAML string
        /// </summary>
        public object Convert( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            // Starts as an empty document, so null input or a failed parse still yields a usable
            // FlowDocument instead of null.
            FlowDocument flowDocument = new FlowDocument( );
            try
            {
                if( value != null )
                {
                    string xamlString = (string)value;
                    // A string whose root element is not a FlowDocument fails this cast; the
                    // exception is caught below, leaving the empty document.
                    flowDocument = (FlowDocument)System.Windows.Markup.XamlReader.Parse( xamlString );
                }
            }
            catch( Exception )
            {
            }
            return flowDocument;
        }

        /// <summary>
        /// Converting of XAML string from a FlowDocument
        /// </summary>
        public object ConvertBack( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            if( value == null )
                return string.Empty;

            FlowDocument flowDocument = ( FlowDocument )value;
            return System.Windows.Markup.XamlWriter.Save( flowDocument );
        }
    }
}
