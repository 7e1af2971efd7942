/*
 * Declares study persistence. It covers reads by id, by client or for everyone, the latest study
 * of a client, saving, and deletion with everything linked. GetEtudes returns an IQueryable, so
 * nothing runs until it is enumerated and callers can add filters first. GetEtudesIncludeChildrens
 * returns a materialised List instead. GetEtudesIncludeChildrens takes an int? client id where the
 * other client lookups take long, so a long id must be cast to reach it.
 */
using System.Collections.Generic;
using Welvovo.Model.Entity;
using System.Linq;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IEtudeRepository : IRepository<Etude>
    {
        /// <summary>
        /// Ouverture du contexte de données
        /// </summary>
        BaseWelvovoContext basewelvovoContext { get; }
        
        /// <summary>
        /// Retourne la liste des études d'un client ou de tous
        /// </summary>
        /// <param name="idClient">ID client si specifié sinon ramène toutes les études de la db</param>
        /// <returns></returns>
        List<Etude> GetEtudesIncludeChildrens(int? idClient);


        /// <summary>
        /// Retourne la liste des études d'un client ou de tous
        /// </summary>
        /// <param name="idClient">ID client si specifié sinon ramène toutes les études de la db</param>
        /// <returns></returns>
        IQueryable<Etude> GetEtudes(long? idClient);
        

        /// <summary>
        /// Inclus l'étude pour la collection des clients
        /// </summary>
        /// <param name="clients"></param>
        void GetEtudesForClients(ref IQueryable<Client> clients);
        
        /// <summary>
        /// Retourne la derniere étude crée pour un client donné
        /// </summary>
        /// <param name="idClient"></param>
        /// <returns></returns>
        Etude GetLastEtudeByIdClient(long idClient);
        
        /// <summary>
        /// Sauvegarde d'une étude
        /// </summary>
        /// <param name="etude"></param>
        void SaveEtude(Etude etude);


        /// <summary>
        /// retourne l'étude en fonction de l'id
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        Etude GetEtudeById(long id);
        
        /// <summary>
        /// retourne la liste des étude d'un client en fonction de son Id
        /// </summary>
        /// <param name="idClient"></param>
        /// <returns></returns>
        List<Etude> GetEtudeByIdClient(long idClient);
        
        
        /// <summary>
        /// Supprime une étude et tout les autres éléments liées
        /// </summary>
        /// <param name="etude"></param>
        void SupprimerEtude(Etude etude);


        /// <summary>
        /// Takes the same long id as GetEtudeById and returns a single Etude; nothing in this
        /// interface separates their behaviour, so compare implementations before swapping one for
        /// the other.
        /// </summary>
        Etude FindEtude(long id);

    }
}
