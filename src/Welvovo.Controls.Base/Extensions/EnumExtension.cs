/*
 * Gives the Description of an enum value's first Display attribute, or else the value's name. A
 * value with no matching field also gives its name, and an attribute without a Description gives
 * null.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Linq;


namespace Welvovo.Controls.Base.Extensions
{
    public static class EnumExtension
    {
        public static string GetDescription(this Enum enumValue)
        {
            DisplayAttribute[] attributesDisplay = (DisplayAttribute[])enumValue.GetType().GetField(enumValue.ToString())?.GetCustomAttributes(typeof(DisplayAttribute), false);

            return ((attributesDisplay != null && attributesDisplay.Any() ) ? (attributesDisplay.First().Description) : (enumValue.ToString()));
        }
    }
}
