/*
 * Main screen model for the supplementary scheme. It keeps the client age, spouse age and
 * retirement age as text, a sub-screen code, and the starting tile questions keyed by int. Each
 * notifying setter raises PropertyChanged only when the value really changes.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using System.Collections.Generic;

namespace TortaTix.Wpf.Model.RegimeSupp
{
    public class EcranMain : EcranRegimeSupp
    {
        public const string AgeClientPropertyName = "AgeClient";

        /// <summary>
        /// Ages are kept as strings with no parsing or range check here, so any text, including an
        /// empty string, is accepted and stored.
        /// </summary>
        private string _AgeClient = null;

        public string AgeClient
        {
            get
            {
                return _AgeClient;
            }

            set
            {
                // String equality is by value: setting "60" again raises nothing, while "060"
                // counts as a change.
                if (_AgeClient == value)
                {
                    return;
                }

                _AgeClient = value;
                RaisePropertyChanged(AgeClientPropertyName);
            }
        }

        public const string AgeConjointPropertyName = "AgeConjoint";

        private string _AgeConjoint = null;

        public string AgeConjoint
        {
            get
            {
                return _AgeConjoint;
            }

            set
            {
                if (_AgeConjoint == value)
                {
                    return;
                }

                _AgeConjoint = value;
                RaisePropertyChanged(AgeConjointPropertyName);
            }
        }

        public const string AgeDepartRetraitePropertyName = "AgeDepartRetraite";

        private string _AgeDepartRetraite = null;

        public string AgeDepartRetraite
        {
            get
            {
                return _AgeDepartRetraite;
            }

            set
            {
                if (_AgeDepartRetraite == value)
                {
                    return;
                }

                _AgeDepartRetraite = value;
                RaisePropertyChanged(AgeDepartRetraitePropertyName);
            }
        }

        /// <summary>
        /// Plain auto property: changing it raises no notification.
        /// </summary>
        public string SubCodeEcran { get; set; }

        public const string StartQuestionsPropertyName = "StartQuestions";

        /// <summary>
        /// Starts null; replacing the dictionary notifies, but adding tiles to the current one does
        /// not.
        /// </summary>
        private Dictionary<int, QuestionTile> _StartQuestions = null;

        public Dictionary<int, QuestionTile> StartQuestions
        {
            get
            {
                return _StartQuestions;
            }

            set
            {
                if (_StartQuestions == value)
                {
                    return;
                }

                _StartQuestions = value;
                RaisePropertyChanged(StartQuestionsPropertyName);
            }
        }
    }

}
