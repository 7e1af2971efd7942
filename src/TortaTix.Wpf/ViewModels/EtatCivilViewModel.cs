/*
 * Keeps the radio buttons, combo boxes and text fields of the civil-status form in step with the
 * Client held in Item, and writes most changes straight through to that Client and to its first
 * AdresseClient. Postal-code and commune input runs through the chain SetItemAdresse,
 * SetListCommune and UnSetItemAdresse. That chain reads ListVilles, which NavigateLoaded fills, so
 * NavigateLoaded has to run before any address input. IsValid recomputes every flag shown by the
 * view. SauvegarderClient saves only when IsValid passes, and it is called by the save command, by
 * the new-study command and on navigating away.
 */
using TortaTix.Wpf.Views.Windows;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using TortaTix.Wpf.Navigation;
using Welvovo.Controls.Base;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Controls.Base.ToolBar;
using Welvovo.Controls.VNext.ControlesUtilisateur;
using Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using MvvmDialogs;
using TortaTix.Wpf.Services.Interfaces;

namespace TortaTix.Wpf.ViewModels
{
    public class EtatCivilViewModel : NavigationFrameViewModel<Client>
    {
         
        /// <summary>
        /// Data access for clients, addresses and the town list; set once in the constructor.
        /// </summary>
        private readonly IDataService _dataService;
        /// <summary>
        /// Shows the message boxes and the mission-choice modal, with this view model as owner.
        /// </summary>
        private readonly IDialogService _dialogService;

        #region Commands

        /// <summary>
        /// Created on first access of NewEtudeCommand and reused after that.
        /// </summary>
        private RelayCommand _newEtudeCommand;
        public RelayCommand NewEtudeCommand =>
            _newEtudeCommand ?? (_newEtudeCommand = new RelayCommand(ExecuteNewEtudeCommand));

        /// <summary>
        /// Saves the client first, then works out the mission that the new study belongs to.
        /// Licensed software can force the mission; otherwise the current mission is kept. The
        /// mission-choice view model is then preset, or the choice dialog is opened.
        /// </summary>
        private void ExecuteNewEtudeCommand()
        {
            // With no client loaded there is nothing to save or study.
            if (Item == null)
                return;

            // A failed validation has already shown its message box inside SauvegarderClient, so
            // this just stops here.
            if (!SauvegarderClient())
                return;
            // Default mission; it is overridden below when the user's software belongs to exactly
            // one family.
            EMission Emission = NavigationService.Instance.MissionCourante;
            // Reloads the client by Id after the save, so the chooser works on the stored data and
            // not on the form instance.
            ViewModelLocator.PopUpChoixEtudeVM.Item = _dataService.GetClient(Item.Id);

            // SR, AP and SRem each say whether the user has at least one software whose
            // CodeLogiciel is in that family's set of codes.
            var SR = NavigationService.Instance.Utilisateur.Logiciel.Any(logiciel => logiciel.CodeLogiciel == 1 || logiciel.CodeLogiciel == 21);
            var AP = NavigationService.Instance.Utilisateur.Logiciel.Any(logiciel => logiciel.CodeLogiciel == 8);
            var SRem = NavigationService.Instance.Utilisateur.Logiciel.Any(logiciel => logiciel.CodeLogiciel == 3 || logiciel.CodeLogiciel == 4);

            // A user whose software matches none of the three families cannot start a study, and
            // is told so.
            if (!SR && !AP && !SRem)
            {
                _dialogService.ShowMessageBox(
                    this,
                    $"Aucun logiciel n'a été sélectionné pour cet utilisateur, vous devez modifier l'utilisateur afin de pouvoir utiliser les outils.",
                    "", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                return;
            }


            // Exactly one family present forces the mission. For example, a user with code 8 only
            // gives AP true and the others false, so Emission becomes AP. A user with
            // codes 1 and 8 sets no override and keeps MissionCourante.
            if (SR && !AP && !SRem)
                Emission = EMission.SR;

            if (AP && !SR && !SRem)
                Emission = EMission.AP;

            if (SRem && !AP && !SR)
                Emission = EMission.SREM;
            // A known mission preselects the matching check box and continues straight away. Aucun
            // opens the choice dialog and returns, leaving ContinuerCommand to the dialog.
            switch (Emission)
            {
                case EMission.SR:
                    ViewModelLocator.PopUpChoixEtudeVM.IsCheckedSR = true;
                    break;
                case EMission.AP:
                    ViewModelLocator.PopUpChoixEtudeVM.IsCheckedAP = true;
                    break;
                case EMission.SREM:
                    ViewModelLocator.PopUpChoixEtudeVM.IsCheckedSRem = true;
                    break;
                case EMission.Indetermine:
                    var ModalVM = ViewModelLocator.ModalVM;
                    var choixEtudeVM = ViewModelLocator.PopUpChoixEtudeVM;
                    // In this branch the chooser gets the in-memory Item, which replaces the
                    // reloaded client assigned above.
                    choixEtudeVM.Item = Item;
                    ModalVM.Title = "Choix de la mission";
                    ModalVM.ViewModelControl = choixEtudeVM;
                    _dialogService.ShowDialog<ModalWindow>(this, ModalVM);
                    return;
                default:
                    break;
            }
            // Runs the chooser's continue step without showing it, because the mission is already
            // selected.
            ViewModelLocator.PopUpChoixEtudeVM.ContinuerCommand.Execute(null);
        }

        private RelayCommand _saveCommand;
        /// <summary>
        /// Raises MainWindowVM's busy flag around the save. SauvegarderClient also clears the flag
        /// itself when the save succeeds.
        /// </summary>
        public RelayCommand SaveCommand => _saveCommand ?? (_saveCommand = new RelayCommand(() =>
        {
            ViewModelLocator.MainWindowVM.IsBusy = true;
            SauvegarderClient();
            ViewModelLocator.MainWindowVM.IsBusy = false;
        }));

        /// <summary>
        /// Delegate type for a callback that receives the client after it has been saved.
        /// </summary>
        public delegate void ClientSavedDelegate(Client clientSauvegarde);

        private RelayCommand<AdresseClient> _removeAdresseCommand;

        /// <summary>
        /// Gets the RemoveAdresseCommand.
        /// </summary>
        public RelayCommand<AdresseClient> RemoveAdresseCommand
        {
            get
            {
                return _removeAdresseCommand ?? (_removeAdresseCommand = new RelayCommand<AdresseClient>(ExecuteRemoveAdresseCommand));
            }
        }

        /// <summary>
        /// exec
        /// </summary>
        private void ExecuteRemoveAdresseCommand(AdresseClient AdresseASupprimer)
        {
            // The stopwatch times only the collection change, and the elapsed time is reported in
            // seconds with the event name.
            var Stopwatch = System.Diagnostics.Stopwatch.StartNew();
            
            // Removes the given instance from the client's address collection. The address is
            // passed in by the view as the command parameter.
            Item.AdresseClient.Remove(AdresseASupprimer);
            
            Stopwatch.Stop();
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("EtatCivilViewModel/RemoveAdresseCommand"), Stopwatch.Elapsed.TotalSeconds);
        }

