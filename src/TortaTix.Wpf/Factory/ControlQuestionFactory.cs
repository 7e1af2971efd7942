/*
 * Turns one question record into a configured WPF input control for the guided questionnaires.
 * Create chooses a builder by mission, and for the pay and status mission also by screen code.
 * Each builder switches on the question's answer type, and sometimes on specific question codes,
 * to create a control. It fills any answer choices through the data service, then applies the help
 * colour, the display-condition code and the foreground or layout settings. Brushes are read from
 * Application.Current.Resources, so those keys must be loaded before any builder runs. Failures
 * are logged and the control that was passed in is returned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Model.Entity;
using Microsoft.ApplicationInsights;
using Choice = Welvovo.Model.Entity.Choice;
using Types = Welvovo.Controls.Base.ControlesUtilisateur.Questions;

namespace TortaTix.Wpf.Factory
{
    /// <summary>
    /// Holds no state: every builder takes what it needs as parameters and returns a new or
    /// unchanged control, so calls can happen in any order.
    /// </summary>
    public static class ControlQuestionFactory
    {
        /// <summary>
        /// Single entry point; controlQuestion is the fallback returned whenever no builder
        /// replaces it, ordre is the question's position on the screen and total is only forwarded
        /// to the self-employment builder.
        /// </summary>
        public static QuestionBase Create(EMission mission, IDataService _dataService, EcranQuestions unEcranQuestion, QuestionBase controlQuestion, Question question, int ordre, int total)
        {
            try
            {
                // A mission not listed here falls through the switch untouched, so the caller gets
                // its own controlQuestion back.
                switch (mission)
                {
                    case EMission.SR:
                        controlQuestion = GetControlSR(_dataService, unEcranQuestion, controlQuestion, question, ordre);
                        break;
                    case EMission.AP:
                        // Argument order differs from the other builders here (question before
                        // screen), matching GetControlAP's signature.
                        controlQuestion = GetControlAP(_dataService, controlQuestion, question, unEcranQuestion, ordre, total);
                        break;
                    case EMission.SREM:
                        // Screen codes are compared exactly and case-sensitively, so
                        // "StatutREM_CotDir" and "StatutRem_FiscDir" must match the stored codes
                        // letter for letter; any other screen uses the general pay and status
                        // builder.
                        switch (unEcranQuestion.CodeEcran)
                        {
                            case"StatutREM_CotDir":
                                controlQuestion = GetControlEcranCotisation(_dataService, unEcranQuestion, controlQuestion, question, ordre);
                                break;
                            case "StatutRem_FiscDir":
                                controlQuestion = GetControlEcranFiscDirigeant(_dataService, unEcranQuestion, controlQuestion, question, ordre);
                                break;
                            default:
                                controlQuestion = GetControlSREM(_dataService, unEcranQuestion, controlQuestion, question, ordre);
                                break;
                        }
                        break;
                }
                return controlQuestion;
            }
            catch (Exception ex)
            {
                // Because the builder call threw before its assignment, the value returned below
                // is still the control the caller passed in.
                LogHelper.MessageFatal(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                return controlQuestion;
            }
        }

        /// <summary>
        /// Every question code except 578 gets a 156 px column and a 146 width; 578 keeps 110 px
        /// and 100. For example, code 36 yields (156 px, 146) and code 578 yields (110 px, 100).
        /// </summary>
        private static (GridLength TailleColone, int TailleWidth) GetTailleConfiguration(int questionCode)
        {
            var (tailleColone, tailleWidth) = (new GridLength(110, GridUnitType.Pixel), 100);
            if (questionCode != 578)
            {
                (tailleColone, tailleWidth) = (new GridLength(156, GridUnitType.Pixel), 146);
            }
            return (tailleColone, tailleWidth);
        }

        /// <summary>
        /// Builds controls for the director contribution screen; any exception here is not caught
        /// locally and surfaces in Create's catch.
        /// </summary>
        private static QuestionBase GetControlEcranCotisation(IDataService dataService, EcranQuestions unEcranQuestion, QuestionBase controlQuestion, Question question, int ordre)
        {
            var (tailleColone, tailleWidth) = GetTailleConfiguration((int)question.Code);

            switch (question.TypeReponse)
            {
                case Question.ETypeReponse.Nombre:
                case Question.ETypeReponse.Numerique:
                case Question.ETypeReponse.Montant:
                    // Codes 1978, 562 and 563 get a numeric control without a tab position; every
                    // other number or amount gets an editable SRem text box placed in tab order by
                    // ordre.
                    if (question.Code == 1978 || question.Code == 562 || question.Code == 563)
                    {
                        controlQuestion = new QuestionNumerique { EstModifiable = true };
                        break;
                    }
                    controlQuestion = new QuestionTextBoxSRem() { TabIndex = ordre, EstModifiable = true };
                    break;
                case Question.ETypeReponse.Texte:
                    // Plain text reuses the SRem text box but leaves EstModifiable at the
                    // control's own default.
                    controlQuestion = new QuestionTextBoxSRem() { TabIndex = ordre };
                    break;

                case Question.ETypeReponse.Liste:
                    // Only used for option lists, and sized with the column settings computed
                    // above, so code 578 gets the narrower layout.
                    var choices = FillChoicesWithTypeReponseList(dataService, question);
                    controlQuestion = new QuestionOptions()
                    {
                        Choices = choices,
                        TailleColone = tailleColone,
                        TailleWidth = tailleWidth
                    };
                    break;
                case Question.ETypeReponse.Booleen:
                case Question.ETypeReponse.BooleenBulle:
                    // The checkbox shows the question label itself as its text, at a fixed 24 by
                    // 24 size, with resource brushes for its active, hover, inactive and checked
                    // states.
                    controlQuestion = new QuestionCaseACocher()
                    {
                        Texte = question.Libelle,
                        CaseACocherHeight = 24,
                        CaseACocherWidth = 24,
                        ActiveBorderBrush = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenBleuVert"],
                        HoverBorderBrush = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenBlanc"],
                        InactiveBorderBrush = (SolidColorBrush)Application.Current.Resources["ColorBrushTorveren93A9BF"],
                        CaseACocherBackgroundChecked = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenBleuVert"],
                        CaseACocherBackgroundNotChecked = Brushes.Transparent,
                    };
                    break;
                case Question.ETypeReponse.Switch:
                    // The switch colours are Color values taken from resource brushes, so a
                    // missing key gives null and reading .Color throws, which Create's catch
                    // handles.
                    controlQuestion = new QuestionToggleSwitch()
                    {
                        OnColor = ((SolidColorBrush)Application.Current.Resources["switchOn"]).Color,
                        OffColor = ((SolidColorBrush)Application.Current.Resources["textInvert"]).Color,
                        FillDuSwitch = (SolidColorBrush)Application.Current.Resources["textInvert"],
                        TabIndex = ordre
                    };
                    break;
                // Any other answer type leaves controlQuestion as passed in, so the styling below
                // runs on the caller's control.
                default:
                    break;
            }

            controlQuestion.QuestionHelpForeground = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenMauve400"];             

            // The display condition is copied only when the screen defines one; otherwise the
            // control keeps its own value.
            if (unEcranQuestion.CodeRubriqueConditionAffichage is not null)
            {
                controlQuestion.CodeRubriqueConditionAffichage = (int)unEcranQuestion.CodeRubriqueConditionAffichage;
            }

            // SetResourceReference binds the foreground dynamically, so a later change to the
            // ColorBrushForegroundPrincipal resource restyles the control, unlike the brushes
            // copied directly above.
            controlQuestion.SetResourceReference(QuestionBase.QuestionForegroundProperty, "ColorBrushForegroundPrincipal");
            controlQuestion.Categorie = unEcranQuestion.CodeCategorieNavigation;

            return controlQuestion;
        }

        /// <summary>
        /// Builds controls for the director tax screen; it follows the same steps as the
        /// contribution screen but maps answer types differently.
        /// </summary>
        private static QuestionBase GetControlEcranFiscDirigeant(IDataService dataService, EcranQuestions unEcranQuestion, QuestionBase controlQuestion, Question question, int ordre)
        {
            var (tailleColone, tailleWidth) = GetTailleConfiguration((int)question.Code);

            switch (question.TypeReponse)
            {
                // Integer, text and amount answers all become the same editable SRem text box;
                // Numerique has no case here and takes the default branch.
                case Question.ETypeReponse.Nombre:
                case Question.ETypeReponse.Texte:
                case Question.ETypeReponse.Montant:
                    controlQuestion = new QuestionTextBoxSRem() { TabIndex = ordre, EstModifiable = true };
                    break;

                case Question.ETypeReponse.Liste:
                    var choices = FillChoicesWithTypeReponseList(dataService, question);
                    controlQuestion = new QuestionOptions()
                    {
                        Choices = choices,
                        TailleColone = tailleColone,
                        TailleWidth = tailleWidth
                    };
                    break;
                case Question.ETypeReponse.Booleen:
                case Question.ETypeReponse.BooleenBulle:
                    // Questions 630 and 631 show their yes or no answer as a toggle switch that
                    // keeps the control's default colours, while other boolean questions get the
                    // styled checkbox.
                    if (question.Code == 630 || question.Code == 631)
                    {
                        controlQuestion = new QuestionToggleSwitch()
                        {
                            TabIndex = ordre
                        };
                    }
                    else
                    {
                        controlQuestion = new QuestionCaseACocher()
                        {
                            Texte = question.Libelle,
                            CaseACocherHeight = 24,
                            CaseACocherWidth = 24,
                            ActiveBorderBrush = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenBleuVert"],
                            HoverBorderBrush = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenBlanc"],
                            InactiveBorderBrush = (SolidColorBrush)Application.Current.Resources["ColorBrushTorveren93A9BF"],
                            CaseACocherBackgroundChecked = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenBleuVert"],
                            CaseACocherBackgroundNotChecked = Brushes.Transparent
                        };
                    }

                    break;
                case Question.ETypeReponse.Switch:
                    // An explicit Switch answer type gets the resource colours, unlike the 630 and
                    // 631 switches above.
                    controlQuestion = new QuestionToggleSwitch()
                    {
                        OnColor = ((SolidColorBrush)Application.Current.Resources["switchOn"]).Color,
                        OffColor = ((SolidColorBrush)Application.Current.Resources["textInvert"]).Color,
                        FillDuSwitch = (SolidColorBrush)Application.Current.Resources["textInvert"],
                        TabIndex = ordre
                    };
                    break;
                default:
                    break;
            }

            controlQuestion.QuestionHelpForeground = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenMauve400"];

            if (unEcranQuestion.CodeRubriqueConditionAffichage is not null)
            {
                controlQuestion.CodeRubriqueConditionAffichage = (int)unEcranQuestion.CodeRubriqueConditionAffichage;
            }

            controlQuestion.SetResourceReference(QuestionBase.QuestionForegroundProperty, "ColorBrushForegroundPrincipal");
            controlQuestion.Categorie = unEcranQuestion.CodeCategorieNavigation;

            return controlQuestion;
        }
        /// <summary>
        /// General builder for the pay and status screens, with its own try block so a failure is
        /// logged here and the incoming control is returned to Create without reaching Create's
        /// catch.
        /// </summary>
        private static QuestionBase GetControlSREM(IDataService _dataService, EcranQuestions ecranQuestions, QuestionBase controlQuestion, Question question, int ordre)
        {
            try
            {
                var (tailleColone, tailleWidth) = GetTailleConfiguration((int)question.Code);

                switch (question.TypeReponse)
                {
                    case Question.ETypeReponse.Nombre:
                    case Question.ETypeReponse.Montant:
                    case Question.ETypeReponse.Texte:
                        // Integer, amount and text answers become editable SRem text boxes in tab
                        // order; only Numerique gets the numeric control.
                        controlQuestion = new QuestionTextBoxSRem() { TabIndex = ordre, EstModifiable = true };
                        break;
                    case Question.ETypeReponse.Numerique:
                        controlQuestion = new QuestionNumerique() { EstModifiable = true };
                        break;
                    case Question.ETypeReponse.Liste:

                        // Declared in this switch section but shared with the ListeJuridique
                        // section below, since all sections of one switch share a scope.
                        List<Types.Choice> choices = null;

                        // Only question 146 builds a control for a list answer; any other list
                        // question leaves controlQuestion unchanged.
                        if (question.Code == 146)
                        {
                            choices = FillChoicesWithTypeReponseList(_dataService, question);

                            // Reads the chosen branch from the shared pay and status view model,
                            // so that view model must already hold its choice when this screen is
                            // built.
                            if (ViewModels.ViewModelLocator.StatutREMVM.BrancheChoisie != "MSA")
                            {
                                // Choice 28 is kept only for the "MSA" branch; if it is absent,
                                // FirstOrDefault gives null and List.Remove(null) just returns
                                // false.
                                var choice = choices.FirstOrDefault(c => c.IdChoice == 28);
                                choices.Remove(choice);
                            }

                            controlQuestion = new QuestionCombobox()
                            {
                                Choices = choices,
                            };
                            break;
                        }
                        break;
                    case Question.ETypeReponse.ListeJuridique:
                        switch (question.Code)
                        {
                            // Question 36 lists legal forms instead of a stored answer list,
                            // always with the wide 156 px column.
                            case 36:
                                choices = FillChoicesWithFormesJuridique(_dataService);
                                tailleColone = new GridLength(156, GridUnitType.Pixel);
                                break;
                            default:
                                choices = FillChoicesWithTypeReponseList(_dataService, question);
                                // Code 578 keeps the 110 px column from GetTailleConfiguration;
                                // every other code is set to 156 px, as it already was.
                                if (question.Code != 578)
                                {
                                    tailleColone = new GridLength(156, GridUnitType.Pixel);
                                }
                                break;
                        }

                        controlQuestion = new QuestionOptions()
                        {
                            Choices = choices,
                            TailleColone = tailleColone,
                            TailleWidth = tailleWidth
                        };
                        break;

                    case Question.ETypeReponse.Radio:
                        // Radio answers use the question's own choice records rather than a
                        // numbered list, copied into control choices in the order the service
                        // returns them.
                        List<Choice> dbChoices = _dataService.GetChoicesByQuestion(question);

                        controlQuestion = new QuestionChoices()
                        {
                            Choices = new List<Types.Choice>()
                        };

                        foreach (Choice choice in dbChoices)
                        {
                            ((QuestionChoices)controlQuestion).Choices.Add(new Types.Choice
                            {
                                IdChoice = choice.Id,
                                ChoiceText = choice.Libelle
                            });
                        }
                        break;
                    case Question.ETypeReponse.Laconique:
                        // Same copy as the Radio case, but the choices go into the option-tile
                        // control with the column settings.
                        List<Choice> dbChoicesLaco = _dataService.GetChoicesByQuestion(question);

                        controlQuestion = new QuestionOptions()
                        {
                            Choices = new List<Types.Choice>(),
                            TailleColone = tailleColone,
                            TailleWidth = tailleWidth
                        };

                        foreach (Choice choice in dbChoicesLaco)
                        {
                            ((QuestionOptions)controlQuestion).Choices.Add(new Types.Choice
                            {
                                IdChoice = choice.Id,
                                ChoiceText = choice.Libelle
                            });
                        }
                        break;
                    case Question.ETypeReponse.Switch:
                        controlQuestion = new QuestionToggleSwitch()
                        {
                            TabIndex = ordre,
                            OnColor = ((SolidColorBrush)Application.Current.Resources["switchOn"]).Color,
                            OffColor = ((SolidColorBrush)Application.Current.Resources["textInvert"]).Color,
                            FillDuSwitch = (SolidColorBrush)Application.Current.Resources["textInvert"],
                        };
                        break;
                    default:
                        break;
                }


                // Pay and status screens use the mauve help colour, while creation and
                // self-employment use the blue-green one.
                controlQuestion.QuestionHelpForeground = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenMauve400"];

                if (ecranQuestions.CodeRubriqueConditionAffichage is not null)
                {
                    controlQuestion.CodeRubriqueConditionAffichage = (int)ecranQuestions.CodeRubriqueConditionAffichage;
                }

                controlQuestion.SetResourceReference(QuestionBase.QuestionForegroundProperty, "ColorBrushForegroundPrincipal");

                return controlQuestion;
            }
            catch (Exception ex)
            {
                LogHelper.MessageFatal(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                return controlQuestion;
            }
            
        }

        /// <summary>
        /// Builder for company creation; it never catches exceptions itself, so failures reach
        /// Create's catch.
        /// </summary>
        private static QuestionBase GetControlSR(IDataService _dataService, EcranQuestions ecranQuestions, QuestionBase controlQuestion, Question question, int ordre)
        {
            switch (question.TypeReponse)
            {
                case Question.ETypeReponse.Nombre:
                case Question.ETypeReponse.Texte:
                case Question.ETypeReponse.Montant:
                case Question.ETypeReponse.Numerique:
                    switch (ecranQuestions.CodeEcran)
                    {
                        // Only the "BRCE_RACHAT" screen gets the VNext text box with a tab
                        // position; every other screen gets the plain text box without one.
                        case "BRCE_RACHAT":
                            controlQuestion = new QuestionTextBoxVNext() { TabIndex = ordre };
                            break;
                        default:
                            controlQuestion = new QuestionTextBox();
                            break;
                    }

                    break;
                case Question.ETypeReponse.Switch:
                    // Switch, tile and date controls are created with their own defaults and get
                    // only the shared settings applied below.
                    controlQuestion = new QuestionToggleSwitch();
                    break;
                case Question.ETypeReponse.Tile:
                    controlQuestion = new QuestionTile();
                    break;
                case Question.ETypeReponse.Jour:
                    controlQuestion = new QuestionDate();
                    break;
                case Question.ETypeReponse.Liste:
                    var choices = FillChoicesWithTypeReponseList(_dataService, question);

                    var isModeCombobox = false;
                    // Question 1982 shows its list as a combo box; every other list question keeps
                    // the default choices layout.
                    if (question.Code == 1982)
                    {
                        isModeCombobox = true;
                    }

                    controlQuestion = new QuestionChoices()
                    {
                        Choices = choices,
                        IsControlComboBox = isModeCombobox
                    };
                    break;
                case Question.ETypeReponse.Booleen:
                case Question.ETypeReponse.Radio:
                    List<Choice> dbChoices = _dataService.GetChoicesByQuestion(question);
                    // Boolean and radio questions are built by QuestionHelper from the screen
                    // entry and the question's stored choices.
                    controlQuestion = QuestionHelper.GenererQuestionChoiceControlForSR(ecranQuestions, dbChoices);
                    break;
                default:
                    break;
            }

            // When the screen gives no row position, the question's order stands in. For example,
            // ordre 4 with a null PositionLigne places the control on row 4.
            if (ecranQuestions.PositionLigne is null)
            {
                controlQuestion.PositionLigne = ordre;
            }
            else
            {
                controlQuestion.PositionLigne = (int)ecranQuestions.PositionLigne;
            }

            controlQuestion.QuestionHelpForeground = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenBleuVert"];

            if (ecranQuestions.CodeRubriqueConditionAffichage is not null)
            {
                controlQuestion.CodeRubriqueConditionAffichage = (int)ecranQuestions.CodeRubriqueConditionAffichage;
            }

            controlQuestion.SetResourceReference(QuestionBase.QuestionForegroundProperty, "ColorBrushForegroundPrincipal");

            return controlQuestion;
        }

        /// <summary>
        /// Builder for self-employment; it records each control's place in the list, and any
        /// exception reaches Create's catch.
        /// </summary>
        private static QuestionBase GetControlAP(IDataService _dataService, QuestionBase controlQuestion, Question question, EcranQuestions ecranQuestions, int ordre, int total)
        {
            switch (question.TypeReponse)
            {
                case Question.ETypeReponse.Nombre:
                case Question.ETypeReponse.Texte:
                case Question.ETypeReponse.Montant:
                case Question.ETypeReponse.Numerique:
                    // All text and number answers share one text box placed in tab order by ordre.
                    controlQuestion = new QuestionTextBox() { TabIndex = ordre };
                    break;
                case Question.ETypeReponse.Liste:
                    var choices = FillChoicesWithTypeReponseList(_dataService, question);

                    controlQuestion = new QuestionChoices()
                    {
                        Choices = choices
                    };   
                    break;
                case Question.ETypeReponse.Booleen:
                case Question.ETypeReponse.Radio:
                    List<Choice> dbChoices = _dataService.GetChoicesByQuestion(question);
                    // Boolean and radio questions become a choices control filled from the
                    // question's stored choice records, in service order.
                    controlQuestion = new QuestionChoices() { Choices = new List<Types.Choice>() };

                    foreach (Choice choice in dbChoices)
                    {
                        ((QuestionChoices)controlQuestion).Choices.Add(new Types.Choice
                        {
                            IdChoice = choice.Id,
                            ChoiceText = choice.Libelle
                        });
                    }
                    break;
                default:
                    break;
            }

            // Stores the control's position and the list size, for example 3 and 7 for the third
            // of seven questions.
            controlQuestion.OrdreList = ordre;
            controlQuestion.TotalList = total;

            // Unlike company creation, a missing row position is left at the control's default
            // rather than replaced by ordre.
            if (ecranQuestions.PositionLigne is not null)
            {
                controlQuestion.PositionLigne = (int)ecranQuestions.PositionLigne;
            }

            controlQuestion.QuestionHelpForeground = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenBleuVert"];

            if (ecranQuestions.CodeRubriqueConditionAffichage is not null)
            {
                controlQuestion.CodeRubriqueConditionAffichage = (int)ecranQuestions.CodeRubriqueConditionAffichage;
            }

            return controlQuestion;
        }

        /// <summary>
        ///    Génère les choix de reponses pour une question à choix multiple 
        /// </summary>
        /// <param name="dataService">le Service de donnée pour la récupération des données</param>
        /// <param name="question">Question demandée</param>
        private static List<Types.Choice> FillChoicesWithTypeReponseList(IDataService dataService, Question question)
        {
            // Loads the list entries by the question's list id; the entries are sorted by Ordre,
            // not by id.
            var typeReponseList = dataService.GetTypeReponseListeByIdListe((long)question.IdListe);
            var choices = new List<Types.Choice>();

            // For example, entries with Ordre 2 "B" and Ordre 1 "A" produce choices A then B.
            foreach (var ql in typeReponseList.OrderBy(ql => ql.Ordre))
            {
                // Convert.ToInt32 throws OverflowException if a list id is outside the int range;
                // the exception then goes to the caller's catch.
                choices.Add(new Types.Choice() { IdChoice = Convert.ToInt32(ql.IdDansLaListe), ChoiceText = ql.Libelle });
            }

            return choices;
        }

        /// <summary>
        /// Builds one choice per legal form, labelled with its acronym, for question 36.
        /// </summary>
        private static List<Types.Choice> FillChoicesWithFormesJuridique(IDataService dataService)
        {
            // The source returns one row per legal form and tax regime pairing; grouping by form
            // id and taking the first row removes repeats. For example, three rows for form 5 give
            // a single choice. The result is sorted by the form's display order.
            var typeReponseList =
                dataService
                .AllFormeJuridiqueEtRegimeFiscal()
                .GroupBy(f => f.IdFormeJuridique)
                .Select(f => f.First())
                .OrderBy(fj => fj.ObjFormeJuridique.OrdreAffichage);
            var choices = new List<Types.Choice>();

            foreach (var ql in typeReponseList)
            {
                choices.Add(new Types.Choice() { IdChoice = Convert.ToInt32(ql.IdFormeJuridique), ChoiceText = ql.ObjFormeJuridique.Acronyme });
            }

            return choices;
        }
    }
}
