/*
 * Holds the contributions screen's questions and reports which are answered or still required.
 * Assigning DicoQuestions rebuilds the flat AllQuestionsBase list that both query methods search,
 * so the dictionary must be assigned before either method is called.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Model.STATUTREM.Ecran3Cotisations
{
    public class ModelEcran3CotDir : ModelEcranStatutRem
    {
        public enum ECODE_CATAGORIE_ECRAN
        {
            PARAMETRES_COT_SALARIE = 54,
            PARAMETRES_COT_TNS = 53,
            COTISATIONS_SALARIE = 58,
            COTISATIONS_TNS = 57,
            EPARGNE_SALARIALE = 59
        }


        public override Dictionary<int, QuestionBase> DicoQuestions 
        {
            get => questions;
            // Only a whole new dictionary refreshes AllQuestionsBase; adding to or removing from
            // the current one leaves the list stale, and a null value throws when Values is read.
            set
            {
                questions = value;
                AllQuestionsBase = questions.Values.ToList();
            }
            
        }

        public const string EstPrestationsSocialesPropertyName = "EstPrestationsSociales";

        private bool _estPrestationsSociales = false;

        public bool EstPrestationsSociales
        {
            get
            {
                return _estPrestationsSociales;
            }

            set
            {
                if (_estPrestationsSociales == value)
                {
                    return;
                }

                _estPrestationsSociales = value;
                RaisePropertyChanged(EstPrestationsSocialesPropertyName);
            }
        }

        public bool VerifieQuestionEstRepondue(int questionId)
        {
            var question = AllQuestionsBase.FirstOrDefault(qb => qb.QuestionId.Equals(questionId));
            // Whitespace-only text counts as answered; an unknown id or a null or empty Result
            // gives false.
            if(question!=null && !string.IsNullOrEmpty(question.Result))
            {
                return true;
            }
            return false;
        }

        public List<QuestionBase> GetQuestionsObligatoiresByCategorie(int categorie)
        {
            // Hidden mandatory questions are left out, so a category whose mandatory questions are
            // all collapsed returns an empty list.
            return AllQuestionsBase.Where(qb => qb.Categorie.Id == categorie && qb.Obligatoire && qb.Visibility == System.Windows.Visibility.Visible).ToList();
        }

    }
}
