/*
 * Three WPF validation rules for client entry fields. A name passes only when the value is
 * non-null and its text is non-empty, while the marital status and the title only need a non-null
 * selection. Each rule returns either a valid result with no error content or an invalid result
 * carrying the French message shown to the user.
 */
using System.Globalization;
using System.Windows.Controls;

namespace TortaTix.Wpf.DataValidation
{
    public class NomClientValidationRule : ValidationRule 
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // Text made only of spaces still passes, because only a null value or empty ToString
            // text is rejected.
            if (value != null && (!string.IsNullOrEmpty(value.ToString())))
            {
                return new ValidationResult(true, null);
            }


            return new ValidationResult(false, "Veuillez saisir un nom.");
        }
    }

    public class SituationMatrimonialeValidationRule : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (value == null)
            {
                return new ValidationResult(false, "Veuillez sélectionner la situation matrimoniale.");
            }

            return new ValidationResult(true, null);
        }
    }

    public class TitreValidationRule : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (value == null)
            {
                return new ValidationResult(false, "Veuillez sélectionner le titre du client.");
            }

            return new ValidationResult(true, null);
        }
    }
}
