/*
 * Maps a validation message type to one of three icons and maps those icons back to a type. The
 * icons are loaded once from the assembly's ErrorList image resources. Both directions compare
 * against the same cached instances, so ConvertBack recognises only images that Convert produced.
 */
using GARSARIX.Contracts;
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;

namespace GARSARIX.Windows.Controls
{
    internal class ValidationTypeToImageSourceConverter : IValueConverter
    {
        private static readonly ImageSource ERROR;
        private static readonly ImageSource WARNING;
        private static readonly ImageSource NOTE;

        /// <summary>
        /// Runs once before first use; each icon is decoded from a pack URI pointing at a resource
        /// compiled into the GARSARIX.Windows.Controls assembly.
        /// </summary>
        static ValidationTypeToImageSourceConverter()
        {
            ERROR = null;
            WARNING = null;
            NOTE = null;

            if (ERROR == null || WARNING == null || NOTE == null)
            {
                try
                {
                    ERROR = (ImageSource)new ImageSourceConverter().ConvertFromString("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/ErrorList/delete.png");
                    WARNING = (ImageSource)new ImageSourceConverter().ConvertFromString("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/ErrorList/warning.png");
                    NOTE = (ImageSource)new ImageSourceConverter().ConvertFromString("pack://application:,,,/GARSARIX.Windows.Controls;component/Images/ErrorList/information.png");
                }
                catch (Exception ex)
                {
                    // A failed load is only written to the console; icons not yet assigned stay
                    // null, and Convert then returns null for them.
                    Console.WriteLine(ex);
                }

            }
        }

        public ValidationTypeToImageSourceConverter() { }

        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            EValidationMessageType messageType = (EValidationMessageType)value;
            // Warning returns the NOTE icon (information.png), and Note returns WARNING
            // (warning.png). Error or any unlisted value returns ERROR (delete.png).
            switch (messageType)
            {
                case EValidationMessageType.Warning:
                    return NOTE;
                case EValidationMessageType.Note:
                    return WARNING;
                case EValidationMessageType.Error:
                    return ERROR;
            }
            return ERROR;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Reverses the mapping in Convert by reference equality; any unknown object, including
            // null, yields Error.
            if (value == NOTE)
                return EValidationMessageType.Warning;
            else if (value == WARNING)
                return EValidationMessageType.Note;
            else
                return EValidationMessageType.Error;
        }

        #endregion
    }
}
