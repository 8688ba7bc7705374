using System;
using System.Globalization;
using System.Windows.Data;

namespace CynoDor.SharedUI.Converters
{
    /// <summary>
    /// Formats a value with the format given as converter parameter (e.g. "N2" or "{0:d}").
    /// </summary>
    public class StringFormatConverter : IValueConverter
    {
        public static StringFormatConverter Instance { get; } = new StringFormatConverter();

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var format = parameter as string;
            if (value == null || string.IsNullOrEmpty(format)) return value;
            return format.Contains("{0") ? string.Format(culture, format, value) : string.Format(culture, "{0:" + format + "}", value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value;
        }
    }
}
