/*
 * Tracks the questions of a status and remuneration screen and turns any change of a question's
 * Result into one observable property. Assigning DicoQuestions copies the dictionary's values into
 * AllQuestionsBase, whose setter subscribes to every question. Each Result change then sets
 * QuestionBaseChanged to that question, which raises PropertyChanged for subclasses or views to
 * react to. StopEcouteQuestionsBase detaches only the questions in the current list, so it must
 * run before DicoQuestions is replaced if the old questions should stop reporting.
 * ReevaluerAllQuestionsBase replays the notification for every question without any of them
 * changing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using GalaSoft.MvvmLight;
using Welvovo.Model.STATUTREM;
using static Welvovo.Model.Entity.ResultatStatutRem;
using System.ComponentModel;

namespace TortaTix.Wpf.Model.STATUTREM
{
    /// <summary>
    /// OnPropertyChanged
    /// </summary>
    [System.AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class OnPropertyChangedAttribute : Attribute
    {
        /// <summary>
        /// PropertyName
        /// </summary>
        public string PropertyName { get; }
        
        /// <summary>
        /// OnPropertyChangedAttribute
        /// </summary>
        public OnPropertyChangedAttribute(string propertyName)
        {
            // The name is read-only after construction; because the attribute allows multiple
            // uses, one method can carry one instance per property name.
            this.PropertyName = propertyName;
        }
    }

    public abstract class ModelEcranStatutRem : ObservableObject
    {
        #region Data

        public ETypesSituation TypesSituation { get; set; }

        /// <summary>
        /// Sets and gets the SituationEnCours property.
        /// </summary>
        public const string SituationEnCoursPropertyName = "SituationEnCours";

        private Situation _situationEnCours;

        /// <summary>
        /// Sets and gets the SituationEnCours property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Situation SituationEnCours
        {
            get
            {
                return _situationEnCours;
            }

            set
            {
                // Reference comparison: re-assigning the same Situation object raises nothing,
                // even if its contents changed.
                if (_situationEnCours == value)
                {
                    return;
                }

                _situationEnCours = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(SituationEnCoursPropertyName);
            }
        }

        /// <summary>
        /// La liste questions
        /// </summary>
        protected Dictionary<int, QuestionBase> questions;

        
        /// <summary>
        /// Liste des question d'un ecran en cours
        /// </summary>
        public virtual Dictionary<int, QuestionBase> DicoQuestions { get => questions; 
            set
            {
                // A null assignment is ignored, which keeps the previous dictionary and its
                // subscriptions rather than clearing them.
                if (value != null)
                {
                    questions = value;
                    // ToList takes a snapshot of the values, so questions added to the dictionary
                    // later are neither listed nor listened to; the new list then goes through the
                    // AllQuestionsBase setter, which subscribes to it.
                    AllQuestionsBase = questions.Values.ToList();
                }
            }
        }


        /// <summary>
        /// Sets and gets the AllQuestionsBase property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public const string AllQuestionsBasePropertyName = "AllQuestionsBase";
        
        /// <summary>
        /// Starts empty, so the loops below do nothing rather than throw before any dictionary is
        /// assigned.
        /// </summary>
        private List<QuestionBase> _allQuestionsBase = new List<QuestionBase>();

        /// <summary>
        /// permet de mettre a jour les question en base
        /// </summary>
        public List<QuestionBase> AllQuestionsBase
        {
            get
            {
                return _allQuestionsBase;
            }

            protected set
            {
                if (_allQuestionsBase == value)
                {
                    return;
                }
                
                // The value must not be null, because EcouteQuestionsBase iterates it right after
                // this assignment.
                _allQuestionsBase = value;  
                // Subscribes before notifying, so handlers that react to the change see questions
                // whose Result events already reach this model.
                EcouteQuestionsBase();
                RaisePropertyChanged(AllQuestionsBasePropertyName);
            }
        }
      
        /// <summary>
        /// EcouteQuestionsBase
        /// </summary>
        public void EcouteQuestionsBase()
        {
            // Each call adds one more handler per question; calling it twice on the same list
            // makes every Result change set QuestionBaseChanged twice.
            _allQuestionsBase.ForEach((qb) =>
            {
                qb.PropertyChanged += QuestionBase_PropertyChanged;
            });
        }
        
        /// <summary>
        /// StopEcouteQuestionsBase
        /// </summary>
        public void StopEcouteQuestionsBase()
        {
            _allQuestionsBase.ForEach((qb) =>
            {
                qb.PropertyChanged -= QuestionBase_PropertyChanged;
            });
        }


        /// <summary>
        /// Provoque la reevaluation d'un OnpropertyChanged lié a AllQuestionsBase;
        /// </summary>
        public void ReevaluerAllQuestionsBase()
        {
            // The setter has no equality guard, so each assignment raises PropertyChanged even for
            // the same question; afterwards QuestionBaseChanged holds the last question, and an
            // empty list raises nothing.
            foreach (QuestionBase q in _allQuestionsBase) {
                QuestionBaseChanged = q;
            }
        }
            
        /// <summary>
        /// Sets and gets the QuestionBaseChanged property.
        /// </summary>
        public const string QuestionBaseChangedPropertyName = "QuestionBaseChanged";

        private QuestionBase _questionBase;

        /// <summary>
        /// Sets and gets the QuestionBaseChanged property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public QuestionBase QuestionBaseChanged
        {
            get
            {
                return _questionBase;
            }
            set
            {
                // With no equality guard, the same question reporting again still notifies.
                _questionBase = value;
                RaisePropertyChanged(QuestionBaseChangedPropertyName);
            }
        }

        /// <summary>
        /// QuestionBase_PropertyChanged
        /// </summary>
        private void QuestionBase_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only Result changes are forwarded; a sender that is not a QuestionBase is passed on
            // as null.
            if (e.PropertyName == "Result")
            {
                QuestionBaseChanged = sender as QuestionBase;
            }
        }

        #endregion
    }
}