        private RelayCommand<AdresseClient> _addAdresseCommand;

        /// <summary>
        /// Gets the AddAdresseCommand.
        /// </summary>
        public RelayCommand<AdresseClient> AddAdresseCommand
        {
            get
            {
                return _addAdresseCommand ?? (_addAdresseCommand = new RelayCommand<AdresseClient>(ExecuteAddAdresseCommand));
            }
        }

        /// <summary>
        ///  exec
        /// </summary>
        private void ExecuteAddAdresseCommand(AdresseClient adresse)
        {
            var Stopwatch = System.Diagnostics.Stopwatch.StartNew();
            
            // Appends the address passed by the view; the instance is not copied.
            Item.AdresseClient.Add(adresse);
            
            Stopwatch.Stop();
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("EtatCivilViewModel/AddAdresseCommand"), Stopwatch.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Gets the CodePostaleLostFocusCommand.
        /// </summary>
        private RelayCommand _codePostaleLostFocusCommand;

        public RelayCommand CodePostaleLostFocusCommand
        {
            get
            {
                return _codePostaleLostFocusCommand ?? (_codePostaleLostFocusCommand = new RelayCommand(ExecuteCodePostaleLostFocusCommand));
            }
        }

        /// <summary>
        /// When focus leaves the postal-code box, a partial entry is discarded. With no selected
        /// code, or with typed text shorter than five characters (for example "123"), the commune,
        /// its list and the typed text are all cleared.
        /// </summary>
        private void ExecuteCodePostaleLostFocusCommand()
        {
            if (string.IsNullOrEmpty(SelectedCodePostal) || InputTextCodePostal.Length < 5)
            {
                SelectedCommune = string.Empty;
                ListCommune?.Clear();
                // Setting the text to empty goes through the InputTextCodePostal setter, which
                // also clears the first address's Ville.
                InputTextCodePostal = string.Empty;
            }
        }

        #region RelationClient
        /// <summary>
        /// Gets the AddRelationCommand.
        /// </summary>
        private RelayCommand _addRelationCommand;

        /// <summary>
        /// Ajout d'une relation
        /// </summary>
        public RelayCommand AddRelationCommand
        {
            get
            {
                return _addRelationCommand ?? (_addRelationCommand = new RelayCommand(ExecuteAddRelationCommand));
            }
        }

        /// <summary>
        /// exec
        /// </summary>
        private void ExecuteAddRelationCommand()
        {
            var Stopwatch = System.Diagnostics.Stopwatch.StartNew();
            
            Item.RelationClient.Add(new RelationClient());
            
            Stopwatch.Stop();
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("EtatCivilViewModel/AddRelationCommand"), Stopwatch.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Gets the RemoveRelationCommand.
        /// </summary>
        private RelayCommand<RelationClient> _removeRelationCommand;

        /// <summary>
        /// Permet de supprimer une relation passé en parametre
        /// </summary>
        public RelayCommand<RelationClient> RemoveRelationCommand
        {
            get
            {
                return _removeRelationCommand ?? (_removeRelationCommand = new RelayCommand<RelationClient>(ExecuteRemoveRelationCommand));
            }
        }

        /// <summary>
        /// exec
        /// </summary>
        private void ExecuteRemoveRelationCommand(RelationClient RelationASupprimer)
        {
            var Stopwatch = System.Diagnostics.Stopwatch.StartNew();
            
            // Removes the given relation instance from Item.RelationClient.
            Item.RelationClient.Remove(RelationASupprimer);
            
            Stopwatch.Stop();
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("EtatCivilViewModel/RemoveRelationCommand"), Stopwatch.Elapsed.TotalSeconds);
        }

        #endregion RelationClient

        private RelayCommand<BoutonCheckBox> _isSelectedCommand;

        /// <summary>
        /// Permet de changer entre les different IsChecked des radiobutton
        /// </summary>
        public RelayCommand<BoutonCheckBox> IsSelectedCommand
        {
            get
            {
                return _isSelectedCommand ?? (_isSelectedCommand = new RelayCommand<BoutonCheckBox>(ExecuteIsSelectedCommand));
            }
        }

        /// <summary>
        /// Picks the action by comparing the button's displayed content as a string. A label that
        /// matches none of "Oui", "Non", "Madame" or "Monsieur" changes nothing.
        /// </summary>
        private void ExecuteIsSelectedCommand(BoutonCheckBox boutonCheckBox)
        {
            if (boutonCheckBox.ContentButton.ToString() == "Oui")
            {
                IsCheckedEnfantsOui = true;
                IsCheckedEnfantsNon = false;
                Item.HasEnfants = true;
            }
            if (boutonCheckBox.ContentButton.ToString() == "Non")
            {
                // Answering "Non" also resets the child count to 0, so a number typed earlier does
                // not stay on the client.
                IsCheckedEnfantsNon = true;
                IsCheckedEnfantsOui = false;
                Item.HasEnfants = false;
                Item.NombreEnfant = 0;
            }
            if (boutonCheckBox.ContentButton.ToString() == "Madame")
            {
                // Both title flags are set explicitly, because the IsCheckedMadame and
                // IsCheckedMonsieur setters never clear each other.
                IsCheckedMadame = true;
                IsCheckedMonsieur = false;
            }
            if (boutonCheckBox.ContentButton.ToString() == "Monsieur")
            {
                IsCheckedMadame = false;
                IsCheckedMonsieur = true;
            }


        }

        #endregion Commands

        /// <summary>
        /// Validity flags recomputed by NavigateLoaded and IsValid. These four plain properties
        /// raise no change notification.
        /// </summary>
        public bool IsValidName { get; set; }
        public bool IsValidFirstName { get; set; }

        public bool IsValidTitre { get; set; }
        public bool IsValidSituationMatrimoniale { get; set; }

        public const string VisibilityDateConjointPropertyName = "VisibilityDateConjoint";
        /// <summary>
        /// Sets and gets the VisibilityDateConjoint property.
        /// </summary>
        private Visibility _visibilityDateConjoint = Visibility.Hidden;
        public Visibility VisibilityDateConjoint
        {
            get
            {
                return _visibilityDateConjoint;
            }
            set
            {
                if (_visibilityDateConjoint == value)
                {
                    return;
                }
                _visibilityDateConjoint = value;
                RaisePropertyChanged(VisibilityDateConjointPropertyName);
            }
        }

        public const string IsCheckedMadamePropertyName = "IsCheckedMadame";
        private bool isCheckedMadame = false;
        public bool IsCheckedMadame
        {
            get
            {
                return isCheckedMadame;
            }
            // Only a true value writes to the client, setting both Genre and Titre. A false value
            // just updates the flag, and Item must already be set.
            set
            {
                if (isCheckedMadame == value)
                {
                    return;
                }

                isCheckedMadame = value;
                if (isCheckedMadame)
                {
                    Item.Genre = EGenre.Femme;
                    Item.Titre = ETitre.Mme;
                }
                RaisePropertyChanged(IsCheckedMadamePropertyName);
            }
        }

        public const string IsCheckedMonsieurPropertyName = "IsCheckedMonsieur";
        private bool _isCheckedMonsieur;
        public bool IsCheckedMonsieur
        {
            get
            {
                return _isCheckedMonsieur;
            }
            // Mirrors IsCheckedMadame: true sets Masculin and Monsieur on the client, and false
            // leaves the client unchanged.
            set
            {
                if (_isCheckedMonsieur == value)
                {
                    return;
                }

                _isCheckedMonsieur = value;
                if (_isCheckedMonsieur)
                {
                    Item.Genre = EGenre.Homme;
                    Item.Titre = ETitre.Mr;
                }
                RaisePropertyChanged(IsCheckedMonsieurPropertyName);
            }
        }

        public const string SelectedCommunePropertyName = "SelectedCommune";
        private string _selectedCommune = string.Empty;
        public string SelectedCommune
        {
            get
            {
                return _selectedCommune;
            }
            // A new commune is pushed into the first address at once through SetItemAdresse, which
            // needs InputTextCodePostal to match as well.
            set
            {
                if (_selectedCommune == value)
                {
                    return;
                }

                _selectedCommune = value;
                SetItemAdresse();
                RaisePropertyChanged(SelectedCommunePropertyName);
            }
        }

        public const string SelectedCodePostalPropertyName = "SelectedCodePostal";
        private string _selectedCodePostal = string.Empty;
        public string SelectedCodePostal
        {
            get
            {
                return _selectedCodePostal;
            }
            // Order matters here. SetItemAdresse runs first with the old commune, and then
            // SetListCommune picks a new SelectedCommune, whose setter calls SetItemAdresse again
            // with the new pair.
            set
            {
                if (_selectedCodePostal == value)
                {
                    return;
                }

                _selectedCodePostal = value;
                SetItemAdresse();
                SetListCommune(value);
                RaisePropertyChanged(SelectedCodePostalPropertyName);
            }
        }

        /// <summary>
        /// Builds the commune choices from the first five characters of the selected entry. For
        /// example, "12345 X" keeps every town whose ViCodepostal is "12345". SelectedCommune
        /// becomes the commune of the town whose CodePostalWithCommune equals the whole entry, or
        /// null when none does.
        /// </summary>
        private void SetListCommune(string value)
        {

            // Null or fewer than five characters empties both the commune list and the selected
            // commune.
            if (value?.Count() >= 5)
            {
                ListCommune = ListVilles
                    ?.Where(v => v.ViCodepostal == value.Substring(0, 5))
                    .Select(v => v.ViCommune)
                    .ToList();
                SelectedCommune = ListVilles.FirstOrDefault(v => v.CodePostalWithCommune == value)?.ViCommune;
            }
            else
            {
                ListCommune = null;
                SelectedCommune = string.Empty;
            }

        }

        public const string ListCommunePropertyName = "ListCommune";
        private List<string> _listCommune;

        /// <summary>
        /// Sets and gets the ListCommune property. Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public List<string> ListCommune
        {
            get
            {
                return _listCommune;
            }

            set
            {
                if (_listCommune == value)
                {
                    return;
                }

                _listCommune = value;
                RaisePropertyChanged(ListCommunePropertyName);
            }
        }

        public const string ListCodePostalViCommunePropertyName = "ListCodePostalViCommune";
        /// <summary>
        /// Postal code and commune pairs offered by the postal-code box, filled from ListVilles in
        /// NavigateLoaded.
        /// </summary>
        private List<string> _listCodePostaleViCommune = new List<string>();
        public List<string> ListCodePostalViCommune
        {
            get
            {
                return _listCodePostaleViCommune;
            }

            set
            {
                if (_listCodePostaleViCommune == value)
                {
                    return;
                }

                _listCodePostaleViCommune = value;
                RaisePropertyChanged(ListCodePostalViCommunePropertyName);
            }
        }

        public const string AdresseChamp1PropertyName = "AdresseChamp1";
        private string _adresseChamp1 = string.Empty;
        public string AdresseChamp1
        {
            get
            {
                return _adresseChamp1;
            }

            // Writes the first address line through to the client's first address and creates that
            // address when the client has none. Item and its AdresseClient collection must be set.
            set
            {
                if (_adresseChamp1 == value)
                {
                    return;
                }

                _adresseChamp1 = value;
                if (Item.AdresseClient.Any())
                    Item.AdresseClient.FirstOrDefault().Champ1 = value;
                else
                {
                    Item.AdresseClient.Add(new AdresseClient()
                    {
                        Champ1 = value
                    });
                }



                RaisePropertyChanged(AdresseChamp1PropertyName);
            }
        }
     

        public const string IsValidDateNaissancePropertyName = "IsValidDateNaissance";

        /// <summary>
        /// Both birth-date flags start as true, so no error shows until NavigateLoaded or IsValid
        /// computes them.
        /// </summary>
        private bool _IsValidDateNaissance = true;

        /// <summary>
        /// Sets and gets the IsValidDateNaissance property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public bool IsValidDateNaissance
        {
            get
            {
                return _IsValidDateNaissance;
            }

            set
            {
                if (_IsValidDateNaissance == value)
                {
                    return;
                }

                _IsValidDateNaissance = value;
                RaisePropertyChanged(IsValidDateNaissancePropertyName);
            }
        }


        public const string IsValidDateNaissanceConjointPropertyName = "IsValidDateNaissanceConjoint";

        private bool _IsValidDateNaissanceConjoint = true;

        /// <summary>
        /// Sets and gets the IsValidDateNaissanceConjoint property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public bool IsValidDateNaissanceConjoint
        {
            get
            {
                return _IsValidDateNaissanceConjoint;
            }

            set
            {
                if (_IsValidDateNaissanceConjoint == value)
                {
                    return;
                }

                _IsValidDateNaissanceConjoint = value;
                RaisePropertyChanged(IsValidDateNaissanceConjointPropertyName);
            }
        }

                



        public const string NewEtudeActionButtonPropertyName = "NewEtudeActionButton";

        /// <summary>
        /// The private setter keeps the button type under this view model's control.
        /// </summary>
        private ActionButtonType _NewEtudeActionButton;

        /// <summary>
        /// Sets and gets the NewEtudeActionButton property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public ActionButtonType NewEtudeActionButton
        {
            get
            {
                return _NewEtudeActionButton;
            }

            private set
            {
                if (_NewEtudeActionButton == value)
                {
                    return;
                }

                _NewEtudeActionButton = value;
                RaisePropertyChanged(NewEtudeActionButtonPropertyName);
            }
        }

        public const string IsCheckedOuiPropertyName = "IsCheckedOui";
        private bool _isCheckedOui;

        /// <summary>
        /// Sets and gets the IsCheckedOui property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public bool IsCheckedOui
        {
            get
            {
                return _isCheckedOui;
            }

            set
            {
                if (_isCheckedOui == value)
                {
                    return;
                }

                _isCheckedOui = value;
                RaisePropertyChanged(IsCheckedOuiPropertyName);
            }
        }

        public const string IsCheckedNonPropertyName = "IsCheckedNon";
        private bool _IsCheckedNon;

        /// <summary>
        /// Sets and gets the IsCheckedNon property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public bool IsCheckedNon
        {
            get
            {
                return _IsCheckedNon;
            }

            set
            {
                if (_IsCheckedNon == value)
                {
                    return;
                }

                _IsCheckedNon = value;
                RaisePropertyChanged(IsCheckedNonPropertyName);
            }
        }


        public const string ItemWidthPropertyName = "ItemWidth";
        /// <summary>
        /// Default width of 800 until the view sets another value.
        /// </summary>
        private double _itemWidth = 800;
        public double ItemWidth
        {
            get
            {
                return _itemWidth;
            }

            set
            {
                if (_itemWidth == value)
                {
                    return;
                }

                _itemWidth = value;
                RaisePropertyChanged(ItemWidthPropertyName);
            }
        }

        /// <summary>
        /// Built once per instance, with one description for each ESituationMatrimoniale value in
        /// the order Enum.GetValues returns them; the view binds its choices to these strings.
        /// </summary>
        public List<string> ListSituationMatrimonialeDescriptions { get; } =
    Enum.GetValues(typeof(ESituationMatrimoniale))
        .Cast<ESituationMatrimoniale>()
        .Select(situation => situation.GetDescription()).ToList();
    
        public const string ListVillesPropertyName = "ListVilles";
        private List<Villes> _listVilles = new List<Villes>();

        /// <summary>
        /// Sets and gets the ListVilles property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public List<Villes> ListVilles
        {
            get
            {
                return _listVilles;
            }

            private set
            {
                if (_listVilles == value)
                {
                    return;
                }

                _listVilles = value;
                RaisePropertyChanged(ListVillesPropertyName);
            }
        }

        public const string ListTitrePropertyName = "ListeTitre";

        /// <summary>
        /// All ETitre values, in enum order.
        /// </summary>
        private List<ETitre> _listeTitre = Enum.GetValues(typeof(ETitre)).Cast<ETitre>().ToList();

        /// <summary>
        /// Sets and gets the ListeTitre property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public List<ETitre> ListeTitre
        {
            get
            {
                return _listeTitre;
            }

            set
            {
                if (_listeTitre == value)
                {
                    return;
                }

                _listeTitre = value;
                RaisePropertyChanged(ListTitrePropertyName);
            }
        }




        private string _selectedSituationMatrimoniale;
        public string SelectedSituationMatrimoniale
        {
            get
            {
                return _selectedSituationMatrimoniale;
            }
            // Finds the enum value whose description equals the chosen string. It then shows the
            // partner's birth date only for Concubin or PACS and stores the value on the client. A
            // string that matches no description leaves Item unchanged. The setter raises no
            // PropertyChanged.
            set
            {
                foreach (ESituationMatrimoniale situation in Enum.GetValues(typeof(ESituationMatrimoniale)).Cast<ESituationMatrimoniale>().ToList())
                {
                    if (situation.GetDescription() == value)
                    {
                        if (situation == ESituationMatrimoniale.Concubin || situation == ESituationMatrimoniale.Pacsé)

                        {
                            VisibilityDateConjoint = Visibility.Visible;
                        }
                        else
                        {

                            VisibilityDateConjoint = Visibility.Hidden;
                        }
                        Item.SituationMatrimoniale = situation;
                    }

                }
                _selectedSituationMatrimoniale = value;

            }
        }

            

        public const string ValidationNomClientPropertyName = "ValidationNomClient";
        /// <summary>
        /// La validation du Nom Client
        /// </summary>
        private ValidationResult _validationNomClient;
        public ValidationResult ValidationNomClient
        {
            get
            {
                return _validationNomClient;
            }

            set
            {
                if (_validationNomClient == value)
                {
                    return;
                }

                _validationNomClient = value;
                RaisePropertyChanged(ValidationNomClientPropertyName);
            }
        }

        public const string ValidationDateNaissancePropertyName = "ValidationDateNaissance";
        /// <summary>
        /// La validation de la date de naissance
        /// </summary>
        private ValidationResult _validationDateNaissance;
        public ValidationResult ValidationDateNaissance
        {
            get
            {
                return _validationDateNaissance;
            }

            set
            {
                if (_validationDateNaissance == value)
                {
                    return;
                }

                _validationDateNaissance = value;
                RaisePropertyChanged(ValidationDateNaissancePropertyName);
            }
        }

        public const string ValidationTitreClientPropertyName = "ValidationTitreClient";
        /// <summary>
        /// La validation du titre du client 
        /// </summary>
        private ValidationResult _validationTitreClient;
        public ValidationResult ValidationTitreClient
        {
            get
            {
                return _validationTitreClient;
            }

            set
            {
                if (_validationTitreClient == value)
                {
                    return;
                }

                _validationTitreClient = value;
                RaisePropertyChanged(ValidationTitreClientPropertyName);
            }
        }

        public const string ValidationSituationMatrimonialePropertyName = "ValidationSituationMatrimoniale";
        /// <summary>
        /// La validation de la situation matrimoniale
        /// </summary>
        private ValidationResult _validationSituationMatrimoniale;
        public ValidationResult ValidationSituationMatrimoniale
        {
            get
            {
                return _validationSituationMatrimoniale;
            }

            set
            {
                if (_validationSituationMatrimoniale == value)
                {
                    return;
                }

                _validationSituationMatrimoniale = value;
                RaisePropertyChanged(ValidationSituationMatrimonialePropertyName);
            }
        }

        public const string InputTextCodePostalPropertyName = "InputTextCodePostal";
        private string _inputTextCodePostal = string.Empty;
        public string InputTextCodePostal
        {
            get
            {
                return _inputTextCodePostal;
            }
            // A value of five characters or more ties the first address to the matching town.
            // Anything shorter unbinds it. UnSetItemAdresse sets this property back to empty, and
            // the equality check at the top of the setter ends that re-entry after one extra pass.
            set
            {
                if (_inputTextCodePostal == value)
                {
                    return;
                }
                _inputTextCodePostal = value;
                if (string.IsNullOrEmpty(value) || InputTextCodePostal.Length < 5)
                {
                    UnSetItemAdresse();
                }
                else
                {
                    SetItemAdresse();
                }
                RaisePropertyChanged(InputTextCodePostalPropertyName);
            }
        }

        public const string IsCheckedEnfantsOuiPropertyName = "IsCheckedEnfantsOui";
               
        /// <summary>
        /// Sets and gets the IsCheckedEnfantsOui property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private bool _isCheckedEnfantsOui;

        public bool IsCheckedEnfantsOui
        {
            get
            {
                return _isCheckedEnfantsOui;
            }

            set
            {
                // An unchanged value is still copied to HasEnfants, while a changed value only
                // updates the flag and notifies.
                if(_isCheckedEnfantsOui == value)
                {
                    Item.HasEnfants = value;
                    return;
                }
                _isCheckedEnfantsOui = value;
                RaisePropertyChanged(IsCheckedEnfantsOuiPropertyName);
                
            }
        }
        public const string IsCheckedEnfantsNonPropertyName = "IsCheckedEnfantsNon";
        private bool _isCheckedEnfantsNon;

        /// <summary>
        /// Sets and gets the IsCheckedEnfantsNon property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public bool IsCheckedEnfantsNon
        {
            get
            {
                return _isCheckedEnfantsNon;
            }

            set
            {
                if (_isCheckedEnfantsNon == value)
                {
                    return;
                }

                _isCheckedEnfantsNon = value;
                RaisePropertyChanged(IsCheckedEnfantsNonPropertyName);
            }
        }

        public const string VisibilityNbreEnfantPropertyName = "VisibilityNbreEnfant";


        /// <summary>
        /// Sets and gets the VisibilityNbreEnfant property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private Visibility _visibilityNbreEnfant = Visibility.Hidden;

       
        public Visibility VisibilityNbreEnfant
        {
            get
            {
                return _visibilityNbreEnfant;
            }

            set
            {
                if (_visibilityNbreEnfant == value)
                {
                    return;
                }

                _visibilityNbreEnfant = value;
                RaisePropertyChanged(VisibilityNbreEnfantPropertyName);
            }
        }

        public const string VisibilityBoutonsActionUcEtatCivilPropertyName = "VisibilityBoutonsActionUcEtatCivil";
        private Visibility _visibilityBoutonsActionUcEtatCivil;

        /// <summary>
        /// Sets and gets the VisibilityBoutonsActionUcEtatCivil property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilityBoutonsActionUcEtatCivil
        {
            get
            {
                return _visibilityBoutonsActionUcEtatCivil;
            }

            set
            {
                if (_visibilityBoutonsActionUcEtatCivil == value)
                {
                    return;
                }

                _visibilityBoutonsActionUcEtatCivil = value;
                RaisePropertyChanged(VisibilityBoutonsActionUcEtatCivilPropertyName);
            }
        }

        /// <summary>
        /// ctor
        /// </summary>
        public EtatCivilViewModel(IDataService dataService, IDialogService dialogService) 
        {
            _dataService = dataService;
            _dialogService = dialogService;
        }


        #region Methods

        /// <summary>
        /// Makes sure the client has a first address. It then sets that address's Ville to the town
        /// matching both the typed postal code and the selected commune. When nothing matches, the
        /// previous Ville is kept.
        /// </summary>
        public void SetItemAdresse()
        {
            var villeTemp =
                ListVilles.FirstOrDefault(v => v.ViCodepostal == InputTextCodePostal && v.ViCommune == SelectedCommune);
            if (!Item.AdresseClient.Any())
            {
                Item.AdresseClient.Add(new AdresseClient());
            }
            if (villeTemp != null)
            {
                Item.AdresseClient.FirstOrDefault().Ville =
                    villeTemp;
            }

            
        }

        /// <summary>
        /// Clears the first address's town and then both postal-code inputs. Clearing
        /// SelectedCodePostal also empties the commune list and the selected commune through
        /// SetListCommune.
        /// </summary>
        private void UnSetItemAdresse()
        {
            if (Item.AdresseClient?.FirstOrDefault() != null)
            {
                Item.AdresseClient.FirstOrDefault().Ville = null;
            }        

            SelectedCodePostal = null;
            InputTextCodePostal = string.Empty;   
        }

        /// <summary>
        /// Runs IsValid synchronously; IsValid always returns an already completed task. On success
        /// it saves, closes the popup window, refreshes the main and client lists and clears the
        /// busy flag. On failure it shows a message box and saves nothing.
        /// </summary>
        public bool SauvegarderClient()
        {
            if (IsValid().Result)
            {
                _dataService.SauvegarderClient(Item);
                NavigationService.Instance.CloseWindow<PopupVNext>(); 
                ViewModelLocator.MainWindowVM.RefreshListes();
                ViewModelLocator.ClientsVM.RemplirListe();
                ViewModelLocator.MainWindowVM.IsBusy = false;
                return true;
            }
            else
            {
                // The field flags set by IsValid stay in place, so the view can mark each missing
                // field after this message.
                _dialogService.ShowMessageBox(this,
                        "Vous devez remplir les champs obligatoires", "Saisie incorrecte", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                


                return false;
            }
        }

        /// <summary>
        /// Opened as the FicheClient page with the chosen client: it is loaded as the client popup loads it.
        /// </summary>
        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            base.OnNavigateTo(argument);
            if (argument.Parameter is Client client)
            {
                Item = client;
                NavigateLoaded();
            }
        }

        /// <summary>
        /// Des actions a effectuer quand les items sont chargés
        /// </summary>
        public override void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new Microsoft.ApplicationInsights.DataContracts.PageViewTelemetry("EtatCivil"));

