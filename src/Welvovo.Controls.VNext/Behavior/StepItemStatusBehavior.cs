/*
 * Keeps a questionnaire wizard's step states in sync with question checks by reacting to three
 * static events. When an answer changes, that question is verified and the status of the step that
 * holds it is recomputed. When the user leaves a step, that step's visible required questions are
 * verified first. When a question is reported invalid, the whole wizard is scanned to enable or
 * disable the global next button and its tooltip. SetStatus is the shared last step in every path.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Controls.VNext.ControlesUtilisateur;
using System.Linq;
using System.Windows;
using System.Windows.Interactivity;

namespace Welvovo.Controls.VNext.Behavior
{
    public class StepItemStatusBehavior : Behavior<QuestionsMasterDetails>
    {
        protected override void OnAttached()
        {
            // These events are static, so the handlers keep this instance referenced until
            // OnDetaching removes them.
            QuestionBase.ResultChangedEvent += QuestionBase_ResultChangedEvent;
            QuestionsMasterDetails.StepItemChangedEvent += QuestionsMasterDetails_StepItemChangedEvent;
            QuestionBase.QuestionInvalideEvent += QuestionBase_QuestionInvalideEvent;

            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            QuestionBase.ResultChangedEvent -= QuestionBase_ResultChangedEvent;
            QuestionsMasterDetails.StepItemChangedEvent -= QuestionsMasterDetails_StepItemChangedEvent;
            QuestionBase.QuestionInvalideEvent -= QuestionBase_QuestionInvalideEvent;

            base.OnDetaching();
        }

        private void QuestionBase_QuestionInvalideEvent(QuestionBase questionbase)
        {
            var questionsMasterDetails = AssociatedObject;

            // Scans every step, not only the current one: any visible question in error, or any
            // visible required question with a null or empty Result, disables the global next
            // button and shows the tooltip. Hidden questions never block.
            if (questionsMasterDetails.StepItemsList.Any(step => step.StepQuestionsDetail.ListQuestions.Any(qb => qb.EnErreur && qb.Visibility == Visibility.Visible)) ||
                questionsMasterDetails.StepItemsList.Any(step => step.StepQuestionsDetail.ListQuestions.Any(qb => qb.Obligatoire && string.IsNullOrEmpty(qb.Result) && qb.Visibility == Visibility.Visible)))
            {
                questionsMasterDetails.ButtonSuivantEnabled = false;
                questionsMasterDetails.ToolTipEnabled = true;
            }
            else
            {
                questionsMasterDetails.ButtonSuivantEnabled = true;
                questionsMasterDetails.ToolTipEnabled = false;
            }

            // Steps are matched by QuestionId, so if several steps hold the same id, only the
            // first is updated.
            StepItem selectedStep = questionsMasterDetails.StepItemsList.FirstOrDefault(step => step.StepQuestionsDetail.ListQuestions.Any(qb => qb.QuestionId == questionbase.QuestionId));

            if (selectedStep != null)
            {
                SetStatus(selectedStep);
            }
        }

        private void QuestionsMasterDetails_StepItemChangedEvent(StepItem oldStepItem, StepItem newStepItem)
        {
            // Nothing runs on the first selection, when there is no step being left.
            if (oldStepItem != null && newStepItem != null)
            {
                if (oldStepItem.StepQuestionsDetail.ListQuestions.Any(qb => qb.Obligatoire && qb.Visibility == Visibility.Visible))
                {
                    foreach (QuestionBase q in oldStepItem.StepQuestionsDetail.ListQuestions.Where(qb => qb.Obligatoire && qb.Visibility == Visibility.Visible))
                    {
                        q.VerificationCommand.Execute(q);
                    }
                }

                // Status is recomputed for the step being left, after its checks, not for the new
                // step.
                SetStatus(oldStepItem);
            }
        }

        private void QuestionBase_ResultChangedEvent(QuestionBase questionBase)
        {
            // Changes raised before the question is loaded are ignored, so nothing is verified
            // during initial filling.
            if (!questionBase.IsLoaded)
                return;

            var selectedStep = AssociatedObject.StepItemsList.FirstOrDefault(step => step.StepQuestionsDetail.ListQuestions.Any(qb => qb.QuestionId == questionBase.QuestionId));

            if (selectedStep == null || !selectedStep.StepQuestionsDetail.ListQuestions.Any(qb => qb.Visibility == Visibility.Visible && qb.QuestionId == questionBase.QuestionId))
            {
                return;
            }

            if (questionBase.VerificationCommand != null &&
                questionBase.VerificationCommand.CanExecute(questionBase) &&
                questionBase.Visibility == Visibility.Visible)
            {
                questionBase.VerificationCommand.Execute(questionBase);

                SetStatus(selectedStep);
            }
        }

        private static void SetStatus(StepItem stepItem)
        {
            // Only EnErreur counts here, so an empty required answer leaves the step valid unless
            // its check has set EnErreur.
            if (!stepItem.StepQuestionsDetail.ListQuestions.Any(qb => qb.EnErreur && qb.Visibility == Visibility.Visible))
            {
                stepItem.EstValide = true;
                stepItem.StepQuestionsDetail.ButtonEtapeSuivanteEnabled = true;
            }
            else
            {
                stepItem.EstValide = false;
                stepItem.StepQuestionsDetail.ButtonEtapeSuivanteEnabled = false;
            }
        }
    }
}
