/*
 * Declares hypothesis storage: reads by study, by a study, name and client triple, by id, and the
 * latest for a client, plus deletion of one hypothesis or all of a study's. GetHypothesesByEtude
 * works on a study query passed by ref, which the implementation may replace.
 */
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IHypotheseRepository:IRepository<Hypothese>
    {
        /// <summary>
        /// Ouverture du contexte de données
        /// </summary>
        BaseWelvovoContext BasewelvovoContext { get; }

        /// <summary>
        /// All three filters are nullable, and the ids are int? here while the other lookups in
        /// this interface use long.
        /// </summary>
        Hypothese GetHypothese(int? idEtude, string Nom, int? idClient);

        /// <summary>
        /// Retourne la liste des hypothèses associées a une étude
        /// </summary>
        /// <param name="idEtude"></param>
        /// <returns></returns>
        List<Hypothese> GetHypothesesByIdEtude(long idEtude);
        
        /// <summary>
        /// Retourne la liste des hypotheses liées à des etudes
        /// </summary>
        /// <param name="etudes"></param>
        void GetHypothesesByEtude(ref IQueryable<Etude> etudes);


        /// <summary>
        /// Retourne la derniere hypothèse créée pour un client donné
        /// </summary>
        /// <param name="idClient"></param>
        /// <returns></returns>
        Hypothese GetLastHypotheseByIdClient(long idClient);

        /// <summary>
        /// Supprime les hypothèses d'une étude
        /// </summary>
        /// <param name="etude"></param>
        void SupprimerHypotheses(Etude etude);

        /// <summary>
        /// Supprime une hypothèse
        /// </summary>
        /// <param name="hypothese"></param>
        void SupprimerHypothese(Hypothese hypothese);

        Hypothese FindHypothese(long id);

        /// <summary>
        /// Takes an int id, whereas FindHypothese takes a long, so a long id must be cast before it
        /// can be passed here, and overflows past int range.
        /// </summary>
        Hypothese FindWithoutTracking(int idHypothese);
    }
}
