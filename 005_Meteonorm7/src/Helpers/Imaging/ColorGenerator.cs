/*
 * Builds WPF brushes either from a named entry in a fixed table or from any string that WPF's
 * ColorConverter accepts, such as a hex code or a standard colour name.
 */
using System.Collections.Generic;
using System.Windows.Media;

namespace Meteonorm7.Helpers.Imaging
{
    public static class ColorGenerator
    {
        /// <summary>
        /// Keys are lower case because lookups lower the input first; values are RGB or ARGB hex
        /// strings parsed by ColorConverter.
        /// </summary>
        private static readonly Dictionary<string, string> DefinedColors = new Dictionary<string, string>
        {
            { "selrator", "#0434B1"},
            {"meteonormlogo_red", "#FFCD071E"},
            { "undefined", "#00000000"},
            { "weatherstation", "#00FF7F"},
            { "weatherstationwithoutglobalradiation", "#00BFFF"},
            { "city", "#FF0000"},
            { "dry", "#FFFF00"},
            { "userdefined", "#DAA520"},
            { "userdefinedhour", "#DAA520"},
            { "userdefinedmonth", "#DAA520"},
            { "batchmode", "#FEFCFF"}
        };

        public static SolidColorBrush SelratorBlue()
        {
            return ColorFromString("selrator");
        }
        public static SolidColorBrush SelratorBlueTransparent()
        {
            SolidColorBrush targetBrush = SelratorBlue();
            // Each call builds a new brush, so setting Opacity here changes only the returned
            // brush.
            targetBrush.Opacity = 0.75;
            return targetBrush;
        }

        public static SolidColorBrush ColorFromString(string input)
        {
            // Unknown names fall through to ColorConverter, which throws on strings it cannot
            // parse; a null input throws at ToLower.
            if (DefinedColors.ContainsKey(input.ToLower()))
            {
                return new SolidColorBrush((Color)ColorConverter.ConvertFromString(DefinedColors[input.ToLower()]));
            }

            return new SolidColorBrush((Color)ColorConverter.ConvertFromString(input));
        }
    }
}
