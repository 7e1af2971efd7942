/*
 * Keeps a company director's share-percentage answers, social status and screen controls in step
 * for a legal-form comparison study, and drives the save and remote calculation of that study.
 * AffichagePart reads the percentage fields from the question list, normalises and validates them
 * for each legal form, and writes the derived status and percentages into the situation's current
 * hypothesis through SaveReponseInSituation. StyleControleAffichagePart then sets which of those
 * fields can be edited and which are marked. RemplirReponseQuestionStatutRem works the other way,
 * pushing a saved answer into the matching control type. CalculEtSauvegarde saves the study and
 * calls Calculer, which sends the study to the web service and copies the returned tables, PASS
 * amount and per-situation results onto it. The extra saves of those results run only when both
 * steps succeed; the class keeps no state of its own, and everything shared lives on the
 * Situation, Hypothese and EtudeSrem objects passed in.
 */
using TortaTix.Wpf.Converters;
using Welvovo.Controls.Base.ControlesUtilisateur;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Choice = Welvovo.Controls.Base.ControlesUtilisateur.Questions.Choice;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using System.Security.Policy;
using Welvovo.Shared.Utils.RIS;
using Welvovo.Windows8AppUtils;
using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.Model.STATUTREM;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Syncfusion.XlsIO;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media.Animation;


