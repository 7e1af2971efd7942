/*
 * Turns questionnaire entities into choice-question controls and checks mandatory answers. On the
 * "BRCE_RACHAT" screen the builder makes a QuestionChoicesOptimiseur whose choice ids come from
 * the labels; other screens get a QuestionChoices carrying the entity ids. The checker walks the
 * visible questions in order and marks the first unanswered one in red. It clears the marking on
 * each question that passes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Model.Entity;
using Choice = Welvovo.Controls.Base.ControlesUtilisateur.Questions.Choice;

namespace TortaTix.Wpf.Helpers
{
    public static class QuestionHelper
    {
        /// <summary>
        /// Methode pour générer un objet Question de type SR à partir des entités du questionnaire
        /// </summary>
        /// <param name="ecranQuestions"></param>
        /// <returns></returns>
        public static QuestionBase GenererQuestionChoiceControlForSR(EcranQuestions ecranQuestions, List<Welvovo.Model.Entity.Choice> choicesForQuestion)
        {
            QuestionBase result;
            if (ecranQuestions.CodeEcran == "BRCE_RACHAT")
            {
                // A failure while constructing the optimiser control is logged and the method
                // returns null, so callers must handle a null question.
                try
                {
                    result = new QuestionChoicesOptimiseur() { Choices = new List<Choice>()};
                }
                catch (Exception e)
                {
                    LogHelper.MessageError(e);
                    return null;
                }
            }
            else
                result = new QuestionChoices
                {
                    // On a pas besoin de deserialisé de Json car ces informations sont transmises dans le questionnaire sous formes de Choix
                    // On peut donc créer simplement des Choix
                    Choices = new List<Choice> ()
                };

            // Optimiser choices are gathered here and assigned in one go after the loop; other
            // screens add straight to the control's list.
            var listeChoices = new List<Choice>();

            foreach (var choiceForQuestion in choicesForQuestion)
            {
                if (ecranQuestions.CodeEcran == "BRCE_RACHAT")
                {
                    var idChoice = 0;
                    // Matching ignores case: "Oui" gives id 1, while "Non" and any other label
                    // give 0.
                    switch (choiceForQuestion.Libelle.ToLower())
                    {
                        case "oui":
                            idChoice = 1;
                            break;
                        case "non":
                            idChoice = 0;
                            break;
                    }
                    listeChoices.Add(new Choice
                    {
                        IdChoice = idChoice,
                        ChoiceText = choiceForQuestion.Libelle
                    });
                }
                else
                {
                    ((QuestionChoices)result).Choices.Add(new Choice
                    {
                        IdChoice = choiceForQuestion.Id,
                        ChoiceText = choiceForQuestion.Libelle
                    });
                }
            }

            if (ecranQuestions.CodeEcran == "BRCE_RACHAT")
            {
                ((QuestionChoicesOptimiseur)result).Choices = listeChoices;
                // An optimiser Result that converts to a number above 1 is reset to "0", within
                // the 0 and 1 ids built above.
                if (ConversionHelper.ConvertStringToDouble(((QuestionChoicesOptimiseur)result).Result) > 1)
                {
                    ((QuestionChoicesOptimiseur)result).Result = "0";
                }
            }

            return result;
        }

        /// <summary>
        /// Méthode de vérification des questions obligatoires.
        /// </summary>
        /// <param name="questionsObligatoiresStepEnCoursRemplies"></param>
        /// <returns></returns>
        public static bool VerifQuestionsObligatoires(IEnumerable<QuestionBase> questionsObligatoiresStepEnCoursRemplies)
        {
            // An empty sequence, or one with no visible question, passes.
            if (questionsObligatoiresStepEnCoursRemplies.Any())
            {
                // Hidden questions are never checked. Checking stops at the first failure, so
                // questions after it keep whatever error state they had.
                foreach (var qb in questionsObligatoiresStepEnCoursRemplies.Where(qb => qb.Visibility == Visibility.Visible))
                {
                    // Question 1247 answered exactly "0,00 %" is rejected even though it is not
                    // empty. If it is a QuestionTextBox, its text field also gets focus.
                    if (qb.QuestionId == 1247 && qb.Result == "0,00 %")
                    {
                        UpdateMessageErrorQuestionObligatoire(qb, "Cette valeur doit être supérieur à 0");
                        var question = qb as QuestionTextBox;
                        if (question != null)
                        {
                            question.TxtResultFocused = true;
                        }
                        return false;
                    }
                    if (string.IsNullOrEmpty(qb.Result))
                    {
                        UpdateMessageErrorQuestionObligatoire(qb);
                        return false;
                    }
                    // Reached only when the answer passed, so a question fixed since the last
                    // check loses its red marking.
                    ClearMessageErrorQuestionObligatoire(qb);
                }
            }

            return true;
        }

        private static void UpdateMessageErrorQuestionObligatoire(QuestionBase questionError, string errorMessage = "Ce champ ne peut être vide")
        {
            questionError.Error = errorMessage;
            // The pastel colour is read from the application resources on every error, so the key
            // must exist there.
            questionError.QuestionBackground = new SolidColorBrush((Color)Application.Current.Resources["ColorTorverenRedPastel"]);
            questionError.QuestionForeground = new SolidColorBrush(Colors.Black);
        }

        private static void ClearMessageErrorQuestionObligatoire(QuestionBase questionError)
        {
            questionError.Error = string.Empty;
            questionError.QuestionBackground = Brushes.Transparent;
            // A resource reference rather than a fixed brush, so the foreground follows later
            // changes to that resource, unlike the fixed black brush used for errors.
            questionError.SetResourceReference(QuestionBase.QuestionForegroundProperty, "ColorBrushForegroundPrincipal");
        }
    }
}
