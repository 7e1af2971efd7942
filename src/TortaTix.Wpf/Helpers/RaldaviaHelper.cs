/*
 * Maps a product id to a software entry.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Helpers
{
    public static class RaldaviaHelper
    {
        /// <summary>
        /// Always returns a new Logiciel; an id that matches no case comes back with Nom left at
        /// its default.
        /// </summary>
        public static Logiciel ConvertLineOpportunityToLogiciel(string productId)
        {
            Logiciel myLogiciel = new Logiciel();

            switch (productId)
            {
                case "":
                    myLogiciel.Nom = "";
                    break;

                    
            }

            return myLogiciel;

        }
    }
}
