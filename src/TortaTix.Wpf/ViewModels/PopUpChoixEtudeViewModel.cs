/*
 * Backs the pop-up where the adviser picks the kind of study to create for a client, then builds
 * it, pre-fills it from the client's earlier studies and navigates to its screen. Three check
 * properties act as a radio group: setting one to true records its mission in MissionSelected,
 * which starts as the retirement simulation. On Continuer a retirement simulation copies career
 * years and point totals, an SREM study copies the answers of the last such study, and an
 * AP study starts empty; the modal closes before navigation.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;
using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpChoixEtudeViewModel : ModalViewModel
    {
        private readonly IDataService _dataService;
        private readonly IDialogService _dialogService;

        /// <summary>
        /// Passed to RaisePropertyChanged, so each must match its property's name for bindings to
        /// refresh.
        /// </summary>
        public const string IsCheckedSRPropertyName = "IsCheckedSR";
        public const string IsCheckedAPPropertyName = "IsCheckedAP";

        private bool _isCheckedAP;
        public bool IsCheckedAP
        {
            get
            {
                return _isCheckedAP;
            }

            set
            {
                // The mission is set before the equality test so that re-checking an already
                // checked option still makes it the selected one; setting false never changes
                // MissionSelected, so the option set to true last wins.
                if (value == true)
                    MissionSelected = EMission.AP;
                if (_isCheckedAP == value)
                {
                    return;
                }

                _isCheckedAP = value;

                if (value == true)
                    MissionSelected = EMission.AP;

                // Update bindings, no broadcast
                RaisePropertyChanged(IsCheckedAPPropertyName);
            }
        }

        public const string IsCheckedSRemPropertyName = "IsCheckedSRem";
        private bool _isCheckedSRem;

        public bool IsCheckedSRem
        {
            get
            {
                return _isCheckedSRem;
            }

            set
            {
                if (value == true)
                    MissionSelected = EMission.SREM;
                if (_isCheckedSRem == value)
                {
                    return;
                }

                _isCheckedSRem = value;

                if (value == true)
                    MissionSelected = EMission.SREM;

                // Update bindings, no broadcast
                RaisePropertyChanged(IsCheckedSRemPropertyName);
            }
        }

        /// <summary>
        /// The client the study is for; Item.Id keys every lookup in the data service, so Item must
        /// be set before Continuer runs or it throws.
        /// </summary>
        public Client Item{ get; set; }

        private RelayCommand _continuerCommand;
        public RelayCommand ContinuerCommand
        {
            get
            {
                return _continuerCommand ?? (_continuerCommand = new RelayCommand(ExecuteContinuerCommand));
            }
        }

        public PopUpChoixEtudeViewModel(IDialogService dialogService, IDataService dataService)
        {
            _dialogService = dialogService;
            _dataService = dataService;
            // _isCheckedSR already starts true, so this call only assigns MissionSelected and
            // returns without raising a change.
            IsCheckedSR = true;
            MissionSelected = EMission.SR;
        }

        private bool _isCheckedSR = true;

        public EMission MissionSelected { get; set; }

        public bool IsCheckedSR
        {
            get
            {
                return _isCheckedSR;
            }

            set
            {
                if (value == true)
                    MissionSelected = EMission.SR;
                if (_isCheckedSR == value)
                {
                    return;
                }

                _isCheckedSR = value;

                if (value == true)
                    MissionSelected = EMission.SR;

                // Update bindings, no broadcast
                RaisePropertyChanged(IsCheckedSRPropertyName);
            }
        }

        private void ExecuteContinuerCommand()
        {
            var sw = Stopwatch.StartNew();
            NavigationService.Instance.MissionCourante = MissionSelected;

            // Default construction for the chosen mission; the SREM branch replaces it, and
            // an AP study is kept as is with nothing copied.
            var etude = new Etude(Item.Id, MissionSelected);
            if (MissionSelected == EMission.SR)
            {
                // Starts empty so a client with no earlier study, or none with career years, still
                // gets a non-null collection.
                etude.AnneeCarrieres = new ObservableCollection<AnneeCarriere>();
                if (_dataService.ListeClientsWithEtudes[Item.Id].Etude.Any())
                {
                    if (_dataService.ListeClientsWithEtudes[Item.Id].Etude.Any(et => et.AnneeCarrieres.Any()))
                    {
                        etude.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(_dataService.GetCarriere(etude, ETypeCarriere.Simulation));
                        //AJOUT DE L'HYPOTHESE SANS COTISATION DANS LA LISTE
                        foreach (var group in etude.AnneeCarrieres.ToList().Where(ac => ac.IdHypothese != null && ac.Annee == (DateTime.UtcNow.Year - 1)).GroupBy(ac => ac.Regime))
                        {
                            // Among rows that carry a hypothesis and are dated the year before the
                            // current UTC year, each regime keeps only its first row, with its
                            // hypothesis cleared, and the rest are removed. With three such rows
                            // for one regime, the first loses its IdHypothese, then i runs 2 then
                            // 1 and removes the other two. Grouping runs over a ToList snapshot,
                            // so removing from the live collection does not break the enumeration.
                            group.ElementAt(0).IdHypothese = null;
                            if (group.Count() > 1)
                            {
                                for (int i = group.Count() - 1; i > 0; i--)
                                {
                                    etude.AnneeCarrieres.Remove(group.ElementAt(i));
                                }
                            }
                        }
                        // Point totals come from the client's last study of any mission, not only
                        // from retirement simulations.
                        GetTotauxPointsLastEtude(etude);
                    }
                }
            }
            else if (MissionSelected == EMission.SREM)
            {
                // EtudeSrem is built without arguments, so mission and client are set by hand
                // before answers are copied.
                etude = new EtudeSrem();
                etude.MissionId = EMission.SREM;
                etude.IdClient = Item.Id;

                GetReponsesDerniereEtude(etude);
            }
            ClientHelper.ListeClientRefresh();

            // Stopped here, so the timing covers building the study and refreshing the client
            // list, not closing or navigation.
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpChoixEtudeViewModel/AddNewEtudeCommand"), sw.Elapsed.TotalSeconds);
            ViewModelLocator.RachatCalculVM.ClearDatas();
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            ViewModelLocator.ModalVM.CloseModal();

            // The loading pop-up gets the mission's enum name, and TypeHelper maps the mission to
            // the page type that receives the study as its navigation parameter.
            ViewModelLocator.PopupChargementVM.Init(etude.MissionId.ToString());
            NavigationService.Instance.Navigate(TypeHelper.GetTypeEtude(etude.MissionId), etude);
        }

        /// <summary>
        /// Takes the client's last study with mission SREM, last meaning last in the stored
        /// list order, and copies only answers of type Reponses, each rebuilt as a new Reponse for
        /// the new study's client so no answer object is shared. With no such study nothing is
        /// added.
        /// </summary>
        public void GetReponsesDerniereEtude(Etude newEtude)
        {
            var listeEtudes = _dataService.ListeClientsWithEtudes[newEtude.IdClient].Etude;

            if (listeEtudes.Any())
            {
                var derniereEtude = listeEtudes.LastOrDefault(x => x.MissionId == EMission.SREM);
                if (derniereEtude != null)
                {
                    foreach (var rep in new ObservableCollection<Reponse>(derniereEtude.Reponses.Where(rep => rep.TypeReponse == ETypeReponse.Reponses)))
                    {
                        newEtude.Reponses.Add(new Reponse((int)rep.CodeQuestion, rep.Valeur, newEtude.IdClient));
                    }
                }
            }
        }

        /// <summary>
        /// Looks up the last study of any mission by Item.Id rather than newEtude.IdClient. Each
        /// total is copied only when non-null, so a null earlier value leaves the new study's own
        /// value untouched: if only TotalPointsArrco is set, only that one is copied.
        /// </summary>
        public void GetTotauxPointsLastEtude(Etude newEtude)
        {
            var listeEtudes = _dataService.ListeClientsWithEtudes[Item.Id].Etude;

            if (listeEtudes.Any())
            {
                var derniereEtude = listeEtudes.LastOrDefault();
                if(derniereEtude != null)
                {
                    var TotalPointsArrco = derniereEtude.TotalPointsArrco;
                    var TotalPointsAgircTB = derniereEtude.TotalPointsAgircTB;
                    var TotalPointsAgircTC = derniereEtude.TotalPointsAgircTC;
                    var TotalPointsIrcantec = derniereEtude.TotalPointsIrcantec;
                    var TotalPointsAutres = derniereEtude.TotalPointsAutres;

                    var TotalPointsBase_PL = derniereEtude.TotalPointsBase_PL;
                    var TotalPointsSectionB_PL = derniereEtude.TotalPointsSectionB_PL;
                    var TotalPointsSectionC_PL = derniereEtude.TotalPointsSectionC_PL;

                    var TotalPointsBase_MSA = derniereEtude.TotalPointsBase_MSA;
                    var TotalPointsComp_MSA = derniereEtude.TotalPointsComp_MSA;
                    if (TotalPointsArrco != null) newEtude.TotalPointsArrco = TotalPointsArrco;
                    if (TotalPointsAgircTB != null) newEtude.TotalPointsAgircTB = TotalPointsAgircTB;
                    if (TotalPointsAgircTC != null) newEtude.TotalPointsAgircTC = TotalPointsAgircTC;
                    if (TotalPointsIrcantec != null) newEtude.TotalPointsIrcantec = TotalPointsIrcantec;
                    if (TotalPointsAutres != null) newEtude.TotalPointsAutres = TotalPointsAutres;

                    if (TotalPointsBase_PL != null) newEtude.TotalPointsBase_PL = TotalPointsBase_PL;
                    if (TotalPointsSectionB_PL != null) newEtude.TotalPointsSectionB_PL = TotalPointsSectionB_PL;
                    if (TotalPointsSectionC_PL != null) newEtude.TotalPointsSectionC_PL = TotalPointsSectionC_PL;

                    if (TotalPointsBase_MSA != null) newEtude.TotalPointsBase_MSA = TotalPointsBase_MSA;
                    if (TotalPointsComp_MSA != null) newEtude.TotalPointsComp_MSA = TotalPointsComp_MSA;
                }
            }


        }
    }
}
