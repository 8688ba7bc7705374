/*
 * A one-way binding converter that turns any value whose text parses as a number into a pixel
 * GridLength, and passes null and non-numeric values through unchanged.
 */
using System;
using System.Windows;
using System.Windows.Data;

namespace CynoDor.Wpf.Layout
{
    public class DoubleToGridLengthConverter : System.Windows.Data.IValueConverter
    {

        public object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (object.ReferenceEquals(value, null))
            {
                return value;
            }
            double doublevalue;
            // Parses the string form, so both "120" and a boxed 120.0 become GridLength(120); this
            // overload parses with the current culture, not the culture argument.
            if (double.TryParse(value.ToString(), out doublevalue))
            {
                return new GridLength(doublevalue);
            }
            
            return value;
        }

        public object ConvertBack(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Only source-to-target conversion is supported, so a two-way binding through this
            // converter throws when writing back.
            throw new NotSupportedException();
        }

    }
}
