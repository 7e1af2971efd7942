/*
 * Pure data holder with no behaviour, filled in and read by other code.
 */
using System;

namespace TelviVelRaldavia.Model
{
    /// <summary>
    /// Le compte d'un client tel que le CRM le décrit, avec son nombre de licences par logiciel
    /// </summary>
    public class Client
    {
        public string CodeClient { get; set; }
        /// <summary>
        /// Both flags default to false until set.
        /// </summary>
        public bool Exist { get; set; }
        public bool Actif { get; set; }
        public string Nom { get; set; }
        /// <summary>
        /// Not nullable, so an unset expiration date reads as DateTime.MinValue rather than null.
        /// </summary>
        public DateTime DateExpirationLicence { get; set; }
        public string Id { get; set; }
        public string Mdp { get; set; }
        public string NumeroLicenceActuelle { get; set; }
        /// <summary>
        /// Stays null until assigned; readers should not assume an empty array.
        /// </summary>
        public ContactRecord[] Contacts { get; set; }
        public string TypeClient { get; set; }
        public int NombreUtilisateurs { get; set; }
        public int ValiditeMAJ { get; set; }
        public int DureeRappel { get; set; }

        /// <summary>
        /// Each of the counters from here down defaults to 0 when not set.
        /// </summary>
        public int AlertesActu { get; set; }
        public int AnnuairePrevissima { get; set; }
        public int AuditPrevoyance { get; set; }
        public int BonusDirigeant { get; set; }
        public int EpargneRetraiteEntreprise { get; set; }
        public int GPS { get; set; }
        public int KitsAnimationConference { get; set; }
        public int LeClub { get; set; }
        public int MethodesCoAuditPrevoyance { get; set; }
        public int MethodesCoBonus { get; set; }
        public int MethodesCoEpargneRetraiteEntreprise { get; set; }
        public int MethodesCoRetraiteExpress { get; set; }
        public int MethodesCoStatutSocialConjoint { get; set; }
        public int MethodesCoStatutSocialDirigeant { get; set; }
        public int MethodesCoStrategieRemuneration { get; set; }
        public int MethodesCoStrategieRetraite { get; set; }
        public int OptimiseurMadelin { get; set; }
        public int ZoomCarriere { get; set; }
        public int StatutRem { get; set; }
        public int Pac { get; set; }
        public int PacPerformance2015 { get; set; }
        public int RetraiteExpress { get; set; }
        public int StatutSocialConjoint { get; set; }
        public int StatutSocialDirigeant { get; set; }
        public int StrategieRemuneration { get; set; }
        public int StrategieRetraite { get; set; }
        public int Logiciel11 { get; set; }
        public int Logiciel16 { get; set; }
        public int Logiciel17 { get; set; }
        public int Logiciel18 { get; set; }
        public int Logiciel29 { get; set; }
        public int Logiciel30 { get; set; }
    }
}
