/*
 * Holds one hypothesis of a study: its own answers, its date window, its results and the optimum
 * pay points linked to it. GetReponse never returns null. The start date setter keeps the start on
 * the first of a month and never before the earlier of the two departure dates, so those dates
 * should be set before the start date.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel.DataAnnotations;
using static Welvovo.Model.Entity.ResultatStatutRem;
using System.Linq;

namespace Welvovo.Model.Entity
{
    public class Hypothese  : CollectionsReponsesEtAnneeCarrieres
    {
        public Hypothese()
        {
            ResultatHypothese = new List<ResultatHypothese>();
            Reponses = new ObservableCollection<ReponseHypothese>();
        }
        
        /// <summary>
        /// Same lookup as on the study, but over ReponseHypothese items. When no answer matches it
        /// returns a blank ReponseHypothese with only the code; otherwise it returns one built from
        /// the first match.
        /// </summary>
        public override Reponse GetReponse(long codeQuestion)
        {
            if (!Reponses.Any((r) => r.CodeQuestion.Equals(codeQuestion)))
            {
                return new ReponseHypothese() { CodeQuestion = codeQuestion };
            }
            else
            {
                return new ReponseHypothese(Reponses.First(r => r.CodeQuestion.Equals(codeQuestion)));
            }
        }

        [Key]
        public long Id { get; set; }
        public long IdEtude { get; set; }
        public string Nom { get; set; }
        
        private DateTime _DateDebutHypothese;
        /// <summary>
        /// The equality check compares the raw incoming value, before any adjustment. dateFin is
        /// the earlier of DateDepartRetraiteLegale and DateDepartAnticipeMinimale, and a value
        /// before it is replaced by dateFin. Any day other than the first is then moved back to the
        /// first of its month. Example: if the earlier departure is the 10th of March and the value
        /// is earlier, it becomes the 10th and is stored as the 1st of March. When both departure
        /// dates are unset they equal DateTime.MinValue, so every value passes unclamped.
        /// </summary>
        public DateTime DateDebutHypothese
        {
            get { return _DateDebutHypothese; }
            set
            {
                if (value != _DateDebutHypothese)
                {
                    //set date début coherence
                    DateTime dateFin = this.DateDepartRetraiteLegale > this.DateDepartAnticipeMinimale ? this.DateDepartAnticipeMinimale : this.DateDepartRetraiteLegale;
                    if(value >= dateFin)
                    {
                        _DateDebutHypothese = value;
                    }
                    else
                    {
                        value = dateFin;
                    }
                    if (value.Day != 1)
                    {
                        value = new DateTime(value.Year, value.Month, 1);
                    }
                    _DateDebutHypothese = value;
                    NotifyPropertyChanged(nameof(DateDebutHypothese));
                }
            }
        }
        public DateTime DateFinHypothese { get; set; }
        private DateTime _TauxPlein;
        /// <summary>
        /// TauxPlein and the two departure date setters raise a change notification only when the
        /// value actually changes.
        /// </summary>
        public DateTime TauxPlein { get => _TauxPlein; 
            set
            {
                if(value != _TauxPlein)
                {
                    _TauxPlein = value;
                    NotifyPropertyChanged(nameof(TauxPlein));
                }
            }
        }

        private DateTime _DateDepartAnticipeMinimale;
        public DateTime DateDepartAnticipeMinimale
        {
            get { return _DateDepartAnticipeMinimale; }
            set
            {
                if (value != _DateDepartAnticipeMinimale)
                {
                    _DateDepartAnticipeMinimale = value;
                    NotifyPropertyChanged(nameof(DateDepartAnticipeMinimale));
                }
            }
        }
        
        private DateTime _DateDepartRetraiteLegale;
        public DateTime DateDepartRetraiteLegale
        {
            get { return _DateDepartRetraiteLegale; }
            set
            {
                if (value != _DateDepartRetraiteLegale)
                {
                    _DateDepartRetraiteLegale = value;
                    NotifyPropertyChanged(nameof(DateDepartRetraiteLegale));
                }
            }
        }
        public DateTime DateDernierCalcul { get; set; }
        public int? IdUtilisateurModification { get; set; }
        public ETypesSituation? TypeSituation { get; set; }
        
        public virtual Client IdClientNavigation { get; set; }
        public virtual Etude IdEtudeNavigation { get; set; }
        public virtual User IdUtilisateurModificationNavigation { get; set; }
        public virtual ICollection<ResultatHypothese> ResultatHypothese { get; set; }
        public virtual ObservableCollection<ReponseHypothese> Reponses { get; set; }
        public virtual ICollection<Document> Document { get; set; }

        /// <summary>
        /// Unlike the other navigations, these two are not virtual, so lazy loading proxies cannot
        /// fill them.
        /// </summary>
        public ICollection<PointRemarquable> PointsRemarquables { get; set; }
        public ICollection<PointRevenuDisponible> PointsRevenuDisponible { get; set; }
        
        public virtual ICollection<ContratSuppResultats> ResultatsContratSupp { get; set; }
    }
}