            // Flags are computed before the town list loads and before base.NavigateLoaded runs,
            // so they reflect the client as it arrived.
            IsValidName = !string.IsNullOrEmpty(Item.Nom);
            IsValidFirstName = !string.IsNullOrEmpty(Item.Prenom);
            // A birth date counts only when it is set, later than DateTime.MinValue and earlier
            // than now.
            IsValidDateNaissance = (Item.DateDeNaissance != null && Item.DateDeNaissance > DateTime.MinValue && Item.DateDeNaissance < DateTime.Now);

            // Goes through the SelectedSituationMatrimoniale setter, so the partner-date
            // visibility also follows the stored status.
            SelectSituationMatrimoniale();

            // Single, divorced or widowed clients need no partner birth date; every other status
            // requires one before now.
            if (Item.SituationMatrimoniale == ESituationMatrimoniale.Seul || Item.SituationMatrimoniale==ESituationMatrimoniale.Divorcé || Item.SituationMatrimoniale == ESituationMatrimoniale.Veuf)
                 IsValidDateNaissanceConjoint = true;                   
            else
                IsValidDateNaissanceConjoint = (Item.DateDeNaissanceConjoint != null && Item.DateDeNaissanceConjoint > DateTime.MinValue && Item.DateDeNaissanceConjoint < DateTime.Now);

