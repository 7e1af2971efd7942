/*
 * Drives the life-annuity-by-capitalisation question screen. On navigation it loads the study
 * passed as the parameter and its questions. The calculate command then writes the partner's birth
 * year and forced default answers, sends a JSON payload to the remote calculation service and
 * keeps the returned rubriques. After that it sets the result panels and payment-frequency label
 * from stored answers, merges career data into the current hypothesis, and saves the study and
 * selected rubriques. Item, Rubriques and the hypothesis answer collection are shared by every
 * step, so OnNavigateTo must have loaded a study before any calculation or save.
 */
#region
using TortaTix.Wpf.Views.Windows;
using Microsoft.ApplicationInsights.DataContracts;
using TortaTix.Wpf.Extensions;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using Welvovo.Controls.Base;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using TortaTix.Wpf.Asserts.JsonFormatter;
using GalaSoft.MvvmLight.Command;
using TortaTix.Wpf.Navigation;
using MvvmDialogs;
using TortaTix.Wpf.Services.Interfaces;
using System.Net.Http;
using TortaTix.Wpf.Helpers;
#endregion

namespace TortaTix.Wpf.ViewModels
{
  public class RenteViagereViewModel: EcranQuestionsViewModel<Etude>
  {
    /// <summary>
    /// Screen code given both to the question-loading call and to the answer-gathering calls, so
    /// the same questions are read and written back.
    /// </summary>
    public readonly string CODE_ECRAN = "BRCE_RenteViagereSaisie";

    #region PROPRIETES PRIVEES
    /// <summary>
    /// Each flag becomes Visible only when question 1682, 1683 or 1684 holds "Oui" after a
    /// calculation, and stays collapsed until then.
    /// </summary>
    private Visibility _visibilityObj1 = Visibility.Collapsed;
    private Visibility _visibilityObj2 = Visibility.Collapsed;
    private Visibility _visibilityObj3 = Visibility.Collapsed;
    /// <summary>
    /// Frequency label set by GererQuestion1254; it stays empty until a calculation reads a known
    /// code.
    /// </summary>
    private string _typeVersementRente = "";
    private readonly INotificationService _notificationService;
    private readonly IDialogService _dialogService;
    private readonly Services.IWebDataService _webDataService;
    private readonly IDataService _dataService;
    private readonly Services.Interfaces.IDataWebApiService _dataWebApiService;

    /// <summary>
    /// Filled by EnregistrerCARVC with the service's answer for the two rubriques it requests, and
    /// replaced on every calculation.
    /// </summary>
    internal List<Rubrique> CaRVCCalculees { get; set; }
    #endregion

    #region PROPRIETES PUBLIQUES
    public const string VisibilityObj1PropertyName = "VisibilityObj1";
    public const string VisibilityObj2PropertyName = "VisibilityObj2";
    public const string VisibilityObj3PropertyName = "VisibilityObj3";
    public const string TypeVersementRentePropertyName = "TypeVersementRente";

    /// <summary>
    /// Each setter returns early on an equal value, so PropertyChanged is raised only on a real
    /// change, not on every recalculation.
    /// </summary>
    public Visibility VisibilityObj1
    {
      get => _visibilityObj1;
      set
      {
        if (_visibilityObj1 == value)
          return;
        _visibilityObj1 = value;
        RaisePropertyChanged(VisibilityObj1PropertyName);
      }
    }

    public Visibility VisibilityObj2
    {
      get => _visibilityObj2;
      set
      {
        if (_visibilityObj2 == value)
          return;
        _visibilityObj2 = value;
        RaisePropertyChanged(VisibilityObj2PropertyName);
      }
    }

    public Visibility VisibilityObj3
    {
      get => _visibilityObj3;
      set
      {
        if (_visibilityObj3 == value)
          return;
        _visibilityObj3 = value;
        RaisePropertyChanged(VisibilityObj3PropertyName);
      }
    }