namespace TortaTix.Wpf.Helpers
{
    public static class StatutRemHelper
    {
        /// <summary>
        /// Normalises the share-percentage answers shown on screen and derives the director's
        /// social status from the legal form, writing both into the situation's current hypothesis.
        /// Nothing happens until both a legal form and a tax regime are chosen. Questions are found
        /// by QuestionId and cast to QuestionNumerique, so a question with one of these ids must be
        /// a numeric control; a missing question just skips its branch. Enum.Parse throws when the
        /// acronym names no EFORME_JURIDIQUE member, and nothing in this method catches that.
        /// </summary>
        public static void AffichagePart(List<QuestionBase> LesQuestions, Situation situationEnCours)
        {
           

            if (situationEnCours.FormeJuridiqueChoisie != null &&
                situationEnCours.RegimeFiscalChoisi != null)
            {
                // The switch shows how these ids are used: 1966 holds the share for EURL, SELARLU,
                // SARL and SELARL; 472 holds it for SASU, SA, SAS, SELAFA and SELAS; 673 holds the
                // share of another member of the tax household, which is checked against the
                // director's share below.
                var questionCaseAcocher =
                    (QuestionNumerique)LesQuestions.FirstOrDefault(q => q.QuestionId == 1966);
                var questionPourcentageParts =
                    (QuestionNumerique)LesQuestions.FirstOrDefault(q => q.QuestionId == 472);
                var questionPourcentagePartsConjoint =
                    (QuestionNumerique)LesQuestions.FirstOrDefault(q => q.QuestionId == 673);

                // Stays 0 unless question 673 has a value, so the sum checks below then compare
                // the director's share alone against 100.
                var partsDetenusParMembreDuFoyerFiscal = 0d;

                // An empty household-member field is shown as "0%" but is not saved. A filled one
                // is reparsed, rewritten and saved. TryParse leaves 0 on unreadable text, so
                // "abc%" becomes "0%". The "0\\%" format escapes the percent sign so .NET prints
                // it literally instead of multiplying by 100, and it rounds to a whole number:
                // 12.6 is shown as "13%". SaveReponseInSituation then strips the sign and stores
                // "13".
                if (questionPourcentagePartsConjoint != null &&
                    string.IsNullOrEmpty(questionPourcentagePartsConjoint.Result))
                    questionPourcentagePartsConjoint.Result = "0%";
                else if (questionPourcentagePartsConjoint != null &&
                         !string.IsNullOrEmpty(questionPourcentagePartsConjoint.Result))
                {
                    double.TryParse(questionPourcentagePartsConjoint.Result.TrimEnd('%'), out partsDetenusParMembreDuFoyerFiscal);
                    questionPourcentagePartsConjoint.Result = partsDetenusParMembreDuFoyerFiscal.ToString("0\\%");
                    SaveReponseInSituation(673, partsDetenusParMembreDuFoyerFiscal.ToString("0\\%"), situationEnCours);
                }

                // These are stored answers, not controls. The SA/SAS/SELAFA/SELAS branch zeroes
                // them so that the SARL-type answers carry no leftover value.
                var reponse473 = situationEnCours.HypotheseEnCours.Reponses.FirstOrDefault(qs => qs.CodeQuestion == 473);
                var reponse474 = situationEnCours.HypotheseEnCours.Reponses.FirstOrDefault(qs => qs.CodeQuestion == 474);
                var reponse1966 = situationEnCours.HypotheseEnCours.Reponses.FirstOrDefault(qs => qs.CodeQuestion == 1966);

               

                switch (
                    (EFORME_JURIDIQUE) Enum.Parse(typeof(EFORME_JURIDIQUE),
                        situationEnCours.FormeJuridiqueChoisie.Acronyme))
                {
                    // Single-owner SARL-type forms: the share is forced to 100%, any error mark is
                    // cleared, the status becomes TNS and answer 1966 is stored as "100".
                    case EFORME_JURIDIQUE.EURL:
                    case EFORME_JURIDIQUE.SELARLU:
                        if (questionCaseAcocher != null)
                        {
                            questionCaseAcocher.Result = "100%";
                            questionCaseAcocher.EnErreur = false;
                            int value = 100;
                            situationEnCours.StatutSocialChoisi = StatutSocial.TNS;
                            situationEnCours.PoucentagePartsDetenues = "100%";
                            SaveReponseInSituation(1966, value.ToString("0\\%"), situationEnCours);
                        }

                        break;
                    // SASU gets the same treatment on question 472, but with the status
                    // Salarie (assimilated employee).
                    case EFORME_JURIDIQUE.SASU:
                        if (questionPourcentageParts != null)
                        {
                            questionPourcentageParts.Result = "100%";
                            questionPourcentageParts.EnErreur = false;
                            int value = 100;
                            situationEnCours.StatutSocialChoisi = StatutSocial.Salarie;
                            situationEnCours.PoucentagePartsDetenues = "100%";
                            SaveReponseInSituation(472, value.ToString("0\\%"), situationEnCours);
                        }

                        break;
                    // EI sets only the status; no percentage is written.
                    case EFORME_JURIDIQUE.EI:
                    {
                        situationEnCours.StatutSocialChoisi = StatutSocial.TNS;
                        break;
                    }
                    // For these forms the director's share must lie between 1 and 99. For example
                    // "60%" is read as 60 and accepted, while "100%" or "0%" is marked with the
                    // "entre 1 et 99%" error. The mark does not block anything: the status,
                    // PoucentagePartsDetenues and answer 472 are written whatever the value is.
                    case EFORME_JURIDIQUE.SA:
                    case EFORME_JURIDIQUE.SAS:
                    case EFORME_JURIDIQUE.SELAFA:
                    case EFORME_JURIDIQUE.SELAS:


                        if (questionPourcentageParts != null)
                        {
                            double pourcentagePartsDetenues = 0;

                            #region Coérances à SELAS

                            // An empty field is shown as "0%" and keeps the value 0, so the range
                            // check just below then marks it as an error.
                            if (string.IsNullOrEmpty(questionPourcentageParts.Result))
                                questionPourcentageParts.Result = "0%";
                            else
                            {
                                double.TryParse(questionPourcentageParts.Result.TrimEnd('%'),
                                    out pourcentagePartsDetenues);
                                questionPourcentageParts.Result = pourcentagePartsDetenues.ToString("0\\%");
                            }


                            if (pourcentagePartsDetenues > 99 || pourcentagePartsDetenues <= 0)
                            {
                                questionPourcentageParts.EnErreur = true;
                                questionPourcentageParts.Error = "La valeur doit être comprise entre 1 et 99%";
                            }
                            else

                                questionPourcentageParts.EnErreur = false;

                            // The sum error is put on the household-member field, not on this one.
                            // For example a director at 60 and a member at 50 make 110, which is
                            // over 100 and marked; a member at 40 makes exactly 100, which is
                            // accepted and clears the mark.
                            if (questionPourcentagePartsConjoint != null)
                            {
                                if (partsDetenusParMembreDuFoyerFiscal + pourcentagePartsDetenues > 100)
                                {
                                    questionPourcentagePartsConjoint.Error =
                                        "La somme des pourcentages ne doit pas dépasser 100%";
                                    questionPourcentagePartsConjoint.EnErreur = true;
                                }
                                else
                                {
                                    questionPourcentagePartsConjoint.EnErreur = false;
                                }
                            }

                            situationEnCours.StatutSocialChoisi = StatutSocial.Salarie;
                            situationEnCours.PoucentagePartsDetenues = pourcentagePartsDetenues.ToString("0\\%");
                            SaveReponseInSituation(472, pourcentagePartsDetenues.ToString("0\\%"), situationEnCours);

                            #endregion

                            // Only answers that already exist are zeroed; missing ones are not
                            // created.
                            if (reponse473 != null)
                            {
                                reponse473.Valeur = "0";
                            }

                            if (reponse474 != null)
                            {
                                reponse474.Valeur = "0";
                            }

                            if (reponse1966 != null)
                            {
                                reponse1966.Valeur = "0";
                            }
                        }

                        break;
                    // SARL and SELARL use the same parsing and 1 to 99 range check, and then the
                    // share decides the status. At 50 or less the status is Salarie and the
                    // share goes to answer 474; above 50 it is TNS and goes to answer 473. For
                    // example 50 gives Salarie with 474 = "50", and 51 gives TNS with 473 =
                    // "51". Only one of 473 and 474 is written per call; the other keeps its
                    // earlier value.
                    case EFORME_JURIDIQUE.SARL:
                    case EFORME_JURIDIQUE.SELARL:
                        if (questionCaseAcocher != null)
                        {
                            // An empty field becomes "0%", which parses to 0 and is marked as out
                            // of range below.
                            if (string.IsNullOrEmpty(questionCaseAcocher.Result))
                            {
                                questionCaseAcocher.Result = "0%";
                            }


                            double pourcentagePartsDetenuesSarl = 0;
                            if (questionCaseAcocher.Result.TrimEnd('%') == null)
                            {
                                questionCaseAcocher.Result = "0%";
                            }
                            else
                            {
                                double.TryParse(questionCaseAcocher.Result.TrimEnd('%'), out pourcentagePartsDetenuesSarl);
                                questionCaseAcocher.Result = pourcentagePartsDetenuesSarl.ToString("0\\%");
                            }

                            // Same range rule as the SA/SAS/SELAFA/SELAS branch: the value 0,
                            // anything unreadable, and anything above 99 are marked.
                            if (pourcentagePartsDetenuesSarl > 99 || pourcentagePartsDetenuesSarl <= 0)
                            {
                                questionCaseAcocher.EnErreur = true;
                                questionCaseAcocher.Error = "La valeur doit être comprise entre 1 et 99%";
                            }
                            else
                            {
                                questionCaseAcocher.EnErreur = false;
                            }



                            // The household-member check for SARL-type forms uses a longer message
                            // but the same rule: director plus member must not exceed 100.
                            if (questionPourcentagePartsConjoint != null)
                            {
                                if (partsDetenusParMembreDuFoyerFiscal + pourcentagePartsDetenuesSarl > 100)
                                {
                                    questionPourcentagePartsConjoint.Error =
                                        "Le pourcentage de part détenues par le dirigeant + celui d'un autre membre du foyer fiscal ne doit pas dépasser 100%";
                                    questionPourcentagePartsConjoint.EnErreur = true;
                                }
                                else
                                {
                                    questionPourcentagePartsConjoint.EnErreur = false;
                                }
                            }

                            if (pourcentagePartsDetenuesSarl <= 50)
                            {
                                situationEnCours.StatutSocialChoisi = StatutSocial.Salarie;

                                SaveReponseInSituation(474, pourcentagePartsDetenuesSarl.ToString("0\\%"), situationEnCours);
                            }
                            else
                            {
                                situationEnCours.StatutSocialChoisi = StatutSocial.TNS;

                                SaveReponseInSituation(473, pourcentagePartsDetenuesSarl.ToString("0\\%"), situationEnCours);
                            }


                            // PoucentagePartsDetenues takes the reformatted control text with its
                            // sign, such as "51%", while answer 1966 is stored without it.
                            situationEnCours.PoucentagePartsDetenues = questionCaseAcocher.Result;
                            SaveReponseInSituation(1966, pourcentagePartsDetenuesSarl.ToString("0\\%"), situationEnCours);
                        }

                        break;
                }


                // Runs after every form branch, including EI and forms that match no case. Answer
                // 145 therefore always reflects StatutSocialChoisi, stored as the enum's integer
                // value: it is formatted with the escaped percent and then stripped of the sign by
                // SaveReponseInSituation. When no case matched, the status keeps whatever value it
                // had before.
                SaveReponseInSituation(145,
                    Convert.ToInt32(situationEnCours.StatutSocialChoisi).ToString("0\\%"), situationEnCours);
            }
        }

