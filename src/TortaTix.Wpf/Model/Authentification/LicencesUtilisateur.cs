/*
 * Links a user to an Outil, with creation and connection dates and an Annulation flag.
 */
using System;

namespace TortaTix.Wpf.Model.Authentification
{
    public class LicencesUtilisateur
    {
        public int IdUtilisateur { get; set; }

        public int IdOutil { get; set; }

        public DateTime DateCreation { get; set; }

        public DateTime DateConnexion { get; set; }

        public bool Annulation { get; set; }
    }
}
