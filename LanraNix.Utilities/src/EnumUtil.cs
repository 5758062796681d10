using System;
using System.ComponentModel;

namespace LanraNix.Utilities
{
    public static class EnumUtil
    {
        /// <summary>
        /// The text of the member's Description attribute, or the member's name when it has none
        /// (or the number, for a value that names no member).
        /// </summary>
        public static string GetEnumDescription(Enum value)
        {
            var field = value.GetType().GetField(value.ToString());
            if (field == null)
                return value.ToString();
            var attributes = (DescriptionAttribute[])field.GetCustomAttributes(typeof(DescriptionAttribute), false);
            return attributes.Length > 0 ? attributes[0].Description : value.ToString();
        }
    }
}
