using System;
using System.ComponentModel;

namespace Meteonorm7.Helpers.Misc
{
    public static class Attributes
    {
        /// <summary>
        /// gets the description of the enum
        /// </summary>
        /// <param name="value">enum</param>
        /// <returns>description</returns>
        /// example: enumValue.Description(); |  ATTENTION: if there is no Description-Attribute, the enum-name is returned
        public static string Description(this Enum value)
        {
            var field = value.GetType().GetField(value.ToString());
            if (field == null)
            {
                return value.ToString();
            }

            DescriptionAttribute[] attributes = (DescriptionAttribute[])field.GetCustomAttributes(typeof(DescriptionAttribute), false);
            if (attributes.Length == 0)
            {
                return value.ToString();
            }
            return attributes[0].Description;
        }
    }
}
