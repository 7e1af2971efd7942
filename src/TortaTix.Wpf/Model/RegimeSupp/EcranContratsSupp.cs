/*
 * Screen model for the supplementary contracts list. It holds the question group blocks and
 * per-category question settings, and each raises change notification only when a different
 * instance is assigned.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.FontWelvovo;
using System.Collections.Generic;

namespace TortaTix.Wpf.Model.RegimeSupp
{
    public class EcranContratsSupp : EcranRegimeSupp
    {
        public const string QuestionsGroupBlocContratsSuppPropertyName = "QuestionsGroupBlocContratsSupp";
        /// <summary>
        /// Starts empty, so reading it never yields null unless null is assigned.
        /// </summary>
        private List<QuestionGroupBloc> _QuestionsGroupBlocContratsSupp = new List<QuestionGroupBloc>();
        public List<QuestionGroupBloc> QuestionsGroupBlocContratsSupp
        {
            get
            {
                return _QuestionsGroupBlocContratsSupp;
            }

            set
            {
                if (_QuestionsGroupBlocContratsSupp == value)
                {
                    return;
                }

                _QuestionsGroupBlocContratsSupp = value;
                RaisePropertyChanged(QuestionsGroupBlocContratsSuppPropertyName);
            }
        }

        public const string QuestionsPropertiesByCategoriePropertyName = "QuestionsPropertiesByCategorie";
        /// <summary>
        /// Starts null. Each tuple holds an int, a FontWelvovoIconEnum icon and an int, read as
        /// Item1, Item2 and Item3 because the elements are unnamed.
        /// </summary>
        private List<(int, FontWelvovoIconEnum, int)> _QuestionsPropertiesByCategorie = null;

        public List<(int, FontWelvovoIconEnum, int)> QuestionsPropertiesByCategorie
        {
            get
            {
                return _QuestionsPropertiesByCategorie;
            }

            set
            {
                // Reference comparison: refilling the current list in place raises nothing.
                if (_QuestionsPropertiesByCategorie == value)
                {
                    return;
                }

                _QuestionsPropertiesByCategorie = value;
                RaisePropertyChanged(QuestionsPropertiesByCategoriePropertyName);
            }
        }
    }


}
