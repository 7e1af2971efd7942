/*
 * Stores a client's civil details together with the related addresses, career years, studies,
 * hypotheses, relations, answers and documents, and also carries values shown in a list view.
 * NotMapped keeps a property out of the database, CsvHelper's Ignore keeps it out of CSV rows, and
 * JsonIgnore keeps the modifying user out of JSON. IsSameEtatCivil compares the civil fields and
 * the first address against a saved state. Clone gives a copy whose addresses can be edited
 * without touching the original.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using System.Windows;
using Welvovo.FontWelvovo;
using CsvHelper.Configuration.Attributes;
using Newtonsoft.Json;

namespace Welvovo.Model.Entity
{
    public class Client : IItemForList, System.ICloneable
    {
        #region Public Constructors

        public Client()
        {
            // Every collection starts empty, so a new client can be filled and saved without null
            // checks.
            AdresseClient = new HashSet<AdresseClient>();
            AnneeCarriere = new HashSet<AnneeCarriere>();
            Etude = new HashSet<Etude>();
            Hypothese = new HashSet<Hypothese>();
            RelationClient = new HashSet<RelationClient>();
            Reponse = new HashSet<Reponse>();
            // Documents use an ObservableCollection, unlike the HashSets above, so additions and
            // removals raise collection-change notifications.
            Document = new ObservableCollection<Document>();

            //Valeur par défaut
            Titre = ETitre.Mr;

            // A new client starts with no children and a single marital status, so these nullable
            // fields are set until the user changes them.
            HasEnfants = false;
            SituationMatrimoniale = ESituationMatrimoniale.Seul;
        }
        #endregion Public Constructors

        #region Public Properties

        public int Id { get; set; }
        public string Nom { get; set; }
        public string Prenom { get; set; }
        public DateTime? DateDeNaissance { get; set; }

        [NotMapped]
        [Ignore]
        public int DateDepartLegaleEnMois { get; set; } = 0;

        public ETitre? Titre { get; set; }

        public EGenre? Genre { get; set; }

        public string Telephone { get; set; }
        public string Mail { get; set; }
        public string RaisonSociale { get; set;}

        public bool? HasEnfants { get; set;}

        public int? NombreEnfant { get; set; }

        /// <summary>
        /// These values, like the display fields below, exist only in memory and never appear in
        /// CSV rows.
        /// </summary>
        [NotMapped]
        [Ignore]
        public bool EnableClickableEffect { get; set; } = true;

        [NotMapped]
        [Ignore]
        public int? NombreTrimestresTxPlein { get; set; }

        [NotMapped]
        [Ignore]
        public int? NombreTrimestresAcquis { get; set; }

        public ESituationMatrimoniale? SituationMatrimoniale { get; set; }
        public DateTime? DateDeNaissanceConjoint { get; set; }

        [Ignore]
        [JsonIgnore]
        public int? IdUtilisateurModification { get; set; }

        /// <summary>
        /// Stored in the database and serialized to JSON, but left out of CSV.
        /// </summary>
        [Ignore]
        public DateTime? DateModification { get; set; }

        public string Commentaire { get; set; }

        [Ignore]
        [JsonIgnore]
        public virtual User IdUtilisateurModificationNavigation { get; set; }


        /// <summary>
        /// Returns null when there are no addresses; which address counts as first depends on the
        /// collection's enumeration order.
        /// </summary>
        [JsonIgnore]
        [NotMapped]
        public AdresseClient FirstAdresseClient => AdresseClient.FirstOrDefault();

        public virtual ICollection<AdresseClient> AdresseClient { get; set; }

        public virtual ICollection<AnneeCarriere> AnneeCarriere { get; set; }
        public virtual ICollection<Etude> Etude { get; set; }
        public virtual ICollection<Hypothese> Hypothese { get; set; }
        public virtual ICollection<RelationClient> RelationClient { get; set; }
        public virtual ICollection<Reponse> Reponse { get; set; }
        public virtual ICollection<Document> Document { get; set; }

        [NotMapped]
        [Ignore]
        public string BigTitre { get; set; }

        [NotMapped]
        [Ignore]
        public string SousTitre1 { get; set; }

        [NotMapped]
        [Ignore]
        public string SousTitre2 { get; set; }

        [NotMapped]
        [Ignore]
        public string ToolTipSousTitre2 { get; set; }

        [NotMapped]
        [Ignore]
        public string ToolTipIcone { get; set; }

        [NotMapped]
        [Ignore]
        public Visibility VisibilityIcone { get; set; }

        [NotMapped]
        [Ignore]
        public string GroupByProperty { get; set; }

        [NotMapped]
        [Ignore]
        public FontWelvovoIconEnum FontWelvovoIcon { get; set; }

        [NotMapped]
        [Ignore]
        public object AttachedItem { get; set; }

        [NotMapped]
        [Ignore]
        public int? TxAnomaliesRis { get; set; }


        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Returns true when this client's civil fields equal those of the client passed in and
        /// that client's first address matches an old address. Only the passed client's address is
        /// checked, against adresseClientsOld; this instance's own addresses are not read. Example:
        /// the same names and dates but a changed Champ1 on the new address gives false.
        /// </summary>
        public bool IsSameEtatCivil(Client client, List<AdresseClient> adresseClientsOld)
        {
            bool estMemeEtatCivil =
                Commentaire == client.Commentaire
                && DateDeNaissance == client.DateDeNaissance
                && Genre == client.Genre
                && HasEnfants == client.HasEnfants
                && Mail == client.Mail
                && Nom == client.Nom
                && Prenom == client.Prenom
                && NombreEnfant == client.NombreEnfant
                && RaisonSociale == client.RaisonSociale
                && SituationMatrimoniale == client.SituationMatrimoniale
                && Telephone == client.Telephone
                && Titre == client.Titre
                && DateDeNaissanceConjoint == client.DateDeNaissanceConjoint;

            // Any difference in a civil field ends the check before the addresses are looked at.
            if (!estMemeEtatCivil)
                return false;

            var adresseClient = client.FirstAdresseClient;
            // A passed client with no address skips the address check, so only the civil fields
            // decide.
            if (adresseClient != null)
            {
                // When the passed client has an address but the old list is empty, the result is
                // false.
                if (adresseClientsOld != null && adresseClientsOld.Any() == false)
                    return false;


                if (adresseClientsOld != null)
                {
                    // Matches on the city INSEE code; if no old address has that code, objOld is
                    // null and every field below is compared with null.
                    var objOld = adresseClientsOld.FirstOrDefault(obj => obj.CodeInseeVille == adresseClient.CodeInseeVille);

                    // Only Champ1, TypeAdresse and the city's INSEE code are compared; a different
                    // NomVille or Id does not count as a change.
                    if (!(adresseClient.Champ1 == objOld?.Champ1 && adresseClient.TypeAdresse == objOld?.TypeAdresse && adresseClient.Ville?.ViCodeinsee == objOld?.Ville?.ViCodeinsee))
                        return false;
                }
            }

            return true;
        }


        /// <summary>
        /// MemberwiseClone copies every field, then the copy gets its own address set made of new
        /// AdresseClient objects. All the other collections, such as AnneeCarriere and Document,
        /// and the navigation references stay shared with the original.
        /// </summary>
        public object Clone()
        {
            var client = (Client)MemberwiseClone();

            // Replacing the set stops the copy from adding to or removing from the original
            // client's addresses.
            client.AdresseClient = new HashSet<AdresseClient>();
            foreach (var adresseClient in AdresseClient.ToList())
            {
                // Each copy keeps the same Id and ClientId and shares the same Ville object; only
                // the AdresseClient instance is new.
                var adresseClientCloned = new AdresseClient
                {
                    Id = adresseClient.Id,
                    TypeAdresse = adresseClient.TypeAdresse,
                    ClientId = adresseClient.ClientId,
                    NomVille = adresseClient.NomVille,
                    CodeInseeVille = adresseClient.CodeInseeVille,
                    Champ1 = adresseClient.Champ1,
                    Ville = adresseClient.Ville,
                };

                client.AdresseClient.Add(adresseClientCloned);
            }

            return client;
        }

        #endregion  Public Methods

    }
}
