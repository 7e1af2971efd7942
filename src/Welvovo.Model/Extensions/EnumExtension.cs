/*
 * Translates enum values to and from the texts stored in the DisplayAttribute declared here: a
 * description, a RIS label and an alternative RIS label. Lookups go through reflection over the
 * enum's fields.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Reflection;

namespace Welvovo.Model.Extensions
{
    public static class EnumExtension
    {
        /// <summary>
        /// Returns null when the member has no DisplayAttribute. EnumHelper's methods fall back to
        /// the member name instead.
        /// </summary>
        public static string GetDescription(this Enum enumValue)
        {
	        var member = enumValue.GetType()
				.GetMember(enumValue.ToString())
				.FirstOrDefault();
            return member?.GetCustomAttribute<DisplayAttribute>()?.Description;
        }
        
    }

    /// <summary>
    /// Lookups here match only this attribute type, not the DataAnnotations attribute of the same
    /// name.
    /// </summary>
    public class DisplayAttribute : Attribute
    {
        public string Description { get; set; }
        public string LibelleRIS{ get; set; }

        public string LibelleRISAlt { get; set; } // Le libelle RIS n'est pas toujours utilisé la on stock sa variante alternative
    }

    public static class EnumHelper
    {
        public static string GetDescriptionFromEnumValue(Enum value)
        {
            var attribute = value.GetType()
                    .GetRuntimeField(value.ToString())
                .GetCustomAttributes(typeof(DisplayAttribute), false)
                .SingleOrDefault() as DisplayAttribute;
            return attribute != null ? attribute.Description : value.ToString();
        }


        /// <summary>
        /// With an attribute present, this returns LibelleRIS even if it is null; the member name
        /// is used only when there is no attribute.
        /// </summary>
        public static string GetLibelleRISFromEnumValue(Enum value)
        {
            var attribute = value.GetType()
                .GetRuntimeField(value.ToString())
                .GetCustomAttributes(typeof(DisplayAttribute), false)
                .SingleOrDefault() as DisplayAttribute;
            return attribute != null ? attribute.LibelleRIS : value.ToString();
        }

        /// <summary>
        /// Throws InvalidOperationException for non-enum T. Attributed members match on Description
        /// only, and others match on their name. With no match it returns default(T), the zero
        /// value, which cannot be told apart from a real zero member.
        /// </summary>
        public static T GetValueFromDescription<T>(string description)
        {
            var type = typeof(T);
            if (!type.IsEnum)
            {
	            throw new InvalidOperationException();
            }
            foreach (var field in type.GetFields())
            {
                if (Attribute.GetCustomAttribute(field, typeof(DisplayAttribute)) is DisplayAttribute attribute)
                {
	                if (attribute.Description == description)
		                return (T) field.GetValue(null);
                }
                else
                {
	                if (field.Name == description)
		                return (T) field.GetValue(null);
                }
            }
            return default(T);
        }

        public static T GetValueFromLibelleRIS<T>(string libelleRIS)
        {
            var type = typeof(T);
            if (!type.IsEnum)
            {
	            throw new InvalidOperationException();
            }
            foreach (var field in type.GetFields())
            {
                // For each member in declaration order, LibelleRIS is tried before LibelleRISAlt,
                // and the first hit wins. A null argument matches the first attributed member
                // whose LibelleRIS or LibelleRISAlt is null.
                if (Attribute.GetCustomAttribute(field, typeof(DisplayAttribute)) is DisplayAttribute attribute)
                {
	                if (attribute.LibelleRIS == libelleRIS)
		                return (T) field.GetValue(null);
	                else if(attribute.LibelleRISAlt == libelleRIS) 
		                return (T) field.GetValue(null); //Si la valeur du libellé de RIS correspond pas à une valeur d'un enum alors on check la version Alt
                }
                else
                {
	                if (field.Name == libelleRIS)
		                return (T) field.GetValue(null);
                }
            }
            return default(T);
        }
    }
}
