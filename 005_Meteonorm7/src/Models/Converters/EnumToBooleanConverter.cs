using System;
using System.Globalization;
using System.Windows.Data;

namespace Meteonorm7.Models.Converters
{
    /// <summary>
    /// Checks a radio button when the bound enum property holds the member named by the converter
    /// parameter; checking the radio button sets that member.
    /// </summary>
    [ValueConversion(typeof(Enum), typeof(Boolean))]
    public class EnumToBooleanConverter : IValueConverter
    {
        public Object Convert(Object value, Type targetType, Object parameter, CultureInfo culture)
        {
            return value != null && value.ToString() == (string)parameter;
        }

        public Object ConvertBack(Object value, Type targetType, Object parameter, CultureInfo culture)
        {
            return (Boolean)value ? Enum.Parse(targetType, (string)parameter) : Binding.DoNothing;
        }
    }
}