        /// <summary>
        /// Sets the width, icons and editability of share fields 1966 and 472 for the current form.
        /// The width applies to any saved situation (Id not 0). Icons and editability change only
        /// when the tax regime's Libelle is exactly "IS". The SARL case reads the percentage text
        /// that AffichagePart normalises, so it expects that method to have run first. EstCoGerance
        /// defaults to false, so the SARL marking appears only when the caller asks for it.
        /// </summary>
        public static void StyleControleAffichagePart(List<QuestionBase> LesQuestions, Situation situationEnCours, bool EstCoGerance = false)
        {
           

            var questionCaseAcocher =
                (QuestionNumerique) LesQuestions.FirstOrDefault(q => q.QuestionId == 1966);
            var questionPourcentageParts =
                (QuestionNumerique) LesQuestions.FirstOrDefault(q => q.QuestionId == 472);

            if (situationEnCours.Id != 0)
            {
                if (questionCaseAcocher != null)
                    questionCaseAcocher.WidthTextLibelle = 450;
                if (questionPourcentageParts != null)
                    questionPourcentageParts.WidthTextLibelle = 450;
            }

            if (situationEnCours.RegimeFiscalChoisi != null && situationEnCours.RegimeFiscalChoisi.Libelle == "IS")
                switch (
                    (EFORME_JURIDIQUE) Enum.Parse(typeof(EFORME_JURIDIQUE),
                        situationEnCours.FormeJuridiqueChoisie.Acronyme))
                {
                    // Single-owner forms have their share fixed at 100% by AffichagePart, so both
                    // fields are locked read-only and given the same IconeInformation glyph and
                    // color; only field 1966 also loses its border color.
                    case EFORME_JURIDIQUE.SASU:
                    case EFORME_JURIDIQUE.EURL:
                    case EFORME_JURIDIQUE.SELARLU:
                        if (questionCaseAcocher != null)
                        {
                            questionCaseAcocher.IconeInformation = "\uf30d";
                            questionCaseAcocher.ForegroundIcone = "#FEEA85";
                            questionCaseAcocher.EstModifiable = false;
                            questionCaseAcocher.BorderBrushQuestionNumerique = string.Empty;
                        }

                        if (questionPourcentageParts != null)
                        {
                            questionPourcentageParts.IconeInformation = "\uf30d";
                            questionPourcentageParts.ForegroundIcone = "#FEEA85";
                            questionPourcentageParts.EstModifiable = false;
                        }

                        break;
                    // Only field 472 is touched here: it becomes editable and its icon is removed.
                    // Field 1966 keeps whatever styling it had.
                    case EFORME_JURIDIQUE.SA:
                    case EFORME_JURIDIQUE.SAS:
                    case EFORME_JURIDIQUE.SELAFA:
                    case EFORME_JURIDIQUE.SELAS:
                        if (questionPourcentageParts != null)
                        {
                            questionPourcentageParts.IconeInformation = string.Empty;
                            questionPourcentageParts.EstModifiable = true;
                            return;
                        }

                        break;
                    case EFORME_JURIDIQUE.SARL:
                    case EFORME_JURIDIQUE.SELARL:
                        // Field 1966 always becomes editable for SARL and SELARL. Its icon and
                        // border then depend on the share and on co-management.
                        if (questionCaseAcocher != null)
                        {
                            questionCaseAcocher.EstModifiable = true;
                            double pourcentagePartsDetenues = 0;
                            if (questionCaseAcocher.Result.TrimEnd('%') == null)
                            {
                                questionCaseAcocher.Result = "0%";
                            }

                            double.TryParse(questionCaseAcocher.Result.TrimEnd('%'), out pourcentagePartsDetenues);
                            // For example, 40% with EstCoGerance true sets the second icon and the
                            // same color on both the icon and the border of 1966. 60%, or 40%
                            // without co-management, clears the icon and the border. TryParse
                            // leaves 0 for unreadable text, which counts as 50 or less.
                            if (pourcentagePartsDetenues <= 50 & EstCoGerance)
                            {
                                questionCaseAcocher.IconeInformation = "\uf071";
                                questionCaseAcocher.ForegroundIcone = "#D88599";
                                questionCaseAcocher.BorderBrushQuestionNumerique = "#D88599";
                            }
                            else
                            {
                                questionCaseAcocher.IconeInformation = string.Empty;
                                questionCaseAcocher.BorderBrushQuestionNumerique = string.Empty;
                            }
                            return;
                        }

                        break;
                }
        }

