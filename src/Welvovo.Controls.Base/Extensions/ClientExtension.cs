/*
 * Builds a display name from a client: the upper-cased last name, a space, then the first name. A
 * null client gives an empty string, and a null last name leaves a leading space.
 */
using Welvovo.Model.Entity;
using System;

namespace Welvovo.Controls.Base.Extensions
{
    public static class ClientExtension
    {
        /// <summary>
        /// Nom et prénom du client pour affichage
        /// </summary>
        public static string GetNomPrenomFromClientProperty(this Client client)
        {
            if (client == null)
                return String.Empty;

            return client.Nom?.ToUpper() + " " + client?.Prenom;
        }
    }
}
