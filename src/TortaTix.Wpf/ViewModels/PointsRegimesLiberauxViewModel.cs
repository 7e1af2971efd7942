/*
 * Drives the independent and liberal-profession slice of a career table. It narrows the full list
 * of career years to the matching rows and keeps three point totals, which are either summed from
 * those rows or typed by hand. It also flags rows whose points and quarters disagree.
 * NavigateLoaded runs the chain in order: filter, totals, quarter totals, then validation.
 * GetTotauxPoints asks EnabledPointsTxt whether totals come from the rows or from the Item's _PL
 * fields, and IsValid copies typed totals back to Item before the base checks run.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Views.Windows;
using GalaSoft.MvvmLight.Command;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using GalaSoft.MvvmLight.Threading;
using Welvovo.Controls.VNext;
using Welvovo.Model;
using Welvovo.Model.Entity;
using Syncfusion.UI.Xaml.Grid;
using Syncfusion.Data;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.ViewModels
{
    public class PointsRegimesLiberauxViewModel : TableauCarriereViewModel
    {
        #region commandes
        /// <summary>
        /// Backing field for the lazily created command; it is built on first read and the same
        /// instance is returned afterwards.
        /// </summary>
        RelayCommand _CheckPointsCommand;
        /// <summary>
        /// Gets the CheckPointsCommand.
        /// </summary>
        public RelayCommand CheckPointsCommand
        {
            get
            {
                return _CheckPointsCommand
                    ?? (_CheckPointsCommand = new RelayCommand(
                    () => ExecuteCheckPointsCommand()));
            }
        }

        /// <summary>
        /// Opens the points-check dialog modally and dims the main window for as long as it is
        /// open.
        /// </summary>
        private void ExecuteCheckPointsCommand()
        {
            var stopwatch = Stopwatch.StartNew();
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            VerificationPointsAgircArrco MyVerificationPointsAgircArrco = new VerificationPointsAgircArrco();
            // The dialog's view model is initialised before ShowDialog so the window has its
            // client, item and year rows ready when it appears. The rows passed are the Carriere
            // years whose regime group is MSA.
            ViewModelLocator.PopUpVerificationPointsAgircArccoVM.Init(
                _dataService.GetClient(Item.IdClient),
                Item,
                new ObservableCollection<AnneeCarriere>(Carriere.Where(ac => ac.Regime.IdGroupeRegimes == EGroupeRegimes.Reg_MSA)),
                PopUpVerificationPointsAgircArccoViewModel.KindOfAnnee.PL,
                MyVerificationPointsAgircArrco
            );
            // ShowDialog blocks until the window closes, so the stopwatch measures the whole time
            // the dialog stays open.
            MyVerificationPointsAgircArrco.ShowDialog();
            stopwatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry(string.Concat(nameof(TableauCarriereViewModel), "/", nameof(ExecuteCheckPointsCommand))), stopwatch.Elapsed.TotalSeconds);

            // Restores the opacity changed before the dialog opened; each ChangeWindowOpacity call
            // is paired with this reset.
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }
        #endregion        

        /// <summary>
        /// The three point totals below feed the total boxes. They are either sums over the
        /// filtered rows or, when manual entry is enabled, the Item's _PL totals.
        /// </summary>
        public const string PointsBasePropertyName = "PointsBase";
        private double _pointsBase = 0.0;


        /// <summary>
        /// Sets and gets the PointsBase property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public double PointsBase
        {
            get
            {
                return _pointsBase;
            }

            set
            {
                // Uses exact double equality, so a value equal to the current one raises no
                // PropertyChanged and the UI is not refreshed needlessly.
                if (_pointsBase == value)
                {
                    return;
                }

                _pointsBase = value;
                RaisePropertyChanged(PointsBasePropertyName);
            }
        }


        public const string PointsSectionBPropertyName = "PointsSectionB";
        private double _pointsSectionB = 0.0;


        /// <summary>
        /// Sets and gets the PointsSectionB property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public double PointsSectionB
        {
            get
            {
                return _pointsSectionB;
            }

            set
            {
                if (_pointsSectionB == value)
                {
                    return;
                }

                _pointsSectionB = value;
                RaisePropertyChanged(PointsSectionBPropertyName);
            }
        }


        public const string PointsSectionCPropertyName = "PointsSectionC";
        private double _pointsSectionC = 0.0;


        /// <summary>
        /// Sets and gets the PointsSectionC property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public double PointsSectionC
        {
            get
            {
                return _pointsSectionC;
            }

            set
            {
                if (_pointsSectionC == value)
                {
                    return;
                }

                _pointsSectionC = value;
                RaisePropertyChanged(PointsSectionCPropertyName);
            }
        }

        /// <summary>
        /// The base class receives the Independants regime group.
        /// </summary>
        public PointsRegimesLiberauxViewModel(IDataService dataService, IWebDataService webDataService, IDataWebApiService dataWebApiService, IDialogService dialogService, INotificationService notificationService, IDocumentService documentService) : base(dataService, webDataService, dataWebApiService, dialogService, notificationService, EGroupeRegimes.Independants, documentService)
        {
            // Offers every regime of the _gpesRegimes groups except the one fetched with acronym
            // "AF". Matching goes through RegimeParAcronymeComparer, so the exclusion works by
            // acronym rather than by object identity.
            List<Regime> TousLesRegime = _dataService.GetRegimeList(_gpesRegimes);
            List<Regime> regimesPasMicroCipav = new List<Regime>() { _dataService.GetRegime("AF") };
            Regimes = new List<Regime>(TousLesRegime.Except(regimesPasMicroCipav, new RegimeParAcronymeComparer()));
        }


        #region SaisieExpressCommand
        /// <summary>
        /// Gets the SaisieExpressCommand.
        /// </summary>
        public RelayCommand OpenSaisieExpressCommand
        {
            get
            {
                // Built once on first read, like CheckPointsCommand.
                return _openSaisieExpressCommand
                    ?? (_openSaisieExpressCommand = new RelayCommand(
                    () =>
                    {
                        var stopwatch = Stopwatch.StartNew();
                        ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                        SaisieExpress MyWin = new SaisieExpress();
                        // Quick entry is opened for the Item with only the "MICROCIPAV" regime
                        // offered, and it receives this view model and its own window.
                        ViewModelLocator.SaisieExpressRdCVM.Init(Item, ETypeCarriere.Regime, EGroupeRegimes.Independants, new List<Regime> { _dataService.GetRegime("MICROCIPAV") }, this, MyWin);
                        MyWin.ShowDialog();
                        stopwatch.Stop();
                        App.InsightHelper.TrackEvent(new EventTelemetry(nameof(PointsRegimesLiberauxViewModel) + "/" + nameof(OpenSaisieExpressCommand)), stopwatch.Elapsed.TotalSeconds);
                        ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    }));
            }
        }
        #endregion

        /// <summary>
        /// The order matters: totals and validation read Carriere, so the year rows must be
        /// filtered first.
        /// </summary>
        public override void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("PointsRegimesLiberaux"));
            base.NavigateLoaded();
            FiltrerCarriere(Item?.AnneeCarrieres);
            // Passing null means no extra row is added to the totals.
            GetTotauxPoints(null);
            CalculerTotalTrimestres(null);
            ValiderCarriere();
        }

        /// <summary>
        /// Keeps a career year only if it meets all of these: it has a regime, its year is at most
        /// MaxYearsValue, and its regime group is among the _gpesRegimes flags. It must also have
        /// either no other-situation attachment id or one of the listed ids, which are the same set
        /// ConditionPL accepts.
        /// </summary>
        protected override void FiltrerCarriere(ObservableCollection<AnneeCarriere> carriereComplete)
        {
            Carriere = new ObservableCollection<AnneeCarriere>(carriereComplete.Where(ac =>
                ac.Regime != null && ac.Annee <= MaxYearsValue && _gpesRegimes.HasFlag(ac.Regime.IdGroupeRegimes) &&
                (!ac.IdRegimeRattachementAutreSituation.HasValue ||
                 (ac.IdRegimeRattachementAutreSituation.HasValue &&
                  (ac.IdRegimeRattachementAutreSituation == 3
                  || ac.IdRegimeRattachementAutreSituation == 4
                  || ac.IdRegimeRattachementAutreSituation == 5
                  || ac.IdRegimeRattachementAutreSituation == 6
                  || ac.IdRegimeRattachementAutreSituation == 13
                  || ac.IdRegimeRattachementAutreSituation == 16
                  || ac.IdRegimeRattachementAutreSituation == 21
                  || ac.IdRegimeRattachementAutreSituation == 22
                  || ac.IdRegimeRattachementAutreSituation == 23
                  || ac.IdRegimeRattachementAutreSituation == 24
                  || ac.IdRegimeRattachementAutreSituation == 26
                  || ac.IdRegimeRattachementAutreSituation == 27)))));
            // Every year that is not kept goes to AnneesCarriereAutres.
            // AnneeCarriereToExceptComparer decides which years count as already kept.
            AnneesCarriereAutres = new ObservableCollection<AnneeCarriere>(carriereComplete.Except(Carriere, new AnneeCarriereToExceptComparer()));
            // ContientDonnees is true as soon as one row survives the filter.
            ContientDonnees = Carriere.Any();
            base.FiltrerCarriere(carriereComplete);
        }

        /// <summary>
        /// Calcule les totaux de points, tout en prenant en compte une annee carriere donnée pour les totaux trimestres
        /// </summary>
        /// <param name="anneeCarriereTraitee"></param>
        protected override void GetTotauxPoints(AnneeCarriere anneeCarriereTraitee)
        {
            // With no filtered rows there is nothing to total, so the three totals keep their
            // current values.
            if (Carriere == null)
            {
                return; // Sortie directe si la carrière est null
            }

            // Utilisez ToList pour éviter la modification d'une collection pendant l'itération
            var carriereList = Carriere.ToList();
            // The totals work on a copy of Carriere, so Carriere itself is never changed. A year
            // being edited is added once, only when it is not already contained, so it is neither
            // missed nor counted twice.
            if (anneeCarriereTraitee != null && !carriereList.Contains(anneeCarriereTraitee))
            {
                carriereList.Add(anneeCarriereTraitee); // Ajoute l'annee carriere a la liste
            }
            // This must run before the branch below: it sets IsTotauxPointsTxtEnabled and may
            // reset the Item's _PL totals to 0.
            EnabledPointsTxt();
            if (IsTotauxPointsTxtEnabled == false)
            {
                // Rows drive the totals. For example, two rows with PointsArrco 10 and 15 give
                // PointsBase 25; TotalPointsAgirc feeds section B and PointsAutres feeds section
                // C.
                PointsBase = carriereList.Sum(obj => obj.PointsArrco);
                PointsSectionB = carriereList.Sum(obj => obj.TotalPointsAgirc);
                PointsSectionC = carriereList.Sum(obj => obj.PointsAutres);
            }
            else if (IsTotauxPointsTxtEnabled == true)
            {
                // Valeurs déjà présente venant du WS

                if (Item.TotalPointsBase_PL.HasValue)
                    PointsBase = Item.TotalPointsBase_PL.Value;
                // Manual mode: each total takes the Item's stored value only when it has one,
                // otherwise the displayed total is left as it is.
                if (Item.TotalPointsSectionB_PL.HasValue)
                    PointsSectionB = Item.TotalPointsSectionB_PL.Value;
                if (Item.TotalPointsSectionC_PL.HasValue)
                    PointsSectionC = Item.TotalPointsSectionC_PL.Value;
            }
            base.GetTotauxPoints(anneeCarriereTraitee);
        }

        /// <summary>
        /// Manual entry is enabled only in one case: Carriere has rows, at least one has a regime,
        /// every row has zero Arrco, Agirc-total and other points, and the screen is editable.
        /// </summary>
        protected override void EnabledPointsTxt()
        {
            if (Carriere.Any())
            {
                if (Carriere.Any(obj => obj.Regime != null))
                {
                    if (Carriere.All(obj => obj.PointsArrco == 0 && obj.TotalPointsAgirc == 0 && obj.PointsAutres == 0) && !IsReadOnly)
                    {
                        IsTotauxPointsTxtEnabled = true;
                        return; // Si toutes les entrées sont a 0 on active la possibilité de rentrer les points a la main
                    }
                }
            }
            // In every other case manual entry is disabled. When the screen is editable, the
            // Item's three _PL totals are also reset to 0, so earlier typed values do not reappear
            // the next time manual mode turns on. Read-only screens leave the Item untouched.
            if (IsReadOnly)
            {
                IsTotauxPointsTxtEnabled = false;
            }
            else
            {
                // Saisie manuelle désactivée : on remet les totaux a 0

                Item.TotalPointsBase_PL = 0;
                Item.TotalPointsSectionB_PL = 0;
                Item.TotalPointsSectionC_PL = 0;
                IsTotauxPointsTxtEnabled = false;
            }

        }

        /// <summary>
        /// Requires a regime first. A row then qualifies either by one of the listed regime
        /// acronyms or by one of the listed other-situation attachment ids; either one alone is
        /// enough.
        /// </summary>
        private bool ConditionPL(AnneeCarriere ac)
        {
            return ac.Regime != null
                   && (ac.Regime.Acronyme == "CARCDSF-CD"
                   || ac.Regime.Acronyme == "CARCDSF-SF"
                   || ac.Regime.Acronyme == "CARMF"
                   || ac.Regime.Acronyme == "CARPIMKO"
                   || ac.Regime.Acronyme == "CARPV"
                   || ac.Regime.Acronyme == "CAVAMAC"
                   || ac.Regime.Acronyme == "CAVEC"
                   || ac.Regime.Acronyme == "CAVOM"
                   || ac.Regime.Acronyme == "CAVP"
                   || ac.Regime.Acronyme == "CIPAV"
                   || ac.Regime.Acronyme == "CNBF"
                   || ac.Regime.Acronyme == "CPRN"


                   || ac.IdRegimeRattachementAutreSituation == 3
                   || ac.IdRegimeRattachementAutreSituation == 4
                   || ac.IdRegimeRattachementAutreSituation == 5
                   || ac.IdRegimeRattachementAutreSituation == 6
                   || ac.IdRegimeRattachementAutreSituation == 13
                   || ac.IdRegimeRattachementAutreSituation == 16
                   || ac.IdRegimeRattachementAutreSituation == 21
                   || ac.IdRegimeRattachementAutreSituation == 22
                   || ac.IdRegimeRattachementAutreSituation == 23
                   || ac.IdRegimeRattachementAutreSituation == 24
                   || ac.IdRegimeRattachementAutreSituation == 26
                   || ac.IdRegimeRattachementAutreSituation == 27);
        }
       


        /// <summary>
        /// The condition passed in by the caller is ignored, and ConditionPL is always used
        /// instead.
        /// </summary>
        protected override void RattacherAnneeCarrieresAutresSituationsAUnRegime(ObservableCollection<AnneeCarriere> carriere, Func<AnneeCarriere, bool> condition)
        {
            // Appel de la méthode de base
            base.RattacherAnneeCarrieresAutresSituationsAUnRegime(carriere, ConditionPL);
        }

        /// <summary>
        /// The duplication hint is shown only under three conditions: a previous row was received,
        /// the message's type is this view model's type, and CompareAc accepts the new row.
        /// </summary>
        protected override void AfficherToastDupliquerLigne(Tuple<AnneeCarriere, Type> objetsReceptionnes)
        {
            var anneeCarriere = objetsReceptionnes.Item1;
            var typeObjet = objetsReceptionnes.Item2;
            // Traitez le message et l'objet en utilisant les informations maintenant disponibles
            if (_lastAnneeCarriere != null && typeObjet == GetType() && CompareAc(anneeCarriere))
            {
                _notificationService.Show(string.Empty, "Vous avez la possibilité de dupliquer une ligne facilement. Positionnez vous à la fin de la ligne que vous voulez dupliquer, et cliquez sur l'icône correspondante (la deuxième).", @"/TortaTix;component/images/information.png");
            }
            // The received row is recorded as the last one whether or not the hint was shown, so
            // the next message is compared against it.
            _lastAnneeCarriere = anneeCarriere;
        }

        /// <summary>
        /// When manual entry is active, the typed totals are written to the Item's _PL fields
        /// before base validation runs. They are taken from the locator's PointsRegimesLiberauxVM
        /// instance.
        /// </summary>
        public override Task<bool> IsValid()
        {
            if (IsTotauxPointsTxtEnabled)
            {
                Item.TotalPointsBase_PL = ViewModelLocator.PointsRegimesLiberauxVM.PointsBase;
                Item.TotalPointsSectionB_PL = ViewModelLocator.PointsRegimesLiberauxVM.PointsSectionB;
                Item.TotalPointsSectionC_PL = ViewModelLocator.PointsRegimesLiberauxVM.PointsSectionC;
            }
            return base.IsValid();
        }

        /// <summary>
        /// The base validation runs first. The three point-field errors are then cleared and
        /// rebuilt, so errors from an earlier edit do not linger.
        /// </summary>
        protected override void ValiderPointsRevenu(AnneeCarriere anneeCarriere)
        {
            base.ValiderPointsRevenu(anneeCarriere);
            anneeCarriere.ClearExternalErrors(nameof(anneeCarriere.PointsArrco));
            anneeCarriere.ClearExternalErrors(nameof(anneeCarriere.PointsAgircTB));
            anneeCarriere.ClearExternalErrors(nameof(anneeCarriere.PointsAutres));
            // The sum adds PointsAgircTB, PointsAutres and PointsArrco.
            var sommePoints = anneeCarriere.PointsAgircTB + anneeCarriere.PointsAutres + anneeCarriere.PointsArrco;
            // Quarters with no points, for example Trimestres 4 and a sum of 0, mark all three
            // point fields with the same error.
            if (anneeCarriere.Trimestres > 0 && sommePoints == 0)
            {
                anneeCarriere.AddExternalError(nameof(anneeCarriere.PointsArrco), "Cette année affiche des trimestres sans point");
                anneeCarriere.AddExternalError(nameof(anneeCarriere.PointsAgircTB), "Cette année affiche des trimestres sans point");
                anneeCarriere.AddExternalError(nameof(anneeCarriere.PointsAutres), "Cette année affiche des trimestres sans point");
            }
            // Points with no quarters, for example Trimestres 0 and a sum of 12.5, mark all three
            // fields. This case and the one above cannot both be true for a row.
            if (anneeCarriere.Trimestres == 0 && sommePoints > 0)
            {
                anneeCarriere.AddExternalError(nameof(anneeCarriere.PointsArrco), "Cette année affiche des points sans trimestre");
                anneeCarriere.AddExternalError(nameof(anneeCarriere.PointsAgircTB), "Cette année affiche des points sans trimestre");
                anneeCarriere.AddExternalError(nameof(anneeCarriere.PointsAutres), "Cette année affiche des points sans trimestre");
            }
        }

    }
}