            // Loaded before the address properties are used, because SetItemAdresse and
            // SetListCommune search this list.
            ListVilles = _dataService.ListeVilles;
            ListCodePostalViCommune = ListVilles.Select(x => x.CodePostalWithCommune).ToList();
            base.NavigateLoaded();
            // A HasEnfants value that is not true, null included, selects "Non".
            if (Item.HasEnfants == true)
            {
                IsCheckedEnfantsOui = true;
                IsCheckedEnfantsNon = false;
            }
            else
            {
                IsCheckedEnfantsOui = false;
                IsCheckedEnfantsNon = true;
            }


            // Sets the title radio buttons from the stored Titre. Any other title leaves both
            // flags as they were.
            if (Item.Titre == ETitre.Mr)
            {
                IsCheckedMadame = false;
                IsCheckedMonsieur = true;
            }
            if (Item.Titre == ETitre.Mme)
            {
                IsCheckedMonsieur = false;
                IsCheckedMadame = true;
            }

            // Guarantees one address tied to this client, so the address setters always have a
            // first element to write to.
            if(Item.AdresseClient.Count == 0)
            {
                Item.AdresseClient.Add(new AdresseClient() { ClientId = Item.Id });
            }
        }

        private void SelectSituationMatrimoniale() {
            SelectedSituationMatrimoniale = Item.SituationMatrimoniale.GetDescription();
        }

