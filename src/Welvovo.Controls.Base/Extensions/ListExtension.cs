/*
 * Produces a French count label for a list of hypotheses or studies, choosing the wording from the
 * element type the list was created with.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;
using Welvovo.Controls.Base.Extensions;

namespace Welvovo.Controls.Base.Extensions
{
    public static class ListExtension
    {

        public static String GetCountLabel(this IEnumerable<Object> list)
        {
            // Matches only when the runtime type's array element type or first generic argument is exactly
            // Hypothese or Etude; null or other lists give an empty string.
            if (list!=null && GetListElementType(list) == typeof(Hypothese))
                return GetCountHypothesesString(list);
            
            if (list != null && GetListElementType(list) == typeof(Etude))
                return GetCountEtudeString(list);

            return string.Empty;
        }


        private static Type GetListElementType(IEnumerable<Object> list)
        {
            var type = list.GetType();
            return type.IsArray ? type.GetElementType() : type.GenericTypeArguments.FirstOrDefault();
        }

        private static string GetCountHypothesesString(IEnumerable<Object> hypotheses)
        {
            var strHypotheses = "hypothese";
            // Zero and one stay singular: 0 items give "0 hypothese" and 3 give "3 hypotheses".
            if (hypotheses.Any() && hypotheses.Count() > 1)
            {
                strHypotheses += "s";
            }
            return hypotheses.Count().ToString() + " " + strHypotheses;
        }

        private static string GetCountEtudeString(IEnumerable<Object> etudes)
        {
            var strEtude = "Etude";
            if (etudes.Any() && etudes.Count() > 1)
            {
                strEtude += "s";
            }
            return etudes.Count().ToString() + " " + strEtude;
        }

    }
}
