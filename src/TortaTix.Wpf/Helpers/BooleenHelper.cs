/*
 * Turns a yes/no value written in any of several spellings into "Oui" or "Non".
 */
using System;

namespace TortaTix.Wpf.Helpers
{
    public static class BooleenHelper
    {
        /// <summary>
        /// "0" and "1" must match exactly, while "true"/"false" and "oui"/"non" match in any case,
        /// so "TRUE" gives "Oui". Anything else, such as "yes" or " 1", gives "Non", and null
        /// throws at ToLower.
        /// </summary>
        public static string GetBooleenOuiNon(string value)
        {
            switch (value)
            {
                case "0":
                    return "Non";


                case "1":
                    return "Oui";

                default:
                    switch (value.ToLower())
                    {
                        case "false":
                            return "Non";


                        case "true":
                            return "Oui";

                        default:
                            switch (value.ToLower())
                            {
                                case "non":
                                    return "Non";


                                case "oui":
                                    return "Oui";

                                default:
                                    return "Non";
                            }
                    }
            }
        }
    }
}
