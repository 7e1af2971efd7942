/*
 * Search box filter that keeps a client when the typed text is a case-insensitive, current-culture
 * prefix of its last name, first name or company name.
 */
using Welvovo.Model.Entity;
using System;

namespace TortaTix.Wpf.Helpers
{
    public static class TextBoxSearchHelper
    {
        public static bool FilterFunc(string text, object item)
        {
            if (item == null)
                return false;

            // Example: "du" matches a Nom of "Dupont"; empty text matches any client with at least
            // one of these fields not null.
            if ((item as Client).Nom != null && (item as Client).Nom.StartsWith(text, StringComparison.CurrentCultureIgnoreCase))
                return true;

            if ((item as Client).Prenom != null && (item as Client).Prenom.StartsWith(text, StringComparison.CurrentCultureIgnoreCase))
                return true;

            if ((item as Client).RaisonSociale != null && (item as Client).RaisonSociale.StartsWith(text, StringComparison.CurrentCultureIgnoreCase))
                return true;

            return false;
        }
    }
}
