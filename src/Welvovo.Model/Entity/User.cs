/*
 * An application user, both a stored entity and a row of the history list. Mapped fields hold
 * identity, login fields, logo, cover image, theme choice and last login, along with the role and
 * collections for the user's clients, studies, hypotheses, results, document items, ratings,
 * display choices and software. The NotMapped block implements IItemForList, so those fields are
 * filled for display only and never persisted.
 */
using Welvovo.FontWelvovo;
using Welvovo.Model.CustomListView;
using Welvovo.Model.DocumentModels;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Net.Mail;
using System.Windows;

namespace Welvovo.Model.Entity
{
    public class User : IItemForList
    {
        public enum ERole
        {
            SuperAdmin,
            Admin,
            User,
            AdminCodeClient,
            COMMERCIAL = 4,
            CONCEPTEUR = 5,
            MAINTENANCE = 6,
            NonDefini = 7,
            OEM = 8,
            Visiteur = 9,
        }

        /// <summary>
        /// Starts every navigation collection empty so a new user can take entries at once;
        /// Logiciel gets its empty list from its own initializer instead.
        /// </summary>
        public User()
        {
            Client = new HashSet<Client>();
            EtudeIdUtilisateurModificationNavigation = new HashSet<Etude>();
            EtudeIdUtilisateurNavigation = new HashSet<Etude>();
            Hypothese = new HashSet<Hypothese>();
            ResultatHypothese = new HashSet<ResultatHypothese>();
            ItemsUser = new HashSet<Welvovo.Model.DocumentModels.ItemsUser>();
            Notation = new HashSet<Notation>();
            ChoixAffichageUser = new HashSet<ChoixAffichageUser>();
        }

        public int Id { get; set; }
        public string IdRaldavia { get; set; }
        public string Civilite { get; set; }
        public string Nom { get; set; }
        public string Prenom { get; set; }
        public string Mail { get; set; }
        public string Login { get; set; }
        public string Mdp { get; set; }
        public string Logo { get; set; }
        public string MdpMemorise { get; set; }
        public string PathImageDeGarde { get; set; } 
        public bool IsDarkMode { get; set; }
        public DateTime? DateDerniereConnexion { get; set; }

        #region LES CLES ETRANGERES
        /// <summary>
        /// Les items stockés pour cet utilisateur.
        /// </summary>
        public virtual ICollection<Welvovo.Model.DocumentModels.ItemsUser> ItemsUser { get; set; }
        public virtual ICollection<Client> Client { get; set; }
        public virtual ICollection<Etude> EtudeIdUtilisateurModificationNavigation { get; set; }
        public virtual ICollection<Etude> EtudeIdUtilisateurNavigation { get; set; }
        public virtual ICollection<Hypothese> Hypothese { get; set; }
        public virtual ICollection<ResultatHypothese> ResultatHypothese { get; set; }
        public virtual ICollection<Notation> Notation { get; set; }
        public virtual ICollection<ChoixAffichageUser> ChoixAffichageUser { get; set; }
        public virtual ICollection<Logiciel> Logiciel { get; set; } = new List<Logiciel>();
        #endregion

        /// <summary>
        /// Members are numbered in declaration order, from 0 for SuperAdmin to 3 for
        /// AdminCodeClient; inserting one in between renumbers those that follow.
        /// </summary>
        public ERole Role { get; set; }

        /// <summary>
        /// Not stored, and null until something assigns it.
        /// </summary>
        [NotMapped]
        public List<string> NomsContrats { get; set; }

        #region LES METHODES POUR L'INTERFACES IItemForList (Affichage HistoriqueControl)
        [NotMapped]
        public string BigTitre { get; set; }
        [NotMapped]
        public string SousTitre1 { get; set; }
        [NotMapped]
        public string SousTitre2 { get; set; }
        [NotMapped]
        public string ToolTipSousTitre2 { get; set; }
        [NotMapped]
        public string ToolTipIcone { get; set; }
        /// <summary>
        /// Visibility is the WPF type, which ties this model class to PresentationCore.
        /// </summary>
        [NotMapped]
        public Visibility VisibilityIcone { get; set; }
        [NotMapped]
        public string GroupByProperty { get; set; }
        [NotMapped]
        public FontWelvovoIconEnum FontWelvovoIcon { get; set; }
        [NotMapped]
        public object AttachedItem { get; set; }
        /// <summary>
        /// The only display field that starts at a non-default value, true, so the clickable effect
        /// is on unless it is turned off.
        /// </summary>
        [NotMapped]
        public bool EnableClickableEffect { get; set; } = true;
        #endregion
    }
}
