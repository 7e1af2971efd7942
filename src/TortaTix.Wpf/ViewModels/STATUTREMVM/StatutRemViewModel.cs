/*
 * Restores a saved status-and-pay study into its view model and sets up the step navigation around
 * it. OnNavigateTo takes the study passed as the navigation parameter and, for a study already
 * saved, rebuilds each of its situations from stored answers through
 * RemplirSituationCompareeEtActuel. It then hands over to CheminDeFer, which registers the base
 * steps, adds the later steps through CompleteCheminDeFer, picks the resume step through
 * DernierEcranEnregister and styles the shared title bar. The study is held in Item, and the
 * client-file command reads it again when invoked. OuvrirPopUp is a separate helper that shows a
 * two-choice popup over a dimmed window.
 */
using TortaTix.Wpf.Views.UserControls.ucStatutRem;
using Welvovo.Model.STATUTREM;
using System;
using System.Linq;
using MvvmDialogs;
using TortaTix.Wpf.Services.Interfaces;
using System.Windows.Input;
using Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur;
using Newtonsoft.Json;
using Welvovo.Model.Entity;
using Welvovo.Controls.Base.Extensions;
using System.Windows;
using Microsoft.ApplicationInsights.DataContracts;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using CommunityToolkit.Mvvm.Input;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model.STATUTREM;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    public class StatutRemViewModel : CheminDeFerViewModel<EtudeSrem>
    {
        private readonly IDataService _dataService;
        /// <summary>
        /// Created lazily on the first read of GoFicheClientCommand, so the same command instance
        /// is handed to the title bar on every visit.
        /// </summary>
        private RelayCommand _goFicheClientCommand;

        public const string BrancheChoisiePropertyName = "BrancheChoisie";

        private string _brancheChoisie = string.Empty;

        public string BrancheChoisie
        {
            get
            {
                return _brancheChoisie;
            }

            set
            {
                // Equal values return early, so PropertyChanged is raised only on a real change;
                // assigning the same text twice notifies once.
                if (_brancheChoisie == value)
                {
                    return;
                }

                _brancheChoisie = value;
                RaisePropertyChanged(BrancheChoisiePropertyName);
            }
        }

        public RelayCommand GoFicheClientCommand
        {
            get
            {
                return _goFicheClientCommand
                    ?? (_goFicheClientCommand = new RelayCommand(ExecuteGoFicheClientCommand));
            }
        }

        /// <summary>
        /// Opens the file of the study's client. The flag passed along is true when the study has
        /// no hypothesis list or at most one hypothesis, and false from two upward: a count of 1
        /// gives true, a count of 2 gives false.
        /// </summary>
        private void ExecuteGoFicheClientCommand()
        {
            bool boolHypothese = true;
            if (Item.Hypothese != null && Item.Hypothese.Count > 1)
            {
                boolHypothese = false;
            }

            // The client is fetched by the study's IdClient at the moment the command runs, not
            // taken from the navigation state set when the screen opened.
            Client client = _dataService.GetClient(Item.IdClient);

            Service.GoFicheClient(_dataService, boolHypothese, client);
        }

        /// <summary>
        /// The dialog service goes to the base navigation view model; the data service is kept for
        /// client, rubric and legal-form lookups.
        /// </summary>
        public StatutRemViewModel(IDialogService dialogService, IDataService dataService) : base(dialogService)
        {
            _dataService = dataService;
        }

        /// <summary>
        /// Only a parameter of type EtudeSrem is handled; anything else is logged, and neither the
        /// situations nor the navigation steps are built.
        /// </summary>
        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            EtudeSrem etudeSrem = argument.Parameter as EtudeSrem;

            if (etudeSrem != null)
            {
                Item = etudeSrem;

                // A study with Id 0 has not been saved yet, so there are no stored answers to
                // restore and only the navigation is built.
                if (Item.Id != 0)
                {
                    RemplirSituationCompareeEtActuel(etudeSrem.SituationActuelle);
                    // Each optimised situation is filled with the answers of the situation it
                    // derives from, current for the optimised one and compared for the
                    // compared-optimised one, rather than with its own; a hypothesis Id of 0 means
                    // that situation was never entered, and it is skipped.
                    if (etudeSrem.SituationOptimisee.HypotheseEnCours.Id != 0)
                    {
                        RemplirSituationCompareeEtActuel(etudeSrem.SituationOptimisee, etudeSrem.SituationActuelle.HypotheseEnCours.Reponses.ToList());
                    }
                    // The comparison flag follows the compared hypothesis alone: a non-zero Id
                    // turns it on and zero turns it off, overriding any value the study carried.
                    if (etudeSrem.SituationComparee.HypotheseEnCours.Id != 0)
                    {
                        RemplirSituationCompareeEtActuel(etudeSrem.SituationComparee);
                        Item.EstAvecComparaison = true;
                    }
                    else
                    {
                        Item.EstAvecComparaison = false;
                    }
                    if (etudeSrem.SituationCompareeOptimisee.HypotheseEnCours.Id != 0)
                    {
                        RemplirSituationCompareeEtActuel(etudeSrem.SituationCompareeOptimisee, etudeSrem.SituationComparee.HypotheseEnCours.Reponses.ToList());
                    }
                }
                CheminDeFer(argument);
            }
            else
            {
                LogHelper.MessageInfo(String.Format("Erreur dans StatutRemViewModel.cs : OnNavigateTo, Ceci n'est pas une étude Statut Rem"));
            }
        }
        /// <summary>
        /// Registers the steps, resumes the study and styles the title bar, with a wait cursor
        /// shown throughout. Any exception in these steps is logged and tracked as non-fatal, and
        /// the finally block always clears the cursor, even after an exception.
        /// </summary>
        public void CheminDeFer(NavigationEventArgs argument)
        {
            try
            {
                Mouse.OverrideCursor = Cursors.Wait;

                if (argument.Parameter is EtudeSrem etudeSrem)
                {
                    NavigationService.Instance.MissionCourante = EMission.SREM;
                    Item = etudeSrem;
                    // The client is read from the data service's cached list by the study's
                    // IdClient; if this lookup throws, every later step in the try block is
                    // skipped and only the catch and finally run.
                    var client = _dataService.ListeClientsWithEtudes[etudeSrem.IdClient];

                    // With a null first name, the displayed name is a space followed by the last
                    // name.
                    NavigationService.Instance.NomClient = client.Prenom?.FirstCharToUpper() + " " + client.Nom.FirstCharToUpper();

                    // The four base steps are registered on every call, for a new or a saved
                    // study, before the later steps that depend on the saved state.
                    RegisterViewModel(ViewModelLocator.StatutRemStatutDirigeantVM, false, "Statut et forme" + Environment.NewLine + "juridique");
                    RegisterViewModel(ViewModelLocator.StatutRemRemuDirVM, false, "Rémunération" + Environment.NewLine + "du dirigeant");
                    RegisterViewModel(ViewModelLocator.StatutRemCotisationDirVM, false, "Calcul des cotisations" + Environment.NewLine + "du dirigeant");
                    RegisterViewModel(ViewModelLocator.StatutRemEntrepriseEtFiscaliteVM, false, "Entreprise" + Environment.NewLine + "et fiscalité");
                    

                    // A saved study gets its later steps; a new one instead has its current
                    // hypothesis marked as the Actuelle situation type before anything is entered.
                    if (Item.Id != 0)
                    {
                        CompleteCheminDeFer();

                    }
                    else
                    {
                        etudeSrem.SituationActuelle.HypotheseEnCours.TypeSituation = Welvovo.Model.Entity.ResultatStatutRem.ETypesSituation.ACTUELLE;
                    }
                    // Closes the loading popup synchronously on the UI dispatcher at Render
                    // priority, before the start step is chosen.
                    Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Render, new Action(() =>
                    {
                        ViewModelLocator.PopupChargementVM.Close();
                    }));

                    DernierEcranEnregister();

                    NavigationService.Instance.ClientEnCours = client;

                    // Each opening counts once as a metric and once as an event in Application
                    // Insights.
                    App.InsightHelper.TrackMetric("StatutRem", "OuvertureStatutRem", 1);
                    App.InsightHelper.TrackEvent(new EventTelemetry($"StatutRemViewModel/OuvertureStatutRem"), 0);
                }

                // The base navigation runs even when the parameter is not a study, and the
                // title-bar settings below are applied in both cases.
                base.OnNavigateTo(argument);

                var colorBrush = (SolidColorBrush)Application.Current.Resources["textPrimaryGreen"];
                NavigationService.Instance.UpdateTitleForeground(colorBrush);
                NavigationService.Instance.TitreMarginLeft = new Thickness(80.0, 30.0, 0.0, 0.0);
                NavigationService.Instance.TuileFicheClientVisibility = Visibility.Visible;
                NavigationService.Instance.TuileFicheClientBandeauTitreCommand = GoFicheClientCommand;
                NavigationService.Instance.Title = EMission.SREM.GetDescription();
                Service.VisibilityIconSRem = Visibility.Visible;
                NavigationService.Instance.TitleIcon = "\uE02F";
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper?.TrackNonFatalExceptions(ex);
            }
            finally
            {
                Mouse.OverrideCursor = null;
            }
        }

        /// <summary>
        /// Maps the saved last-screen key to the step the study opens on. Keys are matched exactly,
        /// case included, and the keys differ in their casing, so they must be compared as written.
        /// A null, empty or unknown key falls to default and starts at the first step, the same as
        /// "EnCoursDeConstruction".
        /// </summary>
        private void DernierEcranEnregister()
        {
            switch (Item.DernierEcransSauvegarder)
            {
                
                case "EnCoursDeConstruction":
                    RegisterStartStep(typeof(StatutRemStatutDirigeantViewModel));
                    break;
                case "StatutREM_RemuDir_SituationActuelle":
                    RegisterStartStep(typeof(StatutRemRemuDirViewModel));
                    break;
                case "StatutREM_CotDir":
                    RegisterStartStep(typeof(StatutRemCotisationDirViewModel));
                    break;
                case "StatutREM_EntEtFiscalite":
                    RegisterStartStep(typeof(StatutRemEntrepriseEtFiscaliteViewModel));
                    break;
                case "StatutRem_FiscDir":
                    RegisterStartStep(typeof(StatutRemFiscaliteDirigeantViewModel));
                    break;
                case "StatutREM_RecEnv":
                    RegisterStartStep(typeof(StatutRemReconstitutionEnveloppeViewModel));
                    break;
                case "StatutRem_Synthese":
                    RegisterStartStep(typeof(StatutRemSyntheseViewModel));
                    break;
                default:
                    RegisterStartStep(typeof(StatutRemStatutDirigeantViewModel));
                    break;
            }
        }

        public void CompleteCheminDeFer()
        {
            //we suppress the old steps in case we go many times to the client
            UnRegisterViewModel(ViewModelLocator.StatutRemFiscaliteDirigeantVM);
            UnRegisterViewModel(ViewModelLocator.StatutRemReconstitutionEnveloppeVM);
            UnRegisterViewModel(ViewModelLocator.StatutRemSyntheseVM);
            // A null EstSimulationComplete is treated as false, so only an explicit true adds the
            // director-taxation step; both branches then add envelope reconstruction and
            // synthesis, in that order.
            if (Item.EstSimulationComplete != null && Item.EstSimulationComplete.Value)
            {
                RegisterViewModel(ViewModelLocator.StatutRemFiscaliteDirigeantVM, false, "Fiscalité" + Environment.NewLine + "du dirigeant");
                RegisterViewModel(ViewModelLocator.StatutRemReconstitutionEnveloppeVM, false, "Reconstitution" + Environment.NewLine + "de l'enveloppe");
                RegisterViewModel(ViewModelLocator.StatutRemSyntheseVM, false, "Synthèse");
            }
            else
            {
                RegisterViewModel(ViewModelLocator.StatutRemReconstitutionEnveloppeVM, false, "Reconstitution" + Environment.NewLine + "de l'enveloppe");
                RegisterViewModel(ViewModelLocator.StatutRemSyntheseVM, false, "Synthèse");
            }

        }


        /// <summary>
        /// Shows a generic two-choice popup with both buttons labelled CHOISIR and images loaded by
        /// file name from the application's images folder. The popup is attached to the
        /// branch-choice view model when that is the data context, and to the simulation-type view
        /// model for any other context. The window is dimmed before the popup is shown, and its
        /// opacity is reset once AfficherPopup returns.
        /// </summary>
        public void OuvrirPopUp(string imageChoixUn, string imageChoixDeux, string titreChoixUn, string titreChoixDeux, string sousTitreChoixUn, string sousTitreChoixDeux,
            GalaSoft.MvvmLight.ViewModelBase dataContext, bool isEnabledButtonChoixUn, bool isEnabledButtonChoixDeux, string textChoixUn, string textChoixDeux)
        {
            
            PopupChoixGenerique popupChoixGenerique = new PopupChoixGenerique()
            {
                DataContext = dataContext,

                ImageChoixUn = new BitmapImage(new Uri("/TortaTix;component\\images/" + imageChoixUn, UriKind.Relative)),
                ImageChoixDeux = new BitmapImage(new Uri("/TortaTix;component\\images/" + imageChoixDeux, UriKind.Relative)),

                ButtonChoixUn = "CHOISIR",
                ButtonChoixDeux = "CHOISIR",

                IsEnabledButtonChoixUn = isEnabledButtonChoixUn,
                IsEnabledButtonChoixDeux = isEnabledButtonChoixDeux,
            };

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            if (dataContext == ViewModelLocator.PopupChoixBrancheVM)
            {
                ViewModelLocator.PopupChoixBrancheVM.PopupChoix = popupChoixGenerique;
            }
            else
            {
                ViewModelLocator.PopupChoixTypeSimulationVM.PopupChoix = popupChoixGenerique;
            }

            popupChoixGenerique.AfficherPopup(popupChoixGenerique);
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Fills a situation's derived choices from its answers: the rubrics of its first result,
        /// the legal form, the tax regime, the TNS affiliation scheme, the share held and the
        /// social status. Passing reponsesSituation makes the lookups use those answers instead of
        /// the situation's own, while results still come from the situation's own hypothesis. Any
        /// exception, such as a non-numeric Valeur in Int32.Parse, is logged, and fields set before
        /// it stay set.
        /// </summary>
        private void RemplirSituationCompareeEtActuel(Situation situation, System.Collections.Generic.List<ReponseHypothese> reponsesSituation = null)
        {
            try
            {
                System.Collections.Generic.List<ReponseHypothese> reponses = reponsesSituation == null ?
                    situation.HypotheseEnCours.Reponses.ToList() : reponsesSituation;
                // Only the first result receives its rubrics, and its Id must have a value, since
                // Id.Value is read.
                if (situation.HypotheseEnCours.ResultatHypothese.Any())
                {
                    ResultatHypothese element = situation.HypotheseEnCours.ResultatHypothese.FirstOrDefault();
                    element.Rubrique = _dataService.GetRubriques(element.Id.Value);
                }

                // Answer 36 holds a list id that leads first to the legal-form entry and then,
                // through IdFormeJuridique, to the legal form itself.
                ReponseHypothese formeJuridique = reponses.FirstOrDefault(p => p.CodeQuestion== 36);
                if (formeJuridique != null)
                {
                    FormeJuridiqueTypeReponsesList formeJuridiqueTypeReponsesList = _dataService.FormesJuridiquesAvecRegimeFiscauxByIdDeListeFormeJuridique(Int32.Parse(formeJuridique.Valeur));
                    situation.FormeJuridiqueChoisie = _dataService.GetFormeJuridiqueById(formeJuridiqueTypeReponsesList.IdFormeJuridique);
                }

                // This block runs whenever a legal form is set, including one already present on
                // the situation when answer 36 is missing.
                if (situation.FormeJuridiqueChoisie != null)
                {
                    System.Collections.Generic.ICollection<FormeJuridiqueTypeReponsesList> listeRegimeFiscaux = situation.FormeJuridiqueChoisie.FormeJuridiqueTypeReponsesLists;
                    // With one tax regime for the form, that regime is taken directly. With two,
                    // answer 1429 selects the entry whose IdDansLaListeRegimeFiscal matches. With
                    // none or more than two, only the acronym becomes the display text, and the
                    // regime fields are left as they were.
                    if (listeRegimeFiscaux.Count == 1)
                    {
                        situation.FormeJuridiqueEtRegimeFiscal = listeRegimeFiscaux.First();
                        situation.FormeJuridiqueTypeReponseList = situation.FormeJuridiqueEtRegimeFiscal.ObjFormeJuridiqueTypeReponsesList;
                        situation.RegimeFiscalChoisi = situation.FormeJuridiqueEtRegimeFiscal.ObjRegimeFiscalTypeReponsesList;
                        situation.FormeJuridiqueEtFiscalText = situation.FormeJuridiqueTypeReponseList.Libelle;
                    }
                    else if (listeRegimeFiscaux.Count == 2)
                    {
                        ReponseHypothese regimeFiscale = reponses.FirstOrDefault(p => p.CodeQuestion== 1429);
                        situation.FormeJuridiqueEtRegimeFiscal = listeRegimeFiscaux.FirstOrDefault(p => p.IdDansLaListeRegimeFiscal == Int32.Parse(regimeFiscale.Valeur));
                        situation.FormeJuridiqueTypeReponseList = situation.FormeJuridiqueEtRegimeFiscal.ObjFormeJuridiqueTypeReponsesList;
                        situation.RegimeFiscalChoisi = situation.FormeJuridiqueEtRegimeFiscal.ObjRegimeFiscalTypeReponsesList;
                        situation.FormeJuridiqueEtFiscalText = situation.FormeJuridiqueTypeReponseList.Libelle;
                    }
                    else
                    {
                        situation.FormeJuridiqueEtFiscalText = situation.FormeJuridiqueChoisie.Acronyme;
                    }
                    // Answer 146 is resolved against list 4 of the type-answer lists; without that
                    // answer, the affiliation scheme is left unchanged.
                    ReponseHypothese trnsactifs = reponses.FirstOrDefault(qs => qs.CodeQuestion== 146);
                    if (trnsactifs != null)
                    {
                        situation.RegimeAffiliationTNS = _dataService.GetTypeReponseListeByIdListeAndIdDansLaListe(4, Int32.Parse(trnsactifs.Valeur));
                    }
                    ReponseHypothese pourcentageSASETNonSalaries = reponses.FirstOrDefault(qs => qs.CodeQuestion== 472);
                    ReponseHypothese pourcentageSARLETNonSalaries = reponses.FirstOrDefault(qs => qs.CodeQuestion== 1966);
                    // The share held comes from answer 472 for SASU, SA, SAS, SELAS and SELAFA,
                    // and from answer 1966 for SELARL, SARL, EURL and SELARLU. For example, a SARL
                    // with both answers fails the first test on its acronym and takes 1966. A SAS
                    // without answer 472 reaches the second branch and gets nothing, since SAS is
                    // not in that list.
                    if (pourcentageSASETNonSalaries != null &&
                        (situation.FormeJuridiqueChoisie.Acronyme == EFORME_JURIDIQUE.SASU.ToString() ||
                        situation.FormeJuridiqueChoisie.Acronyme == EFORME_JURIDIQUE.SA.ToString() ||
                        situation.FormeJuridiqueChoisie.Acronyme == EFORME_JURIDIQUE.SAS.ToString() ||
                        situation.FormeJuridiqueChoisie.Acronyme == EFORME_JURIDIQUE.SELAS.ToString() ||
                        situation.FormeJuridiqueChoisie.Acronyme == EFORME_JURIDIQUE.SELAFA.ToString()))
                    {
                        situation.PoucentagePartsDetenues = pourcentageSASETNonSalaries.Valeur;
                    }
                    else if (pourcentageSARLETNonSalaries != null)
                    {
                        if (situation.FormeJuridiqueChoisie.Acronyme == EFORME_JURIDIQUE.SELARL.ToString() ||
                            situation.FormeJuridiqueChoisie.Acronyme == EFORME_JURIDIQUE.SARL.ToString() ||
                            situation.FormeJuridiqueChoisie.Acronyme == EFORME_JURIDIQUE.EURL.ToString() ||
                            situation.FormeJuridiqueChoisie.Acronyme == EFORME_JURIDIQUE.SELARLU.ToString())
                        {
                            situation.PoucentagePartsDetenues = pourcentageSARLETNonSalaries.Valeur;
                        }
                    }
                    ReponseHypothese statutSocial = reponses.FirstOrDefault(qs => qs.CodeQuestion== 145);
                    if (statutSocial != null)
                    {
                        StatutSocial statutSocialType = StatutSocial.AUCUN;

                        // Convert.ToInt32 returns 0 for a null string, so a null value, like any
                        // code other than 1 or 2, leaves the status Inconnu; a non-numeric value
                        // throws and is logged below.
                        switch (Convert.ToInt32(statutSocial.Valeur))
                        {
                            case 1:
                                statutSocialType = StatutSocial.Salarie;
                                break;
                            case 2:
                                statutSocialType = StatutSocial.TNS;
                                break;
                            default:
                                break;
                        }

                        situation.StatutSocialChoisi = statutSocialType;
                    }
                }
            }
            catch (Exception exception)
            {

                LogHelper.MessageError(exception);
            }
        }

    }
}