    public string TypeVersementRente
    {
      get => _typeVersementRente;
      set
      {
        if ( _typeVersementRente == value)
          return;
        _typeVersementRente = value;
        RaisePropertyChanged(TypeVersementRentePropertyName);
      }
    }
    #endregion

    #region COMMANDES
    #region Commandes prime
    /// <summary>
    /// Created on first access and cached, so every binding gets the same instance; false is MVVM
    /// Light's keepTargetAlive flag.
    /// </summary>
    public RelayCommand OpenRenteViagerePrimeMensuelleCommand
    {
      get
      {
        if (_openRenteViagerePrimeMensuelleCommand == null)
        {
          _openRenteViagerePrimeMensuelleCommand = new RelayCommand(() => 
          { 
           ExecuteOpenRenteViagerePrimeMensuelleCommand();
          }, false);
        }
        return _openRenteViagerePrimeMensuelleCommand;
      }
    }

    /// <summary>
    /// Dims the main window, points the shared modal view model at the popup view model and shows
    /// it as a blocking dialog. Opacity is restored only when ShowDialog returns, that is when the
    /// popup closes. The stopwatch covers only the setup, not the time the dialog stays open.
    /// NeedMousePosition is true for the three contract-detail popups and false for the definition
    /// and recommendation popups.
    /// </summary>
    private void ExecuteOpenRenteViagerePrimeMensuelleCommand()
    {
      Stopwatch sw = Stopwatch.StartNew();
      ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
      var popupViewModel = ViewModelLocator.PopUpRenteViagerePrimeMensuelleVM;
      var modal = ViewModelLocator.ModalVM;
      modal.Title = "Détails du contrat";
      modal.ViewModelControl = popupViewModel;
      modal.NeedMousePosition = true;
      sw.Stop();
      App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ExecuteOpenRenteViagerePrimeMensuelleCommand"), sw.Elapsed.TotalSeconds);
      _dialogService.ShowDialog<ModalWindow>(this, modal);
      ViewModelLocator.MainWindowVM.ResetWindowOpacity();
    }
    private RelayCommand _openRenteViagerePrimeMensuelleCommand;

    public RelayCommand OpenRenteViagerePrimePeriodiqueCommand
    {
      get
      {
        if (_openRenteViagerePrimePeriodiqueCommand == null)
        {
          _openRenteViagerePrimePeriodiqueCommand = new RelayCommand(() =>
          {
            ExecuteOpenRenteViagerePrimePeriodiqueCommand();
          }, false);
        }
        return _openRenteViagerePrimePeriodiqueCommand;
      }
    }

    /// <summary>
    /// Same sequence as the monthly popup, using the periodic-premium popup view model.
    /// </summary>
    private void ExecuteOpenRenteViagerePrimePeriodiqueCommand()
    {
      Stopwatch sw = Stopwatch.StartNew();
      ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
      var popupViewModel = ViewModelLocator.PopUpRenteViagerePrimePeriodiqueVM;
      var modal = ViewModelLocator.ModalVM;
      modal.Title = "Détails du contrat";
      modal.ViewModelControl = popupViewModel;
      modal.NeedMousePosition = true;
      sw.Stop();
      App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ExecuteOpenRenteViagerePrimePeriodiqueCommand"), sw.Elapsed.TotalSeconds);
      _dialogService.ShowDialog<ModalWindow>(this, modal);
      ViewModelLocator.MainWindowVM.ResetWindowOpacity();
    }
    private RelayCommand _openRenteViagerePrimePeriodiqueCommand;

    public RelayCommand OpenRenteViagerePrimeUniqueCommand
    {
      get
      {
        if (_openRenteViagerePrimeUniqueCommand == null)
        {
          _openRenteViagerePrimeUniqueCommand = new RelayCommand(() =>
          {
            ExecuteOpenRenteViagerePrimeUniqueCommand();
          }, false);
        }
        return _openRenteViagerePrimeUniqueCommand;
      }
    }

