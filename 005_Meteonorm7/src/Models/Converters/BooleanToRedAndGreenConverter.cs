/*
 * WPF binding converter that turns a Boolean into a brush, LightCoral for false and PaleGreen for
 * true; converting back is not supported.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;

namespace Meteonorm7.Models.Converters
{
    [ValueConversion(typeof(Boolean), typeof(Brushes))]
    public class BooleanToRedAndGreenConverter : IValueConverter
    {
        public Object Convert(Object value, Type targetType, Object parameter, CultureInfo culture)
        {
            // The unboxing cast needs an actual Boolean, so a null or non-boolean binding value
            // throws instead of picking a colour.
            return ((Boolean)value == false) ? Brushes.LightCoral : Brushes.PaleGreen;
        }

        public Object ConvertBack(Object value, Type targetType, Object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
