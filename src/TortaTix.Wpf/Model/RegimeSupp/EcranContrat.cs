/*
 * Screen model for one supplementary contract, holding question blocks, the contribution-table
 * questions keyed by int and a flat list of all questions. Each list or dictionary property raises
 * change notification only when a different instance is assigned. Editing the current instance in
 * place notifies nothing, so bound views see changes only after reassignment.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using System.Collections.Generic;

namespace TortaTix.Wpf.Model.RegimeSupp
{
    public class EcranContrat : EcranRegimeSupp
    {

        /// <summary>
        /// Plain properties: changing them later raises no notification for bound views.
        /// </summary>
        public int CodeQuestionMode { get; set; }

        public int CodeQuestionContratsSouscrits { get; set; }

        public const string QuestionsBlocPropertyName = "QuestionsBloc";
        /// <summary>
        /// Starts null, unlike the two collections below, which start empty, so readers must check
        /// for null until a value is set.
        /// </summary>
        private List<QuestionGroupBloc> _QuestionsBloc = null;

        public List<QuestionGroupBloc> QuestionsBloc
        {
            get
            {
                return _QuestionsBloc;
            }

            set
            {
                // Reference comparison: assigning the same list again does nothing.
                if (_QuestionsBloc == value)
                {
                    return;
                }

                _QuestionsBloc = value;
                RaisePropertyChanged(QuestionsBlocPropertyName);
            }
        }

        public string CodeEcranTabCotisation { get; set; }

        public const string DicoQuestionsTabCotisationsPropertyName = "DicoQuestionsTabCotisations";

        private Dictionary<int, QuestionInput> _DicoQuestionsTabCotisations = new Dictionary<int, QuestionInput>();

        public Dictionary<int, QuestionInput> DicoQuestionsTabCotisations
        {
            get
            {
                return _DicoQuestionsTabCotisations;
            }

            set
            {
                if (_DicoQuestionsTabCotisations == value)
                {
                    return;
                }

                _DicoQuestionsTabCotisations = value;
                RaisePropertyChanged(DicoQuestionsTabCotisationsPropertyName);
            }
        }

        public const string AllQuestionsBasePropertyName = "AllQuestionsBase";

        private List<QuestionBase> _AllQuestionsBase = new List<QuestionBase>();

        public List<QuestionBase> AllQuestionsBase
        {
            get
            {
                return _AllQuestionsBase;
            }

            set
            {
                if (_AllQuestionsBase == value)
                {
                    return;
                }

                _AllQuestionsBase = value;
                RaisePropertyChanged(AllQuestionsBasePropertyName);
            }
        }
    }
}