    /// <summary>
    /// Same sequence again, using the single-premium popup view model.
    /// </summary>
    private void ExecuteOpenRenteViagerePrimeUniqueCommand()
    {
      Stopwatch sw = Stopwatch.StartNew();
      ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
      var popupViewModel = ViewModelLocator.PopUpRenteViagerePrimeUniqueVM;
      var modal = ViewModelLocator.ModalVM;
      modal.Title = "Détails du contrat";
      modal.ViewModelControl = popupViewModel;
      modal.NeedMousePosition = true;
      sw.Stop();
      App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ExecuteOpenRenteViagerePrimeUniqueCommand"), sw.Elapsed.TotalSeconds);
      _dialogService.ShowDialog<ModalWindow>(this, modal);
      ViewModelLocator.MainWindowVM.ResetWindowOpacity();
    }
    private RelayCommand _openRenteViagerePrimeUniqueCommand;
    #endregion

    /// <summary>
    /// Built from the method group, so keepTargetAlive keeps its default.
    /// </summary>
    public RelayCommand OpenDefinitionCommand => _openDefinitionCommand ?? (_openDefinitionCommand = new RelayCommand(ExecuteOpenDefinitionCommand));

    private void ExecuteOpenDefinitionCommand()
    {
      Stopwatch sw = Stopwatch.StartNew();
      ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
      var popupViewModel = ViewModelLocator.PopUpRenteViagereDefinitionVM;
      var modal = ViewModelLocator.ModalVM;
      modal.Title = "Définitions et paramètres utilisés";
      modal.ViewModelControl = popupViewModel;
      modal.NeedMousePosition = false;
      sw.Stop();
      App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ExecuteOpenDefinitionCommand"), sw.Elapsed.TotalSeconds);
      _dialogService.ShowDialog<ModalWindow>(this, modal);
      ViewModelLocator.MainWindowVM.ResetWindowOpacity();
    }
    private RelayCommand _openDefinitionCommand;

    public RelayCommand OpenRecommandationsCommand => _openRecommandationsCommand ?? (_openRecommandationsCommand = new RelayCommand(ExecuteOpenRecommandationsCommand));

    private void ExecuteOpenRecommandationsCommand()
    {
      Stopwatch sw = Stopwatch.StartNew();
      ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
      var popupViewModel = ViewModelLocator.PopUpRenteViagereRecommandationVM;
      var modal = ViewModelLocator.ModalVM;
      modal.Title = "Bien choisir sa complémentaire retraite";
      modal.ViewModelControl = popupViewModel;
      modal.NeedMousePosition = false;
      sw.Stop();
      App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ExecuteOpenRecommandationsCommand"), sw.Elapsed.TotalSeconds);
      _dialogService.ShowDialog<ModalWindow>(this, modal);
      ViewModelLocator.MainWindowVM.ResetWindowOpacity();
    }
    private RelayCommand _openRecommandationsCommand;
    #endregion

    #region CONSTRUCTEUR
    /// <summary>
    /// The base class receives the data, web, notification and web API services; the dialog service
    /// is kept here for the popups and message boxes.
    /// </summary>
    public RenteViagereViewModel(IDataService dataService, Services.IWebDataService webDataService, INotificationService notificationService, IDialogService dialogService, Services.Interfaces.IDataWebApiService dataWebApiService)
      : base(dataService, webDataService, notificationService, dataWebApiService)
    {
      _dialogService = dialogService;
      _webDataService = webDataService;
      _dataService = dataService;
      _dataWebApiService = dataWebApiService;
      IsReadOnly = false;
      Title = "Rente Viagère par capitalisation";
      _notificationService = notificationService;
    }
    #endregion

