/*
 * Shows and checks the points table for the agricultural (MSA) pension schemes, built on the
 * shared career-table view model for the `MSA_REGIMES` group. On load, it splits the item's career
 * years into the rows shown here and the remaining years. It then computes the points totals and
 * quarters and validates the career. Totals are either summed from the rows or typed in directly.
 * Direct entry is allowed only when the table has scheme rows that all carry zero points and the
 * page is editable. Each year is also checked so that quarters and points appear together.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.UserControls;
using TortaTix.Wpf.Views.Windows;
using Welvovo.Model;
using Welvovo.Model.Entity;
using MvvmDialogs.FrameworkDialogs.OpenFile;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System.Threading.Tasks;
using System.Windows;
using Microsoft.Win32;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.ViewModels
{
    using MvvmDialogs;

    /// <summary>
    /// The viewModel of the MSA regimes points table.
    /// </summary>
    public class PointsRegimeMsaViewModel : TableauCarriereViewModel
    {
        /// <summary>
        /// The <see cref="TotalPointsAVA" /> property's name.
        /// </summary>
        public const string TotalPointsAVAPropertyName = "TotalPointsAVA";
        private double _totalPointsAVA;

        public double TotalPointsAVA
        {
            get => this._totalPointsAVA;
            set
            {
                if (this._totalPointsAVA == value)
                {
                    return;
                }

                _totalPointsAVA = value;
                RaisePropertyChanged(TotalPointsAVAPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="TotalPointsComp" /> property's name.
        /// </summary>
        public const string TotalPointsCompPropertyName = "TotalPointsComp";
        private double _totalPointsComp;

        public double TotalPointsComp
        {
            get => this._totalPointsComp;
            set
            {
                if (this._totalPointsComp == value)
                {
                    return;
                }

                this._totalPointsComp = value;
                RaisePropertyChanged(TotalPointsCompPropertyName);
            }
        }

        #region Constructor

        /// <summary>
        /// Loads the schemes of the MSA group and removes the one with acronym "AF", matched by
        /// acronym through `RegimeParAcronymeComparer`. The resulting list is what the table
        /// offers.
        /// </summary>
        public PointsRegimeMsaViewModel(IDataService dataService, IWebDataService webDataService, IDataWebApiService dataWebApiService,
            IDialogService dialogService, INotificationService notificationService, IDocumentService documentService)
            : base(dataService, webDataService, dataWebApiService, dialogService, notificationService, EGroupeRegimes.MSA_REGIMES, documentService)
        {
            List<Regime> lstHorsAF = _dataService.GetRegimeList(_gpesRegimes);
            Regimes = new List<Regime>(lstHorsAF.Except(new List<Regime> { _dataService.GetRegime("AF") }, new RegimeParAcronymeComparer()));
        }

        #endregion

        #region Relay Commands

        public RelayCommand OpenSaisieExpressCommand
        {
            get =>
                _openSaisieExpressCommand ?? (_openSaisieExpressCommand = new RelayCommand(() =>
                {
                    // The timer spans the whole modal dialog, so the telemetry records how long
                    // the user spent in quick entry.
                    var timer = Stopwatch.StartNew();
                    // The main window is dimmed while the modal dialog is open and restored after
                    // `ShowDialog` returns.
                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                    SaisieExpress saisieExpress = new SaisieExpress();
                    // Starts quick entry on the current item for the MSA group with career type
                    // `Rdc`, passing this view model and the window so results can come back to
                    // this table.
                    ViewModelLocator.SaisieExpressRdCVM.Init(Item, ETypeCarriere.Rdc,
                                                     EGroupeRegimes.MSA_REGIMES, null, this, saisieExpress);
                    saisieExpress.ShowDialog();
                    timer.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("PointsRegimeMsaViewModel/OpenSaisieExpressCommand"), timer.Elapsed.TotalSeconds);
                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                }));
        }

        #endregion

        #region Execution Commands Relay

        /// <summary>
        /// Expects an `object[]` holding the career year, a bool about attaching other-situation
        /// quarters, and a bool marking a user action. It forwards these to the base with a fourth
        /// argument set to false. A null parameter does nothing and records no telemetry.
        /// </summary>
        protected override void ExecuteValidateCommand(object parameter)
        {
            var timer = Stopwatch.StartNew();
            if (parameter != null)
            {
                object[] parameters = (object[])parameter;
                AnneeCarriere anneecarriere = (AnneeCarriere)parameters[0];
                bool doitRattacherRegimeTrimestreAutres = (bool)parameters[1];
                bool isUserAction = (bool)parameters[2];

                // The timer is stopped before the base validation, so the event measures only the
                // unpacking of the parameters.
                timer.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry("PointsRegimeMsaViewModel/ValidateCommand"), timer.Elapsed.TotalSeconds);

                base.ExecuteValidateCommand(new object[] {
                    anneecarriere,
                    doitRattacherRegimeTrimestreAutres,
                    isUserAction,
                    false
                });
            }
        }

        #endregion

        /// <summary>
        /// Order matters here. The rows must be filtered before the totals, the quarters count and
        /// the career validation read `Carriere`.
        /// </summary>
        public override void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("PointsRegimeMsa"));
            base.NavigateLoaded();
            FiltrerCarriere(Item.AnneeCarrieres);
            this.GetTotauxPoints((AnneeCarriere)null);
            this.CalculerTotalTrimestres((AnneeCarriere)null);
            this.ValiderCarriere();
        }

        #region Override

        /// <summary>
        /// Keeps a year when it has a scheme, is no later than `MaxYearsValue`, and its scheme's
        /// group flag is within `_gpesRegimes`. Its other-situation attachment id must also be null
        /// or one of the listed ids. Every year not kept goes to `AnneesCarriereAutres`, compared
        /// with `AnneeCarriereToExceptComparer`.
        /// </summary>
        protected override void FiltrerCarriere(ObservableCollection<AnneeCarriere> carriereComplete)
        {
            Carriere = new ObservableCollection<AnneeCarriere>(
                carriereComplete.Where(ac => (ac.Regime != null
                    && ac.Annee <= MaxYearsValue
                    && _gpesRegimes.HasFlag(ac.Regime.IdGroupeRegimes)
                    && (ac.IdRegimeRattachementAutreSituation == null
                        || ac.IdRegimeRattachementAutreSituation == 28
                        || ac.IdRegimeRattachementAutreSituation == 29
                        || ac.IdRegimeRattachementAutreSituation == 30
                        || ac.IdRegimeRattachementAutreSituation == 31
                        || ac.IdRegimeRattachementAutreSituation == 32
                        || ac.IdRegimeRattachementAutreSituation == 33
                        || ac.IdRegimeRattachementAutreSituation == 36))));
            AnneesCarriereAutres = new ObservableCollection<AnneeCarriere>(carriereComplete.Except(Carriere, new Helpers.AnneeCarriereToExceptComparer()));
            // `ContientDonnees` is true as soon as at least one row passed the filter.
            ContientDonnees = Carriere.Any();
            base.FiltrerCarriere(carriereComplete);
        }

        /// <summary>
        /// Computes the two points totals from the table rows, or takes them from the item when
        /// direct entry is enabled. The base implementation then runs in both cases.
        /// </summary>
        protected override void GetTotauxPoints(AnneeCarriere anneeCarriereTraitee = null)
        {
            if (Carriere != null)
            {
                List<AnneeCarriere> lstCarrieres = Carriere.ToList();
                // The year being processed is added when it is not already a row, so its points
                // count in the sums.
                if (anneeCarriereTraitee != null && !lstCarrieres.Contains(anneeCarriereTraitee))
                {
                    lstCarrieres.Add(anneeCarriereTraitee);
                }

                // Must run first, because the choice between summing and using stored totals
                // depends on the flag it sets.
                this.EnabledPointsTxt();

                if (!IsTotauxPointsTxtEnabled)
                {
                    // The AVA total sums `PointsArrco`, and the complementary total sums
                    // `TotalPointsAgirc`. For example, two rows with `PointsArrco` 10 and 15 give
                    // a `TotalPointsAVA` of 25.
                    TotalPointsAVA = lstCarrieres.Sum(obj => obj.PointsArrco);
                    TotalPointsComp = lstCarrieres.Sum(obj => obj.TotalPointsAgirc);
                }
                else
                {
                    if (IsTotauxPointsTxtEnabled)
                    {
                        // With direct entry, a null stored total leaves the property at its
                        // previous value.
                        if (Item.TotalPointsBase_MSA != null)
                        {
                            TotalPointsAVA = (double)Item.TotalPointsBase_MSA;
                        }
                        if (Item.TotalPointsComp_MSA != null)
                        {
                            TotalPointsComp = (double)Item.TotalPointsComp_MSA;
                        }
                    }
                }
            }
            base.GetTotauxPoints(anneeCarriereTraitee);
        }

        /// <summary>Indique s'il faut autoriser ou non la saisie directe des totaux de points dans les textbox (si on arrive sur la page alors qu'il n'y a aucun regime dans le tableau ..)</summary>
        protected override void EnabledPointsTxt()
        {
            // Direct entry is enabled only when the table has rows, at least one row has a scheme,
            // every row has zero `PointsArrco` and zero `TotalPointsAgirc`, and the page is not
            // read-only.
            if (Carriere.Any())
            {
                if (Carriere.Any(obj => obj.Regime != null))
                {
                    if ((Carriere.All(obj => obj.PointsArrco == 0 && obj.TotalPointsAgirc == 0)) && !(IsReadOnly))
                    {
                        IsTotauxPointsTxtEnabled = true;
                        return;
                    }
                }
            }
            // A read-only page disables direct entry but keeps the item's stored totals.
            if (IsReadOnly)
            {
                IsTotauxPointsTxtEnabled = false;
                return;
            }

            // Once rows carry points on an editable page, stored totals are reset to 0 so that
            // only the summed totals remain. For example, a single row with `PointsArrco` 12
            // clears both stored totals, and `GetTotauxPoints` then shows 12.
            Item.TotalPointsBase_MSA = 0;
            Item.TotalPointsComp_MSA = 0;
            IsTotauxPointsTxtEnabled = false;
        }

        /// <summary>
        /// Returns true for a year that has a scheme and either a scheme acronym starting with
        /// "MSA" or one of the same attachment ids used in `FiltrerCarriere`.
        /// </summary>
        private bool ConditionMSA(AnneeCarriere ac)
        {
            if (ac.Regime != null
                          && (ac.Regime.Acronyme.StartsWith("MSA")
                          || ac.IdRegimeRattachementAutreSituation == 28
                          || ac.IdRegimeRattachementAutreSituation == 29
                          || ac.IdRegimeRattachementAutreSituation == 30
                          || ac.IdRegimeRattachementAutreSituation == 31
                          || ac.IdRegimeRattachementAutreSituation == 32
                          || ac.IdRegimeRattachementAutreSituation == 33
                          || ac.IdRegimeRattachementAutreSituation == 36))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// The condition passed in is ignored. The base always receives `ConditionMSA`.
        /// </summary>
        protected override void RattacherAnneeCarrieresAutresSituationsAUnRegime(ObservableCollection<AnneeCarriere> carriere, Func<AnneeCarriere, bool> condition)
        {
            base.RattacherAnneeCarrieresAutresSituationsAUnRegime(carriere, ConditionMSA);
        }

        protected override void AfficherToastDupliquerLigne(Tuple<AnneeCarriere, Type> objetsReceptionnes)
        {
            AnneeCarriere anneecarriere = objetsReceptionnes.Item1;
            Type type = objetsReceptionnes.Item2;
            // The duplication hint appears only when a previous year is recorded, the message came
            // from this view model type, and `CompareAc` accepts the new year.
            if (_lastAnneeCarriere != null && type == GetType() && CompareAc(anneecarriere))
            {
                _notificationService.Show(string.Empty, "Vous avez la possibilité de dupliquer une ligne facilement. Positionnez vous à la fin de la ligne que vous voulez dupliquer, et cliquez sur l'icône correspondante (la deuxième).", "/TortaTix;component/images/information.png");
            }
            // Recorded on every message, so the next comparison is always against the latest year
            // received.
            _lastAnneeCarriere = anneecarriere;
        }

        #endregion

        #region IsValid

        /// <summary>
        /// When direct entry is enabled, the typed totals are written into the item before the base
        /// validation runs. They are read from the instance exposed by `ViewModelLocator`.
        /// </summary>
        public override Task<bool> IsValid()
        {
            if (IsTotauxPointsTxtEnabled)
            {
                Item.TotalPointsBase_MSA = ViewModelLocator.PointsRegimeMsaVM.TotalPointsAVA;
                Item.TotalPointsComp_MSA = ViewModelLocator.PointsRegimeMsaVM.TotalPointsComp;
            }
            return base.IsValid();
        }
        /// <summary>
        /// Runs the base checks and then clears this method's own errors on both points fields
        /// before adding them again, so fixed years lose their earlier messages. The check uses
        /// `PointsAgircTB` plus `PointsArrco`.
        /// </summary>
        protected override void ValiderPointsRevenu(AnneeCarriere anneeCarriere)
        {
            base.ValiderPointsRevenu(anneeCarriere);
            anneeCarriere.ClearExternalErrors("PointsArrco");
            anneeCarriere.ClearExternalErrors("PointsAgircTB");
            var points = anneeCarriere.PointsAgircTB + anneeCarriere.PointsArrco;
            // For example, 4 quarters with 0 points flags both fields as quarters without points.
            if (anneeCarriere.Trimestres > 0 && points == 0)
            {
                anneeCarriere.AddExternalError("PointsArrco", "Cette année affiche des trimestres sans point");
                anneeCarriere.AddExternalError("PointsAgircTB", "Cette année affiche des trimestres sans point");
            }
            // For example, 0 quarters with `PointsAgircTB` 10 flags both fields as points without
            // quarters.
            if (anneeCarriere.Trimestres == 0 && points > 0)
            {
                anneeCarriere.AddExternalError("PointsArrco", "Cette année affiche des points sans trimestre");
                anneeCarriere.AddExternalError("PointsAgircTB", "Cette année affiche des points sans trimestre");
            }
        }

        #endregion
    }
}