        /// <summary>
        /// Replaces the client's addresses with those loaded from the data service, then fills the
        /// address fields from the first address. InputTextCodePostal is assigned before
        /// SelectedCodePostal so that SetItemAdresse can match on the postal code. A null Ville
        /// gives a null code, and that clears the address inputs.
        /// </summary>
        public void DisplayItemAdresse()
        {
            Item.AdresseClient = _dataService.GetClientAdresses(Item.Id);
            if (Item.AdresseClient!=null &&Item.AdresseClient.Any())
            {
                AdresseChamp1 = Item.FirstAdresseClient.Champ1;
                InputTextCodePostal = Item.FirstAdresseClient.Ville?.ViCodepostal;
                SelectedCodePostal = Item.FirstAdresseClient.Ville?.CodePostalWithCommune;
            }
        }

        /// <summary>
        /// Recomputes every validity flag from Item. Validation passes only when the name, first
        /// name, birth date, marital status and title are present, and when the partner date holds
        /// where required.
        /// </summary>
        public override Task<bool> IsValid()
        {
            IsValidName = !string.IsNullOrEmpty(Item.Nom);
            IsValidFirstName = !string.IsNullOrEmpty(Item.Prenom);
            IsValidDateNaissance = (Item.DateDeNaissance != null && Item.DateDeNaissance > DateTime.MinValue && Item.DateDeNaissance < DateTime.Now);


            // These null checks matter only if SituationMatrimoniale and Titre are nullable on the
            // Client type.
            IsValidSituationMatrimoniale = Item.SituationMatrimoniale != null;
            IsValidTitre = Item.Titre != null;

            if (Item.SituationMatrimoniale == ESituationMatrimoniale.Seul || Item.SituationMatrimoniale == ESituationMatrimoniale.Divorcé || Item.SituationMatrimoniale == ESituationMatrimoniale.Veuf)
                IsValidDateNaissanceConjoint = true;
            else
                IsValidDateNaissanceConjoint = (Item.DateDeNaissanceConjoint != null && Item.DateDeNaissanceConjoint > DateTime.MinValue && Item.DateDeNaissanceConjoint < DateTime.Now);





           

            if (!(IsValidDateNaissance && IsValidName && IsValidFirstName && IsValidSituationMatrimoniale && IsValidTitre && IsValidDateNaissanceConjoint))
            {
                // Sends an empty string with the "GotFocusErreur" token, so a registered listener
                // can move focus to the first field in error.
                MessengerInstance.Send(string.Empty, "GotFocusErreur");
                return Task.FromResult(false);
            }

            return Task.FromResult(true);
        }           
        #endregion Methods

        /// <summary>
        /// The base navigation step runs first, then the client is saved. When validation fails,
        /// the user sees the required-fields message while leaving the screen.
        /// </summary>
        public override void OnNavigateFrom()
        {
            base.OnNavigateFrom();
            SauvegarderClient();
        }
    }
}