    #region METHODES
    /// <summary>
    /// Overwrites the shared NavigationService toolbar: standard actions are hidden and only the
    /// Definitions and Recommendations buttons remain, bound to this view model's commands.
    /// TryFindResource returns null for a missing resource, which leaves the brush null.
    /// </summary>
    private void SetToolBarItems()
    {
      NavigationService.Instance.ToolBarActionsVisibility = (int)Visibility.Hidden;
      NavigationService.Instance.ToolBarBrush = Application.Current.TryFindResource("ColorBrushTorverenBleuVert") as System.Windows.Media.Brush;
      NavigationService.Instance.ToolBarActions = new List<Welvovo.Controls.Base.ToolBar.ActionBaseType>()
      {
          new Welvovo.Controls.Base.ToolBar.ActionButtonType()
          {
            ButtonTextVisibility = true,
            ButtonIcon = Welvovo.FontWelvovo.FontWelvovoIconEnum.Help,
            ButtonText = "Définitions",
            ActionBrush = System.Windows.Media.Brushes.Orange,
            ActionFontSize = 5,
            ButtonCommand = OpenDefinitionCommand,
            ActionHorizontalAlignement = HorizontalAlignment.Left,
          },
          new Welvovo.Controls.Base.ToolBar.ActionButtonType()
          {
            ButtonTextVisibility = true,
            ButtonIcon = Welvovo.FontWelvovo.FontWelvovoIconEnum.Help,
            ButtonText = "Recommandations",
            ActionFontSize = 5,
            ButtonCommand = OpenRecommandationsCommand,
          }
      };
    }

    /// <summary>
    /// async void, so the navigation caller resumes at the first await, while IsBusy and the dimmed
    /// window stay until the questions are loaded and the base handler has run. The parameter must
    /// be an Etude, or the cast throws. Rubriques is cleared so an earlier study's results are not
    /// shown before a new calculation.
    /// </summary>
    public override async void OnNavigateTo(NavigationEventArgs argument)
    {
      App.InsightHelper.TrackPageView(new PageViewTelemetry("RenteViagere"));
      ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
      TextIsBusy = "Chargement des questions...";
      IsBusy = true;
      Title = "Rente viagère par capitalisation";
      SetToolBarItems();
      Item = (Etude)argument.Parameter;
      Rubriques?.Clear();
      await FillEcranQuestionsDatas(_dataService, CODE_ECRAN, ETypeQuestionGroup.Optimiseur);
      base.OnNavigateTo(argument);
      IsBusy = false;
      TextIsBusy = string.Empty;
      ViewModelLocator.MainWindowVM.ResetWindowOpacity();
    }

    /// <summary>
    /// Copies the screen answers into Item and saves the study before the base navigation; with no
    /// study loaded it only navigates.
    /// </summary>
    public override void NavigateNext()
    {
      if (Item != null)
      {
        GetEcranReponsesDatas(_dataService, CODE_ECRAN);
        if (!_dataService.SauvegarderEtude(Item, false, false))
        {
          MessageBox.Show("Erreur lors de la sauvegarde de l'étude. Veuillez réessayer ou contacter Welvovo.");
          return;
        }
        _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.", "/TortaTix;component/images/information.png");
      }

      base.NavigateNext();
    }

    #region Proprietes

    #region public ObservableDictionary<int, Rubrique> Rubriques
    /// <summary>
    /// Gets or sets the <see cref="Rubriques" /> property.
    /// </summary>
    public ObservableDictionary<int, Rubrique> Rubriques
    {
      get => _Rubriques;
      set
      {
        if (_Rubriques == value)
          return;
        _Rubriques = value;
        RaisePropertyChanged("Rubriques");
      }
    }
    /// <summary>
    /// Keyed by rubrique id and filled from the calculation result; SauvegarderDonneesCalculs
    /// selects from its Values.
    /// </summary>
    private ObservableDictionary<int, Rubrique> _Rubriques;
    #endregion
    #endregion
    #region Commandes
    public RelayCommand CalculerRenteViagereParCapitalisationCommand => _CalculerRenteViagereParCapitalisationCommand ?? (_CalculerRenteViagereParCapitalisationCommand = new RelayCommand(CalculerRenteViagereParCapitalisation));
    private RelayCommand _CalculerRenteViagereParCapitalisationCommand;
    #endregion

