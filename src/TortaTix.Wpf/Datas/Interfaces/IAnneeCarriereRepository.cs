/*
 * Declares storage of career years tied to a study or to one of its hypotheses. It can save a
 * whole observable collection, read years by study with or without a hypothesis inside a year
 * range, attach them to a study query, and delete them by study or by hypothesis. Queries passed
 * by ref may be replaced by the implementation, so callers must keep using the variable they
 * passed rather than an earlier copy.
 */
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;
using System;
using System.Collections.ObjectModel;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IAnneeCarriereRepository : IRepository<AnneeCarriere>
    {
        /// <summary>
        /// Ouverture du contexte de données
        /// </summary>
        BaseWelvovoContext basewelvovoContext { get; }
        
        /// <summary>
        /// Sauvegarde une collection d'année carrière
        /// </summary>
        /// <param name="anneeCarrieres"></param>
        void SaveAnneeCarriere(ObservableCollection<AnneeCarriere> anneeCarrieres);
        
        /// <summary>
        /// Retourne la liste des annees carrieres en fonction d'une étude
        /// </summary>
        /// <param name="etude"></param>
        /// <returns></returns>
        List<AnneeCarriere> GetAnneeCarrieres(Etude etude, long idHypothese, int anneeMin, int anneeMax);
        
        /// <summary>
        /// Retourne la liste des annees carrieres en fonction d'une étude sans hypothèse
        /// </summary>
        /// <param name="etude"></param>
        /// <returns></returns>
        List<AnneeCarriere> GetAnneeCarrieresWithoutHypothese(Etude etude, int anneeMin, int anneeMax);
        
        /// <summary>
        /// Récupére les années carrieres associées à etude ou hypothèse.
        /// </summary>
        /// <param name="etudes">Etudes pour lesquelles remplir les années carrières</param>
        /// <param name="typeCarriere">indique si c'est une carrière hypothèse ou non</param>
        /// <param name="idHypothese">id de l'hypothèse</param>
        void GetAnneeCarrieresByEtudeOrHypothese(ref IQueryable<Etude> etudes, ETypeCarriere typeCarriere, long? idHypothese);
        
        /// <summary>
        /// Supprime les années carrières d'une etude
        /// </summary>
        void SupprimerAnneeCarriereByEtude(Etude etude);
        
        /// <summary>
        /// Supprime les années carrières d'une hypothèse
        /// </summary>
        /// <param name="hypothese"></param>
        void SupprimerAnneeCarriereByHypothese(Hypothese hypothese);

        /// <summary>
        /// The filter is a compiled Func rather than an expression tree, so no implementation can
        /// translate it into a database query. It defaults to null when omitted.
        /// </summary>
        List<AnneeCarriere> FindAnneeCarrieres(Func<AnneeCarriere, bool> filter = null);
    }
}
