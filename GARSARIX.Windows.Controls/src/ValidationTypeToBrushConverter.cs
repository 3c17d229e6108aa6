/*
 * Maps a validation message type to the brush used to draw it, and maps a brush back to a type.
 * Note gives blue, Error gives red, and Warning or any other value gives black.
 */
using GARSARIX.Contracts;
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;

namespace GARSARIX.Windows.Controls
{
    internal class ValidationTypeToBrushConverter : IValueConverter
    {
        public ValidationTypeToBrushConverter() { }

        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            EValidationMessageType messageType = (EValidationMessageType)value;
            switch (messageType)
            {
                case EValidationMessageType.Note:
                    return Brushes.Blue;
                case EValidationMessageType.Error:
                    return Brushes.Red;
                case EValidationMessageType.Warning:
                    return Brushes.Black;
            }
            return Brushes.Black;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Compares by reference against the shared Brushes instances, so only those exact
            // objects are recognised. Red gives Error, Yellow gives Note, and any other brush,
            // including null, gives Warning.
            if (value == Brushes.Red)
                return EValidationMessageType.Error;
            else if (value == Brushes.Yellow)
                return EValidationMessageType.Note;
            else
                return EValidationMessageType.Warning;
        }

        #endregion
    }
}