    #region private void CalculerRenteViagereParCapitalisation()

    /// <summary>
    /// Writes the partner's birth year into question 1283 of the study answers. For a client in a
    /// free union or a PACS, the partner's birth date is formatted as its four-digit year. For any
    /// other status, or when the client entity is not loaded, the default year set on the first
    /// line is written. If the partner date is missing, a warning is shown and the method returns
    /// without touching question 1283.
    /// </summary>
    private void PreparerCalculsRVC_Conjoint()
    {
      var dateConjoint = "1900";
      if (Item.IdClientNavigation?.SituationMatrimoniale == ESituationMatrimoniale.Concubin || Item.IdClientNavigation?.SituationMatrimoniale == ESituationMatrimoniale.Pacsé)
      {
        if (!Item.IdClientNavigation.DateDeNaissanceConjoint.HasValue)
        {
          _dialogService.ShowMessageBox(this, "Le calcul de la rente viagère nécessite la saisie de la date de naissance du conjoint. Veuillez saisir cette date sur la fiche du client, avant de lancer le calcul.", "Date de naissance du conjoint manquante", MessageBoxButton.OK, MessageBoxImage.Warning);
          return;
        }
        //On doit renseigner la question 1283 "Date de naissance du conjoint pour le calcul de la RVC"
        dateConjoint = Item.IdClientNavigation.DateDeNaissanceConjoint.Value.ToString("yyyy");
      }

      // Updates the first existing 1283 answer, or adds one of type AvecCouple, so this method
      // never adds a second answer for it.
      if (Item.Reponses.Any(r => r.CodeQuestion == 1283))
        Item.Reponses.First(r => r.CodeQuestion == 1283).Valeur = dateConjoint;
      else
      {
        Item.Reponses.Add(new Reponse
        {
          CodeQuestion = 1283,
          IdClient = Item.IdClient,
          IdEtude = Item.Id,
          TypeReponse = ETypeReponse.AvecCouple,
          Valeur = dateConjoint
        });
      }
    }
    /// <summary>
    /// Looks up questions 1255 and 1258 in the group "L'objectif recherché". A hidden or empty
    /// question has its result forced to "0". A visible, answered one fills the matching hypothesis
    /// answer only while that answer is still empty, with the euro sign stripped, so "1 500 €"
    /// becomes "1 500 ". Both hypothesis answers must already exist, because First throws when none
    /// matches.
    /// </summary>
    private void PreparerCalculsRVC()
    {
      var greouperReponse = LesQuestionsGroup.FirstOrDefault(q => q.GroupName == "L'objectif recherché")?.Questions.Cast<QuestionBase>();
      var q1255 = greouperReponse?.FirstOrDefault(q => q.QuestionId == 1255);
      var q1258 = greouperReponse?.FirstOrDefault(q => q.QuestionId == 1258);

      //Recuperer les reponse des 2 questions
      if (q1255?.IsVisible != true || String.IsNullOrEmpty(q1255?.Result))
      {
        if (q1255 != null)
          q1255.Result = "0";
      }
      else
      {
        if (String.IsNullOrEmpty(Item.HypotheseEnCours.Reponses.First(r => r.CodeQuestion == 1255).Valeur))
           Item.HypotheseEnCours.Reponses.First(r => r.CodeQuestion == 1255).Valeur = q1255.Result.Replace("€", "");
      }
      //Recuperer les reponse des 2 questions
      if (q1258?.IsVisible != true || String.IsNullOrEmpty(q1258.Result))
      {
        if (q1258 != null)
          q1258.Result = "0";
      }
      else
      {
        if (String.IsNullOrEmpty(Item.HypotheseEnCours.Reponses.First(r => r.CodeQuestion == 1258).Valeur))
          Item.HypotheseEnCours.Reponses.First(r => r.CodeQuestion == 1258).Valeur = q1258.Result.Replace("€", "");
      }

      // The busy state and dimming set here are cleared only at the end of
      // CalculerRenteViagereParCapitalisation.
      ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
      IsBusy = true;

      PreparerCalculsRVC_AjoutReponsesPArDefaut();
    }

