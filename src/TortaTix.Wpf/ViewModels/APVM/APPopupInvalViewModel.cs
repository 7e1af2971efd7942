/*
 * Builds the invalidity chart rows for a study's selected hypothesis and saves a PNG capture of
 * the rendered chart. Init sets Item and fills DataInval with three rows, one per invalidity
 * level, taken from the study's answers, the hypothesis's answers and the hypothesis's first
 * result rubrics. The view passes the rendered chart to GetGraphInvalAPCommand, which stores it in
 * GraphInvalAP and triggers SaveGraphics. SaveGraphics names the file after Item's client, study
 * and current hypothesis, so Init must run before any capture is saved.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model.APModel;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Media;

namespace TortaTix.Wpf.ViewModels.APVM
{
    public class APPopupInvalViewModel : NavigationFrameViewModel<Etude>
    {
        /// <summary>
        /// The <see cref="GraphInvalAP" /> property's name.
        /// </summary>
        public const string GraphInvalAPPropertyName = "GraphInvalAP";

        /// <summary>
        /// Holds the last chart visual received. The setter compares by reference, so passing the
        /// same instance again changes nothing.
        /// </summary>
        private Visual _graphInvalAP;

        public Visual GraphInvalAP
        {
            get
            {
                return _graphInvalAP;
            }

            set
            {
                // When the visual is the same instance, the setter does not save and does not
                // raise a change notification.
                if (_graphInvalAP == value)
                {
                    return;
                }

                _graphInvalAP = value;
                // A different visual is captured to disk right away, before listeners are notified
                // of the change.
                ExecuteSaveCommand();

                RaisePropertyChanged(GraphInvalAPPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="DataInval" /> property's name.
        /// </summary>
        public const string DataInvalPropertyName = "DataInval";

        /// <summary>
        /// Starts as an empty collection so a binding has a source before Init runs. Init replaces
        /// the whole collection instead of adding to it, so only the setter raises the change.
        /// </summary>
        private System.Collections.ObjectModel.ObservableCollection<APGraphDatasModel> _dataInval = new System.Collections.ObjectModel.ObservableCollection<APGraphDatasModel>();

        public System.Collections.ObjectModel.ObservableCollection<APGraphDatasModel> DataInval
        {
            get { return _dataInval; }
            set
            {
                if (_dataInval == value)
                {
                    return;
                }

                _dataInval = value;

                RaisePropertyChanged(DataInvalPropertyName);
            }
        }

        private RelayCommand<Visual> _getGraphInvalAPCommand;

        /// <summary>
        /// Récupérer le graphique Invalidité
        /// </summary>
        public RelayCommand<Visual> GetGraphInvalAPCommand
        {
            get
            {
                return _getGraphInvalAPCommand
                    ?? (_getGraphInvalAPCommand = new RelayCommand<Visual>(
                    visual =>
                    {
                        GraphInvalAP = visual;
                        // This saves even when the setter returned early because the same visual
                        // was passed again.
                        ExecuteSaveCommand();
                    }));
            }
        }

        private RelayCommand _closeCommand;

        public RelayCommand CloseCommand
        {
            get
            {
                return _closeCommand
                    ?? (_closeCommand = new RelayCommand(ExecuteCloseCommand));
            }
        }

        /// <summary>
        /// Ferme la popup
        /// </summary>
        public void ExecuteCloseCommand()
        {
            // Closing only asks the modal host to close. The chart data and the captured visual
            // stay in this view model.
            ViewModelLocator.ModalVM.CloseModal();
        }

        private RelayCommand _saveCommand;

        public RelayCommand SaveCommand
        {
            get
            {
                return _saveCommand
                    ?? (_saveCommand = new RelayCommand(ExecuteSaveCommand));
            }
        }

        /// <summary>
        /// Enregistrer la capture du graphique
        /// </summary>
        public override void ExecuteSaveCommand()
        {

            // Enregistrer la capture du graphique Invalidité
            SaveGraphics(GraphInvalAP, "GraphInvalAP");          
        }

        /// <summary>
        /// Item is assigned before base.Init runs, and the rows are built afterwards from both the
        /// study and the selected hypothesis.
        /// </summary>
        public override void Init(Hypothese selectedHypothese, Etude etude)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("APPopUpInval"));
            Item = etude;

            base.Init(selectedHypothese, etude);

            System.Collections.ObjectModel.ObservableCollection<APGraphDatasModel> datasModels = new System.Collections.ObjectModel.ObservableCollection<APGraphDatasModel>();

            // Rows are built only when the study has answers and the hypothesis's first result has
            // rubrics. Otherwise DataInval keeps whatever it held before.
            if (Item.Reponses.Any() && selectedHypothese.ResultatHypothese.FirstOrDefault()?.Rubrique.Any() == true)
            {
                // A missing answer to question 145 gives null, which is not "1", so the first
                // branch runs. Only the exact value "1" selects the second branch. Both branches
                // produce three rows in the same order: 33% to 66%, 66% to 99%, then total.
                if (Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 145L)?.Valeur != "1")
                {
                    // Each amount that has no answer or rubric falls back to the string "0" before
                    // conversion. The ideal cover reads the same rubric for all three rows of this
                    // branch.
                    datasModels.Add(new APGraphInvalModel()
                    {
                        TauxInvalidite = "Invalidité de 33% à 66%",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 600L)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277168)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277535)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1375L)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277256)?.Valeur ?? "0")
                    });

                    datasModels.Add(new APGraphInvalModel()
                    {
                        TauxInvalidite = "Invalidité de 66% à 99%",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 601L)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277198)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277550)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1376L)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277256)?.Valeur ?? "0")
                    });

                    datasModels.Add(new APGraphInvalModel()
                    {
                        TauxInvalidite = "Invalidité totale",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 602L)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277257)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277558)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1377L)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277256)?.Valeur ?? "0")
                    });
                }
                else
                {
                    // In this branch the mandatory-scheme amount for the 33% to 66% row is fixed
                    // at 0 instead of being read. Every other amount uses its own question codes
                    // and rubric ids, and the ideal cover again shares one rubric across the three
                    // rows.
                    datasModels.Add(new APGraphInvalModel()
                    {
                        TauxInvalidite = "Invalidité de 33% à 66%",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 535L)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = 0d,
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275590)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1350L)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275589)?.Valeur ?? "0")
                    });

                    datasModels.Add(new APGraphInvalModel()
                    {
                        TauxInvalidite = "Invalidité de 66% à 99%",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 536L)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275579)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275591)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1351L)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275589)?.Valeur ?? "0")
                    });

                    datasModels.Add(new APGraphInvalModel()
                    {
                        TauxInvalidite = "Invalidité totale",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 537L)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275580)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275592)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1352L)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275589)?.Valeur ?? "0")
                    });
                }

                // Assigning a new collection raises one DataInval change for all three rows.
                DataInval = datasModels;
            }



        }

        /// <summary>
        /// Writes the visual to a PNG file under the reports folder. Item and its current
        /// hypothesis must be set, because the file name reads their ids.
        /// </summary>
        public void SaveGraphics(Visual ScreenToSave, string graphicName)
        {
            // An element that has not been laid out yet (zero actual width or height) is skipped,
            // so nothing is written. A visual that is not a FrameworkElement is not checked.
            if (ScreenToSave is FrameworkElement frameworkElement && (frameworkElement.ActualWidth == 0 || frameworkElement.ActualHeight == 0))
            {
                return;
            }

            var rootFolder = Path.Combine(App.PathRapports, "AuditPrevoyance");

            // Creates the target folder on first use so the capture has somewhere to go.
            if (!Directory.Exists(rootFolder))
            {
                Directory.CreateDirectory(rootFolder);
            }

            // For example, graphicName "GraphInvalAP", client 12, study 34 and hypothesis 5 give
            // "GraphInvalAP.12.34.5.png". Each client, study and hypothesis combination therefore
            // maps to one file name.
            string savePath = string.Format(rootFolder + "\\{0}.{1}.{2}.{3}.png", graphicName, Item.IdClient, Item.Id, Item.HypotheseEnCours.Id);

            ScreenshotHelper.CreateBitmapFromVisual(ScreenToSave, savePath);
        }
    }
}
