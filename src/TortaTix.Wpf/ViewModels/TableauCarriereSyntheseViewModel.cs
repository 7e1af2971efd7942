/*
 * Drives the summary career table. On load it splits the client's career years into the bound
 * `Carriere` list (years with a regime, up to `MaxYearsValue`) and `AnneesCarriereAutres`
 * (everything else). It then computes point totals, quarter totals and validation, in that order.
 * Point totals are either summed from the years or, when manual entry is enabled, read from the
 * totals stored on `Item`. The spreadsheet export takes the workbook built by the base class, adds
 * columns for revalued income and Agirc TB/TC points, and fills them year by year. Methods taking
 * `anneeCarriereTraitee` count that year too when it is not yet in `Carriere`.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;
using Syncfusion.UI.Xaml.Grid;
using Syncfusion.XlsIO;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// Passes `EGroupeRegimes.SYNTHESE` to the base class and keeps its report type fixed to
    /// `SYNTHESE` through a readonly field.
    /// </summary>
    public class TableauCarriereSyntheseViewModel : TableauCarriereViewModel
    {
        #region Properties

        /// <summary>
        /// Each name constant matches its property, so `RaisePropertyChanged` refreshes the right
        /// binding.
        /// </summary>
        public const string TotalPointsArrcoPropertyName = "TotalPointsArrco";
        private double _totalPointsArrco;
        public const string TotalPointsAgircTBPropertyName = "TotalPointsAgircTB";
        private double _totalPointsAgircTB;
        public const string TotalPointsAgircTCPropertyName = "TotalPointsAgircTC";
        private double _totalPointsAgircTC;
        public const string TotalPointsRcoPropertyName = "TotalPointsRco";
        private double _totalPointsRco;
        public const string TotalPointsAgircArrcoPropertyName = "TotalPointsAgircArrco";
        private double _totalPointsAgircArrco;
        public const string TotalPointsIrcantecPropertyName = "TotalPointsIrcantec";
        private double _totalPointsIrcantec; 

        public ETypeReleveDeCarriere TypeReleveCarriere { get { return _typeReleveCarriere; } }

        private readonly ETypeReleveDeCarriere _typeReleveCarriere = ETypeReleveDeCarriere.SYNTHESE;

        public double TotalPointsArrco
        {
            get => _totalPointsArrco;

            set
            {
                // Exact double comparison only skips a redundant notification; any different
                // total, however small, is still raised.
                if (_totalPointsArrco == value)
                {
                    return;
                }

                _totalPointsArrco = value;
                RaisePropertyChanged(TotalPointsArrcoPropertyName);
            }
        }
        public double TotalPointsAgircTB
        {
            get => _totalPointsAgircTB;

            set
            {
                if (_totalPointsAgircTB == value)
                {
                    return;
                }

                _totalPointsAgircTB = value;
                RaisePropertyChanged(TotalPointsAgircTBPropertyName);
            }
        }
        public double TotalPointsAgircTC
        {
            get => _totalPointsAgircTC;

            set
            {
                if (_totalPointsAgircTC == value)
                {
                    return;
                }

                _totalPointsAgircTC = value;
                RaisePropertyChanged(TotalPointsAgircTCPropertyName);
            }
        }
        public double TotalPointsRco
        {
            get => _totalPointsRco;

            set
            {
                if (_totalPointsRco == value)
                {
                    return;
                }

                _totalPointsRco = value;
                RaisePropertyChanged(TotalPointsRcoPropertyName);
            }
        }
        public double TotalPointsAgircArrco
        {
            get => _totalPointsAgircArrco;

            set
            {
                if (_totalPointsAgircArrco == value)
                {
                    return;
                }

                _totalPointsAgircArrco = value;
                RaisePropertyChanged(TotalPointsAgircArrcoPropertyName);
            }
        }
        public double TotalPointsIrcantec
        {
            get => _totalPointsIrcantec;

            set
            {
                if (_totalPointsIrcantec == value)
                {
                    return;
                }

                _totalPointsIrcantec = value;
                RaisePropertyChanged(TotalPointsIrcantecPropertyName);
            }
        }

        #endregion Properties

        public TableauCarriereSyntheseViewModel(IDataService dataService
                                                , IWebDataService webDataService
                                                , IDataWebApiService dataWebApiService
                                                , IDialogService dialogService
                                                , INotificationService notificationService
                                                , IDocumentService documentService
            ) : base(dataService
                    , webDataService
                    , dataWebApiService
                    , dialogService
                    , notificationService
                    , EGroupeRegimes.SYNTHESE
                    , documentService)
        {
            // The regime list is fetched once, at construction, for the base class's
            // `_gpesRegimes` value.
            Regimes = _dataService.GetRegimeList(_gpesRegimes);
        }

        public override void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("TableauCarriereSynthese"));

            // The base load runs first because the split below reads `Item` and `MaxYearsValue`.
            base.NavigateLoaded();

            try
            {
                // A year stays in `Carriere` only if it has a regime and `Annee <= MaxYearsValue`.
                // With `MaxYearsValue` 2023, a 2024 year or a year with a null regime goes to the
                // other list.
                Carriere = new ObservableCollection<AnneeCarriere>(Item?.AnneeCarrieres.Where(ac => ac.Regime != null
                                                                                                  && ac.Annee <= MaxYearsValue));
                // `Except` keeps only the years not in `Carriere`, so the two collections split
                // `Item.AnneeCarrieres` between them. `Except` also drops duplicate entries from
                // its result.
                AnneesCarriereAutres = new ObservableCollection<AnneeCarriere>(Item.AnneeCarrieres.Except(Carriere));


                if (Carriere != null)
                {
                    // Passing null means the totals cover `Carriere` alone. Points are computed
                    // before quarters, and validation comes last.
                    GetTotauxPoints(null);
                    CalculerTotalTrimestres(null);
                    ValiderCarriere();
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageInfo("pb dans le NavigateLoaded de TableauCarriereRegimesAlignesViewModel");
                // The exception is logged and not rethrown, so the page still opens with whatever
                // was set before the failure.
                LogHelper.MessageError(e);
            }
        }

        /// <summary>
        /// Quarters are grouped by year, and for each year the `RECLAMABLE` and `EQUIVALENT`
        /// quarters are each capped at 4. For example, 2010 with 3+2 reclamable quarters counts 4
        /// and 2011 with 1 counts 1, giving 5. Years with a null regime add nothing.
        /// </summary>
        protected override void CalculerTotalTrimestres(AnneeCarriere anneeCarriereTraitee)
        {
            // Works on a copy so adding the edited year never changes the bound collection.
            List<AnneeCarriere> carr = Carriere.ToList();

            if (anneeCarriereTraitee != null && !carr.Contains(anneeCarriereTraitee))
            {
                carr.Add(anneeCarriereTraitee);
            }

            var groupeParAnnee = carr.GroupBy(ac => ac.Annee);

            int totAssimiles = groupeParAnnee.Sum(obj => Math.Min(obj.Where(ac => ac.Regime != null && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.RECLAMABLE).Sum(ac => ac.Trimestres), 4));
            int totEquivalents = groupeParAnnee.Sum(obj => Math.Min(obj.Where(ac => ac.Regime != null && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.Equivalents).Sum(ac => ac.Trimestres), 4));



            // The validated total is not counted here; it is the `TOTAL_TRIM_VALIDES` rubric of
            // the first hypothesis result, as text, and becomes null if either the result or the
            // rubric is absent.
            TotalTrimestres = Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault()?.Rubrique.FirstOrDefault(p => p.Id == (int)EnumRubriqueRetraite.TOTAL_TRIM_VALIDES)?.Valeur.ToString();
            TotalTrimestresAssimiles = totAssimiles;
            TotalTrimestresEquivalents = totEquivalents;

        }

        protected override void ExecuteExportRdcCommand(SfDataGrid dataGridRdC)
        {
            // The base workbook comes from the grid; the steps below insert columns into its first
            // sheet.
            IWorkbook wb = CreateFichierExport(dataGridRdC);

            IWorksheet ws = wb.Worksheets[0];

            //  insert d'une colonne pour revenu revalorise   
            ws.InsertColumn(4);
            ws.Range["D1"].Text = "Revenu revalorisé";

            //  insert de 2 colonnes pour points Agirc TB et TC
            ws.InsertColumn(10, 2, ExcelInsertOptions.FormatDefault);
            ws.Range["J1"].Text = "Points Agirc TB";
            ws.Range["k1"].Text = "Points Agirc TC";

            //  Déverouillage des cellules
            ws.Range["D2:D200"].CellStyle.Locked = false;

            //  format des nouvelles colonnes
            ws.Columns[2].NumberFormat = "# ##0";
            ws.Columns[3].NumberFormat = "# ##0 €";

            //  styles supplémentaires
            IStyle styleHeading = wb.Styles.Add("HeadingStyle");
            styleHeading.HorizontalAlignment = ExcelHAlign.HAlignCenter;
            styleHeading.VerticalAlignment = ExcelVAlign.VAlignCenter;
            // `A1:M1` spans the header row after the three inserted columns.
            ws.Range["A1:M1"].CellStyle = styleHeading;

            // alimentation du document
            Item.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(AnneesCarriereAutres.Union(Carriere));

            if (Item.AnneeCarrieres != null)
            {
                string lettre1 = string.Empty;
                string lettre2 = string.Empty;
                string lettre3 = string.Empty;

                // Data starts on row 2, under the header. Rows follow ascending `Annee`, so the
                // third-earliest year writes to row 4.
                int i = 2;
                foreach (var item in Carriere.OrderBy(t => t.Annee))
                {
                    lettre1 = "D";
                    lettre2 = "J";
                    lettre3 = "K";

                    int count = i++;

                    ws.Range[lettre1 + count].Number = ConversionHelper.ConvertDoubleNullableToDouble(item.RevenuRevalorise);
                    ws.Range[lettre2 + count].Number = item.PointsAgircTB;
                    ws.Range[lettre3 + count].Number = item.PointsAgircTC;

                }
            }

            SaveFichierExport(wb);
        }

        /// <summary>
        /// Either sums the years or uses `Item`'s stored totals; the choice depends on the flag set
        /// by `EnabledPointsTxt`.
        /// </summary>
        protected override void GetTotauxPoints(AnneeCarriere anneeCarriereTraitee)
        {
            List<AnneeCarriere> carr = Carriere.ToList();

            if (anneeCarriereTraitee != null && !carr.Contains(anneeCarriereTraitee))
            {
                carr.Add(anneeCarriereTraitee);
            }

            // Must run before the branch because it sets `IsTotauxPointsTxtEnabled`.
            EnabledPointsTxt();

            if (!IsTotauxPointsTxtEnabled)
            {
                TotalPointsArrco = carr.Sum(obj => obj.PointsArrco);
                TotalPointsAgircTB = carr.Sum(obj => obj.PointsAgircTB);
                TotalPointsAgircTC = carr.Sum(obj => obj.PointsAgircTC);
                // The Rco total is built from `PointsAutres`.
                TotalPointsRco = carr.Sum(obj => obj.PointsAutres);
                TotalPointsAgircArrco = carr.Sum(obj => obj.PointsAgircArrco);
                TotalPointsIrcantec = carr.Sum(obj => obj.PointsIrcantec);


            }
            else
            {
                // When manual entry is enabled, the totals come from `Item`, and a missing total
                // shows as 0.
                TotalPointsArrco = Item.TotalPointsArrco ?? 0;
                TotalPointsAgircTB = Item.TotalPointsAgircTB ?? 0;
                TotalPointsAgircTC = Item.TotalPointsAgircTC ?? 0;
                TotalPointsRco = Item.TotalPointsAutres ?? 0;
                TotalPointsAgircArrco = Item.TotalPointsAgircArrco ?? 0;
                TotalPointsIrcantec = Item.TotalPointsIrcantec ?? 0;
            }

            // The base class runs after the derived totals are set.
            base.GetTotauxPoints(anneeCarriereTraitee);
        }

        /// <summary>
        /// Enables manual totals only when `Carriere` is non-null and non-empty, at least one year
        /// has a regime, every year has zero `PointsArrco`, `TotalPointsAgirc` and `PointsAutres`,
        /// and the view is not read-only. A single year with 12 Arrco points disables it. It reads
        /// `Carriere` itself, not a list that includes the edited year.
        /// </summary>
        protected override void EnabledPointsTxt()
        {
            if (Carriere != null)
            {
                if (Carriere.Any())
                {
                    if (Carriere.Any(obj => obj.Regime != null))
                    {
                        if (Carriere.All(obj => obj.PointsArrco == 0 && obj.TotalPointsAgirc == 0 && obj.PointsAutres == 0) && !IsReadOnly)
                        {
                            IsTotauxPointsTxtEnabled = true;
                        }
                        else if (IsReadOnly)
                        {
                            IsTotauxPointsTxtEnabled = false;
                        }
                        else
                        {
                            IsTotauxPointsTxtEnabled = false;
                        }
                    }
                    else
                    {
                        IsTotauxPointsTxtEnabled = false;
                    }
                }
                else
                {
                    IsTotauxPointsTxtEnabled = false;
                }
            }
            else
            {
                IsTotauxPointsTxtEnabled = false;
            }

        }

    }
}