    /// <summary>
    /// Forces fixed values whatever was entered: 1248 becomes "100,00", and 1249 and 1251 become
    /// "0,00", each added as a hypothesis answer when absent. 1684, 1256 and 1257 are overwritten
    /// only when present and are never added.
    /// </summary>
    private void PreparerCalculsRVC_AjoutReponsesPArDefaut()
    {
      //Sauvegarder le montant des rentes
      if (Item.HypotheseEnCours.Reponses.Any(r => r.CodeQuestion == 1248))
      {
        Item.HypotheseEnCours.Reponses.First(r => r.CodeQuestion == 1248).Valeur = "100,00";
      }
      else
      {
        // New answers are wrapped in a ReponseHypothese carrying the current hypothesis id, so
        // they belong to that hypothesis rather than to the study.
        Item.HypotheseEnCours.Reponses.Add(new ReponseHypothese(new Reponse()
        {
          CodeQuestion = 1248,
          IdClient = Item.IdClient,
          IdEtude = Item.Id,
          TypeReponse = ETypeReponse.MontantReponseSansReferentielValeurReel,
          Valeur = "100,00"
        }, Item.HypotheseEnCours.Id));
      }
      //  Sauvegarder montant eur pour l'année
      if (Item.HypotheseEnCours.Reponses.Any(r => r.CodeQuestion == 1249))
      {
        Item.HypotheseEnCours.Reponses.First(r => r.CodeQuestion == 1249).Valeur = "0,00";
      }
      else
      {
        Item.HypotheseEnCours.Reponses.Add(new ReponseHypothese(new Reponse()
        {
          CodeQuestion = 1249,
          IdClient = Item.IdClient,
          IdEtude = Item.Id,
          TypeReponse = ETypeReponse.MontantReponseSansReferentielValeurReel,
          Valeur = "0,00"
        }, Item.HypotheseEnCours.Id));
      }
      //Sauvegarder montant eur pour l'année passé
      if (Item.HypotheseEnCours.Reponses.Any(r => r.CodeQuestion == 1251))
      {
        Item.HypotheseEnCours.Reponses.First(r => r.CodeQuestion == 1251).Valeur = "0,00";
      }
      else
      {
        Item.HypotheseEnCours.Reponses.Add(new ReponseHypothese(new Reponse()
        {
          CodeQuestion = 1251,
          IdClient = Item.IdClient,
          IdEtude = Item.Id,
          TypeReponse = ETypeReponse.MontantReponseSansReferentielValeurReel,
          Valeur = "0,00"
        }, Item.HypotheseEnCours.Id));
      }
      //Sauvegarder Sous quelle forme la rente est exprimée
      if (Item.HypotheseEnCours.Reponses.Any(r => r.CodeQuestion == 1684))
      {
        Item.HypotheseEnCours.Reponses.First(r => r.CodeQuestion == 1684).Valeur = "Non";
      }
     
      //Sauvegarder rente constituée à date
      if (Item.HypotheseEnCours.Reponses.Any(r => r.CodeQuestion == 1256))
      {
        Item.HypotheseEnCours.Reponses.First(r => r.CodeQuestion == 1256).Valeur = "0";
      }

      //Sauvegarder date de démarrage de la rente
      if (Item.HypotheseEnCours.Reponses.Any(r => r.CodeQuestion == 1257))
      {
        Item.HypotheseEnCours.Reponses.First(r => r.CodeQuestion == 1257).Valeur = "0001-01-01";
      }

    }

