/*
 * Declares the calls to the user and licence service: creating, reading, updating and deleting
 * users, reading and changing their licences, and mapping tools by acronym or by int id. Every
 * call returns a Task, and several report success only as a bool, so each must be awaited and its
 * result checked.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using TortaTix.Wpf.Model.Authentification;

namespace TortaTix.Wpf.Services.Interfaces
{
    /// <summary>
    /// Interface du service d'authentification
    /// </summary>
    public interface IAuthentificationService
    {
        int NbreRapportMax { get; }
        /// <summary>
        /// Takes any object and a URI string and returns a string, leaving parsing to the caller,
        /// while the typed methods below return objects.
        /// </summary>
        Task<string> ExecuteRequeteAsync(object objectForJson, string uriRequete);
        /// <summary>
        /// Takes contact_id as a string, while the other user calls take int ids.
        /// </summary>
        Task<bool> SupprimerUtilisateur(string contact_id);
        Task<Utilisateur> CreerUtilisateur(Utilisateur utilisateur);
        Task<Utilisateur> ObtenirUtilisateur(int idUtilisateur);
        Task<List<Utilisateur>> ObtenirUtilisateurs(int idClient);
        Task<List<int>> ObtenirLicencesUtilisateur(int idUtilisateur);
        Task<bool> ModifierLicencesUtilisateur(List<LicencesUtilisateur> licencesUitlisateur);
        Task<bool> SupprimerLicencesUtilisateur(int idUtilisateur);
        Task<bool> ModifierUtilisateur(Utilisateur utilisateur);

        /// <summary>
        /// Méthode pour obtenir les licences restantes
        /// </summary>
        /// <returns>Une liste des licences Restantes</returns>
        ///
        Task<Dictionary<int, int>> ObtenirLicencesRestantes(int idClient);

        /// <summary>
        /// Méthode pour obtenir les identifiants des outils par leur acronyme
        /// </summary>
        /// <returns>Un dictionnaire des id par acronyme</returns>
        Task<Dictionary<string, Outil>> ObtenirOutilsParAcronyme();

        /// <summary>
        /// Méthode pour obtenir les acronyme des outils par leur id
        /// </summary>
        /// <returns>Un dictionnaire des acro par id</returns>
        Task<Dictionary<int, Outil>> ObtenirOutilsParId();

    }

}
