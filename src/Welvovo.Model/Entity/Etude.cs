/*
 * Holds a client's study: its answers, hypotheses, documents, report tables, checked steps and
 * chosen simulation options, along with stored pension point totals and pay settings. Answers are
 * read through GetReponse, which never returns null. The enum MissionId is persisted through the
 * long? Mission property. Properties marked NotMapped hold only display state for lists and tables
 * and are never written to the database.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using Welvovo.FontWelvovo;

namespace Welvovo.Model.Entity
{
    [Serializable]
    public class Etude : CollectionsReponsesEtAnneeCarrieres, IItemForList, ICloneable
    {
        private EContrainteRemuneration? contrainteRemuneration;

        [NotMapped]
        public bool EnableClickableEffect { get; set; } = true;
        
        /// <summary>
        /// Sets the client and the mission and creates only Reponses. On this path Hypothese,
        /// Document and OptionSimulationEtudes stay null, unlike the parameterless constructor.
        /// </summary>
        public Etude(int idClient, EMission mission)
        {
            this.IdClient = idClient;
            this.MissionId = mission;
            Reponses = new ObservableCollection<Reponse>();
        }
        
        public Etude()
        {
            Hypothese = new ObservableCollection<Hypothese>();
            Document = new ObservableCollection<Document>();
            Reponses = new ObservableCollection<Reponse>();
            OptionSimulationEtudes = new List<OptionSimulationEtude>();
        }

        public virtual ObservableCollection<Reponse> Reponses { get; set; }

        /// <summary>
        /// Looks up the answer to codeQuestion. When none exists it returns a new blank Reponse
        /// carrying only that code. Otherwise it returns a new Reponse built from the first match,
        /// so any later duplicates are ignored. The list is scanned twice, once by Any and once by
        /// First.
        /// </summary>
        public override Reponse GetReponse(long codeQuestion)
        {
            if (!Reponses.Any((r) => r.CodeQuestion.Equals(codeQuestion)))
            {
                return new Reponse() {CodeQuestion = codeQuestion};
            }
            else
            {
                return new Reponse(Reponses.First(r => r.CodeQuestion.Equals(codeQuestion)));
            }
        }

        /// <summary>
        /// MemberwiseClone makes a shallow copy. The clone shares the same Reponses, Hypothese and
        /// other collection instances as the original, so changes to their contents show in both.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }

        [EnumDataType(typeof(EMission))]
        [NotMapped]
        public EMission MissionId { get; set; }
        public long Id { get; set; }        
        public string Libelle { get; set; }
        /// <summary>
        /// Persisted form of MissionId. Both directions pass through short: the getter widens the
        /// enum value, and the setter narrows the long. Values outside the short range therefore
        /// wrap, and assigning null sets MissionId to its default value.
        /// </summary>
        public long? Mission 
        {
            get
            {
                return (long) (short) MissionId;
            }
            set
            {
                MissionId = value.HasValue ? (EMission) (short) value.Value : default(EMission);
            }
        }
        public int? IdUtilisateur { get; set; }
        public DateTime DateModification { get; set; }
        public int? IdUtilisateurModification { get; set; }
        public double? TotalPointsArrco { get; set; }
        public double? TotalPointsAutres { get; set; }
        public double? TotalPointsAgircTB { get; set; }
        public double? TotalPointsAgircTC { get; set; }
        public double? TotalPointsAgircArrco { get; set; }
        public double? TotalPointsIrcantec { get; set; }
        public double? TotalPointsBase_PL { get; set; }
        public double? TotalPointsSectionB_PL { get; set; }
        public double? TotalPointsSectionC_PL { get; set; }
        public double? TotalPointsBase_MSA { get; set; }
        public double? TotalPointsComp_MSA { get; set; }
        public bool? EstSimulationComplete { get; set; }
        public bool? EstBrancheMSA { get; set; }
        public int? MontantPass { get; set; }
        /// <summary>
        /// The setter raises the change notification on every assignment, even when the value is
        /// unchanged.
        /// </summary>
        [EnumDataType(typeof(EContrainteRemuneration))]
        public EContrainteRemuneration? ContrainteRemuneration
        {
            get { return contrainteRemuneration; }
            set
            {
                contrainteRemuneration = value;
                NotifyPropertyChanged(nameof(ContrainteRemuneration));
            }
        }
        public string DernierEcransSauvegarder { get; set; }
        public int? RemunerationLibre { get; set; }
        public bool? MontantEnveloppeConnu { get; set; }
        public bool? MontantEnveloppeInconnu { get; set; }

        public virtual Client IdClientNavigation { get; set; }
        public virtual User IdUtilisateurModificationNavigation { get; set; }
        public virtual User IdUtilisateurNavigation { get; set; }
        public virtual ObservableCollection<Hypothese> Hypothese { get; set; }
        public virtual ICollection<Document> Document { get; set; }
        public virtual List<OptionSimulationEtude> OptionSimulationEtudes { get; set; }
        
        public virtual List<TableauRapport> TableauRapports { get; set; }
        public virtual List<StepItemCoche> StepItemCoches { get; set; }
        
        /// <summary>
        /// Not stored, so it stays null until it is set at runtime.
        /// </summary>
        [NotMapped]
        public Hypothese HypotheseEnCours { get; set; }
        
        [NotMapped] 
        public string GroupByProperty { get; set; } 
        
        #region for table
        /// <summary>
        /// The fields in this region are not stored and hold only what is set at runtime.
        /// </summary>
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
        
        [NotMapped]
        public System.Windows.Visibility VisibilityIcone { get; set; }
        
        [NotMapped]
        public FontWelvovoIconEnum FontWelvovoIcon { get; set; }
        
        [NotMapped]
        public object AttachedItem { get; set; }
        #endregion
    }
}