    /// <summary>
    /// Maps the stored code of question 1254 to a label: 1 monthly, 2 bimonthly, 3 quarterly, 4
    /// half-yearly, 5 yearly. Any other number keeps the previous label, and a missing answer
    /// changes nothing. Convert.ToInt32 turns a null value into 0, which falls into default, and
    /// throws on non-numeric text.
    /// </summary>
    private void GererQuestion1254()
    {
      if (Item.HypotheseEnCours.Reponses.Any(r => r.CodeQuestion == 1254))
      {
        switch (Convert.ToInt32(Item.HypotheseEnCours.Reponses.FirstOrDefault(r => r.CodeQuestion == 1254).Valeur))
        {
          case 1:
            TypeVersementRente = "mensuelle";
            break;
          case 2:
            TypeVersementRente = "bimestrielle";
            break;
          case 3:
            TypeVersementRente = "trimestrielle";
            break;
          case 4:
            TypeVersementRente = "semestrielle";
            break;
          case 5:
            TypeVersementRente = "annuelle";
            break;
          default:
            return;
        }
      }
    }

    /// <summary>
    /// Runs only after a non-null calculation result. It sets the three panels, the frequency label
    /// and the gathered screen answers, then merges career data. Next it writes the selected
    /// rubriques into the hypothesis result, saves the study and finally saves each rubrique. The
    /// rubriques are written into the hypothesis before the study save, so the saved study already
    /// contains them.
    /// </summary>
    private void SauvegarderDonneesCalculs()
    {
      if (Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1682)?.Valeur == "Oui")
        VisibilityObj1 = Visibility.Visible;
      else
        VisibilityObj1 = Visibility.Collapsed;
      if (Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1683)?.Valeur == "Oui")
        VisibilityObj2 = Visibility.Visible;
      else
        VisibilityObj2 = Visibility.Collapsed;
      if (Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1684)?.Valeur == "Oui")
        VisibilityObj3 = Visibility.Visible;
      else
        VisibilityObj3 = Visibility.Collapsed;

      GererQuestion1254();

      GetEcranReponsesDatas(_dataService, CODE_ECRAN);

      #region AssertRetraiteMinimaleAutoFormatter

      // Only an editable study is merged. Union yields the hypothesis answers first and drops any
      // later career-statement answer the comparer finds equal, so on a match the element from
      // the hypothesis is kept.
      if (!IsReadOnly)
      {
		  var relevé = new CalculRetraiteJsonFormatter().GetReponsesReleveDeCarriereFutur(Item.HypotheseEnCours, false, Item.AnneeCarrieres.ToList(), _dataWebApiService.ValeurValidationTrimestreCotiseFutur);
        var newReponses = Item.HypotheseEnCours.Reponses
          .Union(relevé, new SameQuestionReponseHypotheseComparer()) //Surchage des données de la fiche carrière par ceux saisie sur l'aide saisie des hypothèses
          .ToList();
        Item.HypotheseEnCours.Reponses = new ObservableCollection<ReponseHypothese>(newReponses);
        // Every answer, including those built from the statement, is re-linked to the hypothesis
        // client, client entity and hypothesis id.
        Item.HypotheseEnCours.Reponses.ToList().ForEach(obj => {
          obj.IdClient = Item.HypotheseEnCours.IdClient;
          obj.IdClientNavigation = Item.HypotheseEnCours.IdClientNavigation;
          obj.IdHypothese = Item.HypotheseEnCours.Id;
        });
      }
      #endregion
      // Picks a fixed set of rubrique ids from the result; ids absent from the result are not
      // selected, so the list can be shorter or even empty.
      var rubriquesAAjouter = Rubriques.Values.Where(r => r.Id == 474746 || r.Id == 474785 || r.Id == 459613 || r.Id == 459614 || r.Id == 439787 || r.Id == 439789 || r.Id == 439841 || r.Id == 459615 || r.Id == 459616 || r.Id == 439915 || r.Id == 474796 || r.Id == 439785 || r.Id == 439909 || r.Id == 439824 || r.Id == 439788 || r.Id == 439807 || r.Id == 439858 || r.Id == 439911 || r.Id == 439914 || r.Id == 439916 || r.Id == 439786).ToList();
      RubriqueHelper.MettreAJourOuAjouterRubriqueHypotheseEnCours(rubriquesAAjouter, Item);
      // On a failed save the user is told, and neither the per-rubrique saves nor the success
      // notification happen.
      if (!_dataService.SauvegarderEtude(Item, false, true))
      {
        MessageBox.Show("Erreur lors de la sauvegarde de l'étude. Veuillez réessayer ou contacter Welvovo.");
        return;
      }

      foreach (var rubriqueAAjouter in rubriquesAAjouter)
      {
        // Each selected rubrique is saved against the first result of the hypothesis; First throws
        // when the hypothesis has no result.
        _dataService.SauvegarderRubriqueById(Item.HypotheseEnCours.ResultatHypothese.First(), rubriqueAAjouter.Id);
      }
      _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.", "/TortaTix;component/images/information.png");
    }

      /// <summary>
      /// async void command handler that returns at once, without dimming, when any question is in
      /// error. Otherwise it prepares the answers and builds the payload from the study answers,
      /// career years, hypothesis and a freshly loaded client. It then awaits the annuity
      /// calculation, passing the client's birth date and the hypothesis start date. A null result
      /// skips display and saving, but the busy state and dimming are still cleared.
      /// </summary>
      private async void CalculerRenteViagereParCapitalisation()
    {
      if (LesQuestions.Any(qb => qb.EnErreur))
        return;
      PreparerCalculsRVC_Conjoint();
      if ((Item.IdClientNavigation?.SituationMatrimoniale == ESituationMatrimoniale.Concubin || Item.IdClientNavigation?.SituationMatrimoniale == ESituationMatrimoniale.Pacsé) && !Item.IdClientNavigation.DateDeNaissanceConjoint.HasValue)
        return;
      PreparerCalculsRVC();

      var client = _dataService.GetClient(Item.IdClient);
      var json = new CalculRetraiteJsonFormatter(Item.Reponses, Item.AnneeCarrieres?.ToList(), Item.HypotheseEnCours, client, false, _dataWebApiService.ValeurValidationTrimestreCotiseFutur, Item);
      var result = await _webDataService.StrategieRetraiteCalculerRenteViagere(json, client.DateDeNaissance.Value, Item.HypotheseEnCours.DateDebutHypothese);
      // Runs after the calculation call and before its result is applied, whether or not that
      // result is null.
      await EnregistrerCARVC();
      if (result != null)
      {
        // Only the first element of the result is used; its rubriques are indexed by id, so a
        // repeated id would make ToDictionary throw.
        Rubriques = new ObservableDictionary<int, Rubrique>(result[0].Rubrique.ToDictionary(x => x.Id, y => y));
        if (Item != null)
          SauvegarderDonneesCalculs();

      }
      IsBusy = false;
      ViewModelLocator.MainWindowVM.ResetWindowOpacity();
    }

    /// <summary>
    /// Builds a second payload like the calculation one, but with the client navigation entity
    /// instead of a freshly loaded client, and limits it to two rubrique ids before asking the
    /// service to compute them.
    /// </summary>
    private async Task EnregistrerCARVC()
    {
      var json = new CalculRetraiteJsonFormatter(Item.Reponses, Item.AnneeCarrieres.ToList(), Item.HypotheseEnCours, Item.IdClientNavigation, false, _dataWebApiService.ValeurValidationTrimestreCotiseFutur, Item);
      List<int> rubriqueList = new List<int>();
      rubriqueList.Add(474785);
      rubriqueList.Add(474796);

      json.SetRubriques(rubriqueList);

      CaRVCCalculees = await _webDataService.ValidateRubriques(json);
    }

    #endregion  
    #endregion
  }
}