        //Radio bouton sur l'écran descriptif foyer fiscal activiter Professionnelle
        public static void RemplirReponseQuestionStatutRem(Reponse reponse, QuestionBase controlQuestion,
            Situation situationEnCours, Question question, string codeEcran)
        {
            // Each cast below assumes the control type matches the question's answer type and
            // code. A wrong cast, an unparsable value or an unknown form throws and lands in the
            // catch, which hands the exception to LogHelper and App.InsightHelper and leaves the
            // control as it was. No exception leaves this method.
            try
            {
                // A question without a TypeReponse gets nothing filled.
                if (question.TypeReponse != null)
                    switch (question.TypeReponse.Value)
                    {
                        case Question.ETypeReponse.Liste:
                        case Question.ETypeReponse.CHOIXMULTIPLE:

                            #region Gérer le controle Combobox dans l'écran Statut Rem

                            // The combobox for code 146 is filled only for SELARL, SARL, EURL, EI
                            // and SELARLU; other forms, or no form at all, leave it empty. The
                            // choice whose IdChoice equals the stored value converted to int is
                            // selected, and when none matches SelectedChoice becomes null.
                            if (question.Code == 146)
                            {
                                if (situationEnCours.FormeJuridiqueChoisie == null) return;
                                var formeJuridiqueEnCours = (EFORME_JURIDIQUE)Enum.Parse(typeof(EFORME_JURIDIQUE), situationEnCours.FormeJuridiqueChoisie.Acronyme);
                                if (formeJuridiqueEnCours != EFORME_JURIDIQUE.SELARL &&
                                    formeJuridiqueEnCours != EFORME_JURIDIQUE.SARL &&
                                    formeJuridiqueEnCours != EFORME_JURIDIQUE.EURL &&
                                    formeJuridiqueEnCours != EFORME_JURIDIQUE.EI &&
                                    formeJuridiqueEnCours != EFORME_JURIDIQUE.SELARLU) return;
                                ((QuestionCombobox)controlQuestion).SelectedChoice =
                                    ((QuestionCombobox)controlQuestion).Choices.Cast<Choice>()
                                    .FirstOrDefault(p => p.IdChoice == reponse.Valeur.ConvertStringToInt());
                                return;
                            }

                            #endregion

                            #region Gérer le controle Options dans l'écran FormeJuridiqueFiscale

                            // Code 36 ignores the stored answer and selects the choice whose id
                            // equals the situation's
                            // FormeJuridiqueEtRegimeFiscal.IdFormeJuridique. When that object is
                            // null no id can match, so nothing is selected.
                            if (question.Code == 36)
                            {
                                Choice choiceTrouve = ((QuestionOptions) controlQuestion).Choices.Cast<Choice>()
                                    .FirstOrDefault(p =>
                                        p.IdChoice == situationEnCours.FormeJuridiqueEtRegimeFiscal?.IdFormeJuridique);

                                ((QuestionOptions) controlQuestion).SelectedChoice = choiceTrouve;
                                return;
                            }

                            #endregion

                            ((QuestionOptions) controlQuestion).SelectedChoice =
                                ((QuestionOptions) controlQuestion).Choices.Cast<Choice>()
                                .FirstOrDefault(p => p.IdChoice == reponse.Valeur.ConvertStringToInt());
                            break;
                        // Plain numeric text answers are shown exactly as stored, with no suffix
                        // added.
                        case Question.ETypeReponse.Nombre:
                        case Question.ETypeReponse.REEL:
                        case Question.ETypeReponse.Pourcentage:
                            ((QuestionTextBoxSRem) controlQuestion).Result = reponse.Valeur;
                            break;
                        case Question.ETypeReponse.Numerique:

                            #region Gérer le controle TextBoxValeurMonetaire dans l'écran StatutRem
                            // Parsed once for every numeric code, including codes that never use
                            // it. When the situation has no form, Enum.Parse receives null and
                            // throws; the catch below handles it, so no numeric control is filled.
                            var forme =
                                (EFORME_JURIDIQUE) Enum.Parse(typeof(EFORME_JURIDIQUE),
                                    situationEnCours?.FormeJuridiqueChoisie?.Acronyme);

                            // Field 1966 is filled only for SARL, SELARL, EURL and SELARLU. Its
                            // value comes from the situation's PoucentagePartsDetenues rather than
                            // from the stored answer, and a percent sign is added when missing.
                            if (question.Code == 1966)
                            {
                                if (forme != EFORME_JURIDIQUE.SELARL && forme != EFORME_JURIDIQUE.SARL &&
                                    forme != EFORME_JURIDIQUE.EURL&& forme != EFORME_JURIDIQUE.SELARLU)
                                    return;
                                ((QuestionNumerique) controlQuestion).Result = situationEnCours.PoucentagePartsDetenues;
                                ApplyPercentSiAbsent(controlQuestion);
                                return;
                            }


                            // Field 472 follows the same rule for SASU, SA, SAS, SELAS and SELAFA.
                            if (question.Code == 472)
                            {
                                if (forme != EFORME_JURIDIQUE.SASU && forme != EFORME_JURIDIQUE.SA &&
                                    forme != EFORME_JURIDIQUE.SAS && forme != EFORME_JURIDIQUE.SELAS &&
                                    forme != EFORME_JURIDIQUE.SELAFA) return;

                                ((QuestionNumerique) controlQuestion).Result = situationEnCours.PoucentagePartsDetenues;
                                ApplyPercentSiAbsent(controlQuestion);
                                return;
                            }

                            // These codes are shown exactly as stored, without a percent sign.
                            if (question.Code == 985 ||
                                question.Code == 986 ||
                                question.Code == 562 ||
                                question.Code == 563 ||
                                question.Code == 563 ||
                                question.Code == 1978 ||
                                question.Code == 450
                            )
                            {
                                ((QuestionNumerique) controlQuestion).Result = reponse.Valeur;
                                return;
                            }
                            // Code 673 takes the stored answer, which SaveReponseInSituation keeps
                            // without its sign, so the percent sign is put back for display.
                            if (question.Code == 673)
                            {
                                ((QuestionNumerique)controlQuestion).Result = reponse.Valeur;
                                ApplyPercentSiAbsent(controlQuestion);
                                return;
                            }

                            ((QuestionTextBoxSRem) controlQuestion).Result = reponse.Valeur;

                            #endregion

                            break;
                        case Question.ETypeReponse.Booleen:

                            // On the "StatutRem_FiscDir" screen a boolean is a checkbox that takes
                            // the raw value. On other screens it is a choice list matched with
                            // int.Parse, which throws on non-numeric text such as "oui"; the catch
                            // below handles that.
                            if (codeEcran == "StatutRem_FiscDir")
                                ((QuestionCaseACocher) controlQuestion).Result = reponse.Valeur;
                            else
                                ((QuestionChoices) controlQuestion).SelectedChoice =
                                    ((QuestionChoices) controlQuestion).Choices.Cast<Choice>()
                                    .FirstOrDefault(p => p.IdChoice == int.Parse(reponse.Valeur));
                            break;

                        case Question.ETypeReponse.Oui_Non:

                            // Codes 630 and 631 are toggle switches on every screen. On
                            // "StatutREM_CotDir" other yes/no questions are checkboxes, and
                            // elsewhere they are option lists matched with int.Parse.
                            if (question.Code == 630 || question.Code == 631)
                                ((QuestionToggleSwitch) controlQuestion).Result = reponse.Valeur;
                            else if (codeEcran == "StatutREM_CotDir")
                                ((QuestionCaseACocher) controlQuestion).Result = reponse.Valeur;
                            else
                                ((QuestionOptions) controlQuestion).SelectedChoice =
                                    ((QuestionOptions) controlQuestion).Choices.Cast<Choice>()
                                    .FirstOrDefault(p => p.IdChoice == int.Parse(reponse.Valeur));
                            break;

                        case Question.ETypeReponse.Switch:

                            ((QuestionToggleSwitch) controlQuestion).Result = reponse.Valeur;
                            break;
                    }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Adds a percent sign when it is missing: "25" becomes "25%", and "25%" is left unchanged.
        /// It reads and writes through QuestionNumerique, so callers must pass that control type.
        /// </summary>
        private static void ApplyPercentSiAbsent(QuestionBase controlQuestion)
        {
            var result = ((QuestionNumerique)controlQuestion).Result;

            if (!result.EndsWith("%"))
            {
                ((QuestionNumerique)controlQuestion).Result = result + "%";
            }
        }

        /// <summary>
        /// Saves the study through the data service without any calculation and returns the
        /// service's result.
        /// </summary>
        public static async Task<bool> Sauvegarder(EtudeSrem etude, IDataService dataService)
        {
            var estSauvegarder = await dataService.SauvegarderEtudeSRem2(etude);
            return estSauvegarder;
        }

        /// <summary>
        /// Saves the study, runs the remote calculation, and only when both report success stores
        /// the PASS amount and the result tables. The study is saved before Calculer runs, so what
        /// the calculation writes onto it is persisted only by the two later saves; if either flag
        /// is false those saves are skipped and the method returns false. contrainteRemuneration
        /// must have a value: .Value on an empty nullable throws, and that exception is logged and
        /// rethrown like any other failure.
        /// </summary>
        public static async Task<bool> CalculEtSauvegarde(EtudeSrem etude, IWebDataService _webDataService, IDataService dataService, EContrainteRemuneration? contrainteRemuneration)
        {
            var estSauvegarder = false;
            var estCalculer = false;
            var estCalculEtSauvegarde = false;

            try
            {
                // Set before the save so that the stored study records the synthesis screen as the
                // last one saved.
                etude.DernierEcransSauvegarder = "StatutRem_Synthese";
                estSauvegarder = await dataService.SauvegarderEtudeSRem2(etude);
                estCalculer = await Calculer(etude, dataService, _webDataService, contrainteRemuneration.Value);
                if (estSauvegarder && estCalculer)
                {
                    // MontantPass is filled by Calculer from the service's reference data, so this
                    // call relies on Calculer having run just before.
                    await dataService.SauvegarderPass(etude.Id, etude.MontantPass.Value);
                    await dataService.SauvegarderTableauEtResultatStatutRem(etude);
                    estCalculEtSauvegarde = true;
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageInfo("Erreur dans la méthode Sauvegarder StatutRemHelper");
                LogHelper.MessageError(ex);
                throw;
            }

            return estCalculEtSauvegarde;
        }

        /// <summary>
        /// Builds the request from the current client (NavigationService.Instance.ClientEnCours),
        /// the study and the given hypothesis, and returns the number the service sends back.
        /// </summary>
        public static async Task<double> ObtenirRemunerationTNS(EtudeSrem etude, IDataService dataService,
            IWebDataService webDataService, Hypothese hypothese)
        {
            var calculStatutRemJsonFormatter =
                new CalculStatutRemJsonFormatter(dataService,NavigationService.Instance.ClientEnCours, etude, hypothese);
            var estTrouver = await webDataService.CalculerRemunerationTNS(calculStatutRemJsonFormatter);

            return estTrouver;
        }

        /// <summary>
        /// Before building the request, adds default answers for 482 ("oui"), 483 ("1,5") and 647
        /// ("oui") only when they are absent, so existing answers are kept. The added answers stay
        /// in the caller's hypothesis after the call. selarlMajoritaire chooses the endpoint
        /// setting: StatutRemCalculerSalaireSELARL when true, StatutRemuCalculerSalaire otherwise.
        /// The same request is sent in both cases.
        /// </summary>
        public static async Task<double> ObtenirSalaire(EtudeSrem etude, IDataService dataService,
            IWebDataService webDataService, Hypothese hypothese, bool selarlMajoritaire)
        {
            if (hypothese.Reponses.FirstOrDefault(p => p.CodeQuestion == 482) == null)
            {
                hypothese.Reponses.Add(new ReponseHypothese(482, "oui"));
            }

            if (hypothese.Reponses.FirstOrDefault(p => p.CodeQuestion == 483) == null)
            {
                hypothese.Reponses.Add(new ReponseHypothese(483, "1,5"));
            }

            if (hypothese.Reponses.FirstOrDefault(p => p.CodeQuestion == 647) == null)
            {
                hypothese.Reponses.Add(new ReponseHypothese(647, "oui"));
            }

            var calculStatutRemJsonFormatter =
                new CalculStatutRemJsonFormatter(dataService, NavigationService.Instance.ClientEnCours, etude, hypothese);

            if (selarlMajoritaire)
            {
                var estTrouverSELARL = await webDataService.CalculerSalaire(calculStatutRemJsonFormatter, TortaTix.Wpf.Properties.Settings.Default.StatutRemCalculerSalaireSELARL);
                return estTrouverSELARL;
            }
            var estTrouver = await webDataService.CalculerSalaire(calculStatutRemJsonFormatter, TortaTix.Wpf.Properties.Settings.Default.StatutRemuCalculerSalaire);
            return estTrouver;
        }
        /// <summary>
        /// Adds the same defaults as ObtenirSalaire, also into the caller's hypothesis, and then
        /// calls CalculerSalaireEIIR, which has no endpoint choice.
        /// </summary>
        public static async Task<double> ObtenirSalaireEIIR(EtudeSrem etude, IDataService dataService,
            IWebDataService webDataService, Hypothese hypothese)
        {
            if (hypothese.Reponses.FirstOrDefault(p => p.CodeQuestion == 482) == null)
            {
                hypothese.Reponses.Add(new ReponseHypothese(482, "oui"));
            }

            if (hypothese.Reponses.FirstOrDefault(p => p.CodeQuestion == 483) == null)
            {
                hypothese.Reponses.Add(new ReponseHypothese(483, "1,5"));
            }

            if (hypothese.Reponses.FirstOrDefault(p => p.CodeQuestion == 647) == null)
            {
                hypothese.Reponses.Add(new ReponseHypothese(647, "oui"));
            }

            var calculStatutRemJsonFormatter =
                new CalculStatutRemJsonFormatter(dataService, NavigationService.Instance.ClientEnCours, etude, hypothese);
            var estTrouver = await webDataService.CalculerSalaireEIIR(calculStatutRemJsonFormatter);
            return estTrouver;
        }

        /// <summary>
        /// Sends the whole study and the pay constraint to the remote service and copies the
        /// response onto the study: the report tables, the PASS amount and one result for each
        /// situation type. Existing result lists are replaced, not appended to. Any exception is
        /// logged and rethrown so that CalculEtSauvegarde sees it.
        /// </summary>
        public static async Task<bool> Calculer(EtudeSrem etude, IDataService dataService, IWebDataService _webDataService, EContrainteRemuneration contrainte)
        {
            bool estCalculer = false;

            try
            {

                CancellationTokenSource cts = new CancellationTokenSource();
                var calculStatutRemJsonFormatter =
                    new CalculStatutRemJsonFormatter(NavigationService.Instance.ClientEnCours, etude, contrainte, dataService);
                var rep =
                    await _webDataService.CalculStatutRem(calculStatutRemJsonFormatter, cts.Token);

                etude.TableauRapports = rep.TableauRapport;

                // int.Parse throws on a missing PASS key or on non-integer text. This happens
                // after TableauRapports has already been replaced but before any situation result
                // is written, so the study is left partly updated.
                etude.MontantPass = int.Parse(rep.DonneesReference[StatutRemConstant.PASS]);

                foreach (var resultatHypothese in rep.ResultatStatutRem)
                {
                    // Each entry becomes one ResultatHypothese holding its rubriques. Every case
                    // assigns a new one-item list, so when the response holds two entries of the
                    // same type, the later one wins.
                    ResultatHypothese re = new ResultatHypothese();
                    re.Rubrique = resultatHypothese.Rubriques;
                    switch (resultatHypothese.TypeSituation)
                    {
                        // The actual and compared situations are kept; only the result list of
                        // their current hypothesis is replaced.
                        case ResultatStatutRem.ETypesSituation.ACTUELLE:
                            etude.SituationActuelle.HypotheseEnCours.ResultatHypothese = new List<ResultatHypothese>()
                                { re };
                            break;
                        case ResultatStatutRem.ETypesSituation.COMPAREE:
                            etude.SituationComparee.HypotheseEnCours.ResultatHypothese = new List<ResultatHypothese>()
                                { re };
                            break;
                        case ResultatStatutRem.ETypesSituation.OPTIMISEE:


                            // The optimised situation is rebuilt on each calculation from the
                            // actual situation's form, regime, shares and status fields, with a
                            // new empty Hypothese. No answers are carried over, and the actual
                            // situation's own hypothesis is left untouched.
                            etude.SituationOptimisee = new Situation()
                            {
                                EstCoGerance = etude.SituationActuelle.EstCoGerance,
                                FormeJuridiqueChoisie = etude.SituationActuelle.FormeJuridiqueChoisie,
                                FormeJuridiqueEtFiscalText = etude.SituationActuelle.FormeJuridiqueEtFiscalText,
                                FormeJuridiqueEtRegimeFiscal = etude.SituationActuelle.FormeJuridiqueEtRegimeFiscal,
                                FormeJuridiqueTypeReponseList = etude.SituationActuelle.FormeJuridiqueTypeReponseList,
                                RegimeFiscalChoisi = etude.SituationActuelle.RegimeFiscalChoisi,
                                PoucentagePartsDetenues = etude.SituationActuelle.PoucentagePartsDetenues,
                                StatutSocialChoisi = etude.SituationActuelle.StatutSocialChoisi,
                                RegimeAffiliationTNS = etude.SituationActuelle.RegimeAffiliationTNS,
                                StatutSocialLibelle = etude.SituationActuelle.StatutSocialLibelle,
                                HypotheseEnCours = new Hypothese()
                            };

                            etude.SituationOptimisee.HypotheseEnCours.TypeSituation =
                                ResultatStatutRem.ETypesSituation.OPTIMISEE;


                            etude.SituationOptimisee.HypotheseEnCours.ResultatHypothese = new List<ResultatHypothese>()
                                { re };

                            etude.SituationOptimisee.HypotheseEnCours.PointsRemarquables = new List<PointRemarquable>();
                            // Each key and value pair from the service becomes one
                            // PointRemarquable, keyed by pay type.
                            foreach (var pointRemarquable in resultatHypothese.PointsRemarquables)
                            {
                                var pointRemarquableviewDesign = new PointRemarquable()
                                {
                                    TypeRemuneration = pointRemarquable.Key,
                                    PointOptimum = pointRemarquable.Value
                                };
                                etude.SituationOptimisee.HypotheseEnCours.PointsRemarquables.Add(
                                    pointRemarquableviewDesign);
                            }

                            // The extra optimum point uses the REVENU_DISPONIBLE and DIVIDENDE
                            // rubriques of whatever result the actual situation holds at this
                            // moment. They match this response only when the ACTUELLE entry came
                            // earlier in the loop. When there is no result or a rubrique is
                            // absent, the value stays 0.
                            var revenuDisponible = 0d;
                            var dividende = 0d;

                            if (etude?.SituationActuelle?.HypotheseEnCours?.ResultatHypothese?.Any() == true)
                            {
                                var rubDispo = etude.SituationActuelle.HypotheseEnCours.ResultatHypothese
                                    .First().Rubrique.FirstOrDefault(rub => rub.Id == RubConstant.REVENU_DISPONIBLE);

                                if (rubDispo != null)
                                {
                                    revenuDisponible = rubDispo.Valeur.ConvertStringToDouble();
                                }

                                var rubDividende = etude.SituationActuelle.HypotheseEnCours.ResultatHypothese
                                    .First().Rubrique.FirstOrDefault(rub => rub.Id == RubConstant.DIVIDENDE);

                                if (rubDividende != null)
                                {
                                    dividende = rubDividende.Valeur.ConvertStringToDouble();
                                }

                            }

                            var pointRemarquableView = new PointRemarquable()
                            {
                                TypeRemuneration =
                                    ResultatStatutRem.ETYPE_REMUNERATION.POINT_REVENU_DISPONIBLE_OPTIMUM,
                                PointOptimum = new PointOptimum()
                                {
                                    Dividendes = ObjectToDoubleConverter.TryConvertToDouble(dividende),
                                    RevenuDisponible = ObjectToDoubleConverter.TryConvertToDouble(revenuDisponible)
                                }
                            };

                            // Added after the service's own points, so it is always the last entry
                            // in the list.
                            etude.SituationOptimisee.HypotheseEnCours.PointsRemarquables.Add(pointRemarquableView);
                            etude.SituationOptimisee.HypotheseEnCours.PointsRevenuDisponible =
                                new List<PointRevenuDisponible>();
                            // Each point from the service is wrapped as it is into a
                            // PointRevenuDisponible.
                            foreach (var revenu in resultatHypothese.PointsRevenuDisponible)
                            {
                                var revenuViewDesign = new PointRevenuDisponible()
                                {
                                    PointOptimum = revenu
                                };

                                etude.SituationOptimisee.HypotheseEnCours.PointsRevenuDisponible.Add(revenuViewDesign)
                                    ;
                            }

                            break;

                        // Built from the compared situation in the same way as the optimised one,
                        // but it receives only the result list, with no points.
                        case ResultatStatutRem.ETypesSituation.COMPAREEOPTIMISEE:
                            etude.SituationCompareeOptimisee = new Situation()
                            {
                                EstCoGerance = etude.SituationComparee.EstCoGerance,
                                FormeJuridiqueChoisie = etude.SituationComparee.FormeJuridiqueChoisie,
                                FormeJuridiqueEtFiscalText = etude.SituationComparee.FormeJuridiqueEtFiscalText,
                                FormeJuridiqueEtRegimeFiscal = etude.SituationComparee.FormeJuridiqueEtRegimeFiscal,
                                FormeJuridiqueTypeReponseList = etude.SituationComparee.FormeJuridiqueTypeReponseList,
                                RegimeFiscalChoisi = etude.SituationComparee.RegimeFiscalChoisi,
                                PoucentagePartsDetenues = etude.SituationComparee.PoucentagePartsDetenues,
                                StatutSocialChoisi = etude.SituationComparee.StatutSocialChoisi,
                                RegimeAffiliationTNS = etude.SituationComparee.RegimeAffiliationTNS,
                                StatutSocialLibelle = etude.SituationComparee.StatutSocialLibelle,
                                HypotheseEnCours = new Hypothese()
                            };

                            etude.SituationCompareeOptimisee.HypotheseEnCours.TypeSituation =
                                ResultatStatutRem.ETypesSituation.COMPAREEOPTIMISEE;
                            etude.SituationCompareeOptimisee.HypotheseEnCours.ResultatHypothese =
                                new List<ResultatHypothese>() { re };

                            break;
                    }
                }

                // True whenever the service returned a response; a response with no situation
                // entries still counts as computed.
                estCalculer = rep != null;
            }
            catch (Exception ex)
            {
                LogHelper.MessageInfo("Erreur dans la méthode Calculer StatutRemHelper");
                LogHelper.MessageError(ex);
                throw;
            }

            return estCalculer;
        }

        /// <summary>
        /// Writes one answer into the situation's current hypothesis, updating the first answer
        /// with that code or adding a new one. The value is normalised first: a trailing € is
        /// removed, then a trailing %, then surrounding spaces. For example "60 %" becomes "60" and
        /// "1 500 €" becomes "1 500". Failures are only passed to App.InsightHelper and then
        /// dropped; for instance a null value makes Any throw, and the answer is left unchanged.
        /// </summary>
        public static void SaveReponseInSituation(int codeQuestion, string reponseValue, Situation situation)
        {
            try
            {
                // The code is widened to long before it is compared with CodeQuestion.
                var questionCode = Convert.ToInt64(codeQuestion);

                var question = situation.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == questionCode);

                //retire un caractére s'il se présente à la fin d'une valeur de type € ou %
                if (reponseValue.Any(c => c == '€'))
                {
                    reponseValue = reponseValue.TrimEnd('€');
                }

                // Only trailing signs are removed, and € goes first, so "12%€" ends up as "12".
                if (reponseValue.Any(c => c == '%'))
                {
                    reponseValue = reponseValue.TrimEnd('%');
                }

                reponseValue = reponseValue.Trim();

                // When duplicates exist only the first is updated. When no answer exists one is
                // added, so repeated calls keep updating that same entry.
                if (question == null)
                {
                    question = new ReponseHypothese() { CodeQuestion = codeQuestion };
                    situation.HypotheseEnCours.Reponses.Add(question);
                }

                question.Valeur = reponseValue;
            }
            catch (Exception ex)
            {
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }


        /// <summary>
        /// Removes every answer with the given code, duplicates included; when none match, the list
        /// is left unchanged.
        /// </summary>
        public static void RemoveReponse(int codeQuestion, Situation situationToRemove)
        {
            var listeReponses = situationToRemove.HypotheseEnCours.Reponses.Where(rep => rep.CodeQuestion == codeQuestion);
            if (listeReponses != null && listeReponses.Any())
            {
                foreach (var reponse in listeReponses.ToList()) // toList pour permettre la suppression
                {
                    situationToRemove.HypotheseEnCours.Reponses.Remove(reponse);
                }
            }
        }
    }
}
