/*
 * Holds one hypothesis of a study and the choices made for it: social status, legal form, tax
 * regime, co-management and share percentage. Most setters raise PropertyChanged so bound views
 * refresh. Choosing a social status also fills its display label from the enum's description. It
 * adds no validation rules of its own.
 */
using System.Collections.Generic;
using Welvovo.Model.Entity;
using static Welvovo.Model.Entity.ResultatStatutRem;


namespace Welvovo.Model.STATUTREM
{
    public class Situation : DomainObject
    {
        public const int IdListeFormeJuridique = 3;
        public const int IdListeRegimeFiscal = 40;
        
        public int Id { get; set; }

        /// <summary>
        /// Starts as a new Hypothese, so it is never null on a fresh instance;
        /// ConvertiEtudeEnEtudeSREM replaces it.
        /// </summary>
        public Hypothese HypotheseEnCours { get; set; } = new Hypothese();
        
        public string StatutSocialLibelle { get; set; }

        private StatutSocial statutSocialChoisi;
        
        public StatutSocial StatutSocialChoisi {
            get { return statutSocialChoisi; }
            // StatutSocialLibelle is recomputed through RecupererDescription and becomes null when
            // the member has no DescriptionAttribute. Its own setter raises nothing, hence the
            // explicit notification.
            set
            {
                statutSocialChoisi = value;
                StatutSocialLibelle = statutSocialChoisi.RecupererDescription();
                NotifyPropertyChanged(nameof(StatutSocialLibelle));
                NotifyPropertyChanged(nameof(StatutSocialChoisi));
            }
        }

        private FormeJuridique formeJuridiqueChoisie;

        public FormeJuridique FormeJuridiqueChoisie {
            get { return formeJuridiqueChoisie; }
            set {
                // A null value is ignored and the previous choice is kept.
                if (value != null)
                {
                    formeJuridiqueChoisie = value; 
                    NotifyPropertyChanged(nameof(FormeJuridiqueChoisie));
                }
            }
        }
        
        private TypeReponseListes formeJuridiqueTypeReponseList;
        
        public TypeReponseListes FormeJuridiqueTypeReponseList
        {
            get { return formeJuridiqueTypeReponseList; }
            set {
                formeJuridiqueTypeReponseList = value;
                NotifyPropertyChanged("FormeJuridiqueTypeReponseList"); }
        }
        
        
        private TypeReponseListes regimeFiscalChoisi;
        public TypeReponseListes RegimeFiscalChoisi {
            get { return regimeFiscalChoisi; }
            set {
                regimeFiscalChoisi = value;
                NotifyPropertyChanged(nameof(RegimeFiscalChoisi));
            }
        }
        
        private FormeJuridiqueTypeReponsesList formeJuridiqueEtRegimeFiscal;
        public FormeJuridiqueTypeReponsesList FormeJuridiqueEtRegimeFiscal {
            get { return formeJuridiqueEtRegimeFiscal; }
            set
            {
                formeJuridiqueEtRegimeFiscal = value;
                NotifyPropertyChanged("FormeJuridiqueEtRegimeFiscal");
            }
        }

        private string formeJuridiqueEtFiscalText;
        public string FormeJuridiqueEtFiscalText {
            get { return formeJuridiqueEtFiscalText; }
            set
            {
                formeJuridiqueEtFiscalText = value;
                NotifyPropertyChanged(nameof(FormeJuridiqueEtFiscalText));
            }
        }

        /// <summary>
        /// A private property serves as the backing store; being non-public, it gets no error list
        /// from DomainObject.
        /// </summary>
        bool estCoGerance { get; set; }
        public bool EstCoGerance
        {
            get => estCoGerance;
            set
            {
                estCoGerance = value;
                NotifyPropertyChanged(nameof(EstCoGerance));
            }
        }
        
        string poucentagePartsDetenues { get; set; }
        public string PoucentagePartsDetenues
        {
            get => poucentagePartsDetenues;
            set
            {
                poucentagePartsDetenues = value;
                NotifyPropertyChanged(nameof(PoucentagePartsDetenues));
            }
        }
        
        /// <summary>
        /// Plain property with no notification, so views bound to RegimeAffiliationTNSLibelle are
        /// not told when it changes.
        /// </summary>
        public TypeReponseListes RegimeAffiliationTNS { get; set; }
        public string RegimeAffiliationTNSLibelle
        {
            // Requires RegimeAffiliationTNS to be set; reading this while it is null throws
            // NullReferenceException.
            get { return RegimeAffiliationTNS.Libelle; }
        }

        public override List<string> GetPropertyErrors(string propertyName)
        {
            return new List<string>();
        }
    }
}
