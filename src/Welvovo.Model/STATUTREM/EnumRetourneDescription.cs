/*
 * Reads an attribute of a given type from an enum value's declared field. RecupererDescription
 * uses this to return the DescriptionAttribute text, or null when the member has none.
 */
using System;
using System.ComponentModel;
using System.Linq;

namespace Welvovo.Model.STATUTREM
{
    public static class EnumRetourneDescription
    {
        public static TAttribute GetAttributeDescription<TAttribute>(this Enum value)
          where TAttribute : Attribute
        {
            var type = value.GetType();
            var name = Enum.GetName(type, value);
            return type.GetField(name) // I prefer to get attributes this way
                .GetCustomAttributes(false)
                .OfType<TAttribute>()
                .SingleOrDefault();
        }

        /// <summary>
        /// Situation.StatutSocialChoisi calls this to fill StatutSocialLibelle.
        /// </summary>
        public static string RecupererDescription(this Enum value)
        {
            var attribute = GetAttributeDescription<DescriptionAttribute>(value);
            return attribute == null ? null : attribute.Description;
        }
    }
}
