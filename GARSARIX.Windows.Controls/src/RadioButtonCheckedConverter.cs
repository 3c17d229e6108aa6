/*
 * Lets radio buttons share one bound value, with each button's ConverterParameter naming the
 * option it stands for.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace GARSARIX.Windows.Controls
{
    internal class RadioButtonCheckedConverter : IValueConverter
    {
        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value.Equals(parameter);
        }

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			// Only a checked button writes its parameter back; unchecking returns
			// Binding.DoNothing so the source is left alone.
			return (value.Equals(true)) ? parameter : Binding.DoNothing;
		}

        #endregion
    }
}
