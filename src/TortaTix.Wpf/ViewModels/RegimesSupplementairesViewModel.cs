/*
 * The supplementary schemes page. It holds one contract screen (EcranContrat) per contract type of
 * ContratSupp (AUCUN and the two BRCE_ branch values are not contract types), each listing the
 * stored contracts of its type, and a contract being entered for the selected type, saved through
 * SauvegarderContratSupp. The study it is navigated to is handed on to the schemes' detail table
 * (PopUpDetailRegimesSupplementairesViewModel), shown on the same page.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using TortaTix.Wpf.Model.RegimeSupp;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.CustomListView;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.ViewModels
{
    public class RegimesSupplementairesViewModel : NavigationFrameViewModel<Etude>
    {
        private readonly IDataService _dataService;

        public RegimesSupplementairesViewModel(IDataService dataService)
        {
            _dataService = dataService;
        }

        #region Accessors

        /// <summary>
        /// One screen per contract type, in the order of the enum.
        /// </summary>
        public List<EcranContrat> EcransContrats { get; } = Enum.GetValues(typeof(ContratSupp.ETypeContrat)).Cast<ContratSupp.ETypeContrat>()
            .Where(t => t > ContratSupp.ETypeContrat.BRCE_CONTRATS_SUPP)
            .Select(t => new EcranContrat { TypeContrat = t, Title = t.ToString() }).ToList();

        public Array TypesSortie => Enum.GetValues(typeof(ContratSupp.ETypeSortie));

        public const string EcranContratSelectionnePropertyName = "EcranContratSelectionne";
        private EcranContrat _ecranContratSelectionne;

        /// <summary>
        /// Choosing a contract type shows its contracts and starts a new contract of that type.
        /// </summary>
        public EcranContrat EcranContratSelectionne
        {
            get
            {
                return _ecranContratSelectionne;
            }

            set
            {
                if (_ecranContratSelectionne == value)
                {
                    return;
                }

                _ecranContratSelectionne = value;
                RaisePropertyChanged(EcranContratSelectionnePropertyName);
                ContratSaisi = value == null ? null : new ContratSupp { Type = value.TypeContrat };
            }
        }

        public const string ContratSaisiPropertyName = "ContratSaisi";
        private ContratSupp _contratSaisi;

        /// <summary>
        /// The contract being entered for the selected type.
        /// </summary>
        public ContratSupp ContratSaisi
        {
            get
            {
                return _contratSaisi;
            }

            set
            {
                if (_contratSaisi == value)
                {
                    return;
                }

                _contratSaisi = value;
                RaisePropertyChanged(ContratSaisiPropertyName);
            }
        }

        #endregion

        #region SauvegarderContratCommand

        private RelayCommand _sauvegarderContratCommand;

        public RelayCommand SauvegarderContratCommand => _sauvegarderContratCommand ?? (_sauvegarderContratCommand =
                                                             new RelayCommand(async () => await ExecuteSauvegarderContratCommand()));

        /// <summary>
        /// Saves the contract entered, reloads the contracts of its type and starts a new one.
        /// </summary>
        private async Task ExecuteSauvegarderContratCommand()
        {
            var ecran = EcranContratSelectionne;
            _dataService.SauvegarderContratSupp(ContratSaisi);
            ContratSaisi = new ContratSupp { Type = ecran.TypeContrat };
            await ChargerContrats(ecran);
        }

        #endregion

        #region Methodes

        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("RegimesSupplementaires"));
            foreach (var ecran in EcransContrats) _ = ChargerContrats(ecran);
            if (EcranContratSelectionne == null) EcranContratSelectionne = EcransContrats.First();
            base.OnNavigateTo(argument);
            ViewModelLocator.PopUpDetailRegimesSupplementairesVM.OnNavigateTo(argument);
        }

        /// <summary>
        /// Fills the screen's list with the stored contracts of its type.
        /// </summary>
        private async Task ChargerContrats(EcranContrat ecran)
        {
            var contrats = await _dataService.ObtenirContratsSuppByType(ecran.TypeContrat);
            ecran.ListContrats = contrats.Select(c => new ContentItem { IdItem = c.Id, AttachedObject = c, BigTitre1 = c.Nom, BigTitre2 = c.NomOrganisme }).ToList();
        }

        #endregion
    }
}
