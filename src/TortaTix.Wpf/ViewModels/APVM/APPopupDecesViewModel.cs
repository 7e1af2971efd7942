/*
 * Builds the chart data for the death-cover pop-up of an audit and saves the rendered charts as
 * PNG images. Init reads the study and the chosen hypothesis, decides from one study answer
 * whether the client is salaried, and fills three one-item collections (capital, spouse pension,
 * orphan pension). Their amounts come from study answers, hypothesis answers and hypothesis result
 * rubrics. The view hands the rendered chart visuals back through three commands, and each one
 * stores its visual and then triggers a save of all three graphs. SaveGraphics writes each visual
 * to a file under the report folder, named from the graph name and the client, study and
 * hypothesis ids.
 */
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model.APModel;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.ViewModels.APVM
{
    /// <summary>
    /// Pop-up view model whose Item is the study. Init replaces the chart collections wholesale
    /// rather than editing them item by item, so bindings refresh through PropertyChanged on the
    /// collection property.
    /// </summary>
    public class APPopupDecesViewModel : NavigationFrameViewModel<Etude>
    {
        #region Properties
        /// <summary>
        /// Backing lists start empty so bound charts have a non-null source before Init runs. If
        /// Init's guard fails, they stay as they are.
        /// </summary>
        private ObservableCollection<APGraphDatasModel> _dataDecesCapitaux = new ObservableCollection<APGraphDatasModel>();
        private ObservableCollection<APGraphDatasModel> _dataDecesRenteConjoint = new ObservableCollection<APGraphDatasModel>();
        private ObservableCollection<APGraphDatasModel> _dataDecesRenteOrphelin = new ObservableCollection<APGraphDatasModel>();

        /// <summary>
        /// These name constants are also the graph names used in saved file names, so renaming one
        /// changes the name of the image file written for that graph.
        /// </summary>
        public const string GraphMontantBesoinRenteConjointAPPropertyName = "GraphMontantBesoinRenteConjointAP";
        private Visual _graphMontantBesoinRenteConjointAP;

        public const string GraphMontantBesoinRenteOrphelinAPPropertyName = "GraphMontantBesoinRenteOrphelinAP";
        private Visual _graphMontantBesoinRenteOrphelinAP;

        public const string GraphMontantBesoinDCAPPropertyName = "GraphMontantBesoinDCAP";
        private Visual _graphMontantBesoinDCAP;

        /// <summary>
        /// Holds the rendered spouse-pension chart received from the view. The equality guard skips
        /// the notification when the same visual is passed again.
        /// </summary>
        public Visual GraphMontantBesoinRenteConjointAP
        {
            get => _graphMontantBesoinRenteConjointAP;

            set
            {
                if (_graphMontantBesoinRenteConjointAP == value)
                {
                    return;
                }

                _graphMontantBesoinRenteConjointAP = value;
                RaisePropertyChanged(GraphMontantBesoinRenteConjointAPPropertyName);
            }
        }

        public Visual GraphMontantBesoinRenteOrphelinAP
        {
            get => _graphMontantBesoinRenteOrphelinAP;

            set
            {
                if (_graphMontantBesoinRenteOrphelinAP == value)
                {
                    return;
                }

                _graphMontantBesoinRenteOrphelinAP = value;
                RaisePropertyChanged(GraphMontantBesoinRenteOrphelinAPPropertyName);
            }
        }

        public Visual GraphMontantBesoinDCAP
        {
            get => _graphMontantBesoinDCAP;

            set
            {
                if (_graphMontantBesoinDCAP == value)
                {
                    return;
                }

                _graphMontantBesoinDCAP = value;
                RaisePropertyChanged(GraphMontantBesoinDCAPPropertyName);
            }
        }


        /// <summary>
        /// The setters compare by reference, so assigning a freshly built collection always
        /// notifies, even when its amounts equal the old ones.
        /// </summary>
        public const string DataDecesCapitauxPropertyName = "DataDecesCapitaux";
        public ObservableCollection<APGraphDatasModel> DataDecesCapitaux
        {
            get => _dataDecesCapitaux;
            set
            {
                if (_dataDecesCapitaux == value)
                {
                    return;
                }

                _dataDecesCapitaux = value;
                RaisePropertyChanged(DataDecesCapitauxPropertyName);
            }
        }

        public const string DataDecesRenteConjointPropertyName = "DataDecesRenteConjoint";
        public ObservableCollection<APGraphDatasModel> DataDecesRenteConjoint
        {
            get => _dataDecesRenteConjoint;
            set
            {
                if (_dataDecesRenteConjoint == value)
                {
                    return;
                }

                _dataDecesRenteConjoint = value;
                RaisePropertyChanged(DataDecesRenteConjointPropertyName);
            }
        }

        public const string DataDecesRenteOrphelinPropertyName = "DataDecesRenteOrphelin";
        public ObservableCollection<APGraphDatasModel> DataDecesRenteOrphelin
        {
            get => _dataDecesRenteOrphelin;
            set
            {
                if (_dataDecesRenteOrphelin == value)
                {
                    return;
                }

                _dataDecesRenteOrphelin = value;
                RaisePropertyChanged(DataDecesRenteOrphelinPropertyName);
            }
        }
        #endregion

        #region Command
        /// <summary>
        /// Commands are created on first access and cached, so the view always binds to the same
        /// instance.
        /// </summary>
        private RelayCommand<Visual> _getGraphMontantBesoinRenteConjointAPCommand;
        private RelayCommand<Visual> _getGraphMontantBesoinDCAPCommand;
        private RelayCommand<Visual> _getGraphMontantBesoinRenteOrphelinAPCommand;

        /// <summary>
        /// Each graph command stores the visual from the view and then runs the full save. Every
        /// call therefore rewrites the images of all three graphs, including those captured
        /// earlier, and a graph not yet received is passed along as whatever its property holds.
        /// </summary>
        public RelayCommand<Visual> GetGraphMontantBesoinRenteConjointAPCommand => _getGraphMontantBesoinRenteConjointAPCommand ?? (_getGraphMontantBesoinRenteConjointAPCommand = new RelayCommand<Visual>(visual =>
        {
            GraphMontantBesoinRenteConjointAP = visual;
            ExecuteSaveCommand();
        }));
        public RelayCommand<Visual> GetGraphMontantBesoinDCAPCommand => _getGraphMontantBesoinDCAPCommand ?? (_getGraphMontantBesoinDCAPCommand = new RelayCommand<Visual>(visual =>
        {
            GraphMontantBesoinDCAP = visual;
            ExecuteSaveCommand();
        }));
        public RelayCommand<Visual> GetGraphMontantBesoinRenteOrphelinAPCommand => _getGraphMontantBesoinRenteOrphelinAPCommand ?? (_getGraphMontantBesoinRenteOrphelinAPCommand = new RelayCommand<Visual>(visual =>
        {
            GraphMontantBesoinRenteOrphelinAP = visual;
            ExecuteSaveCommand();
        }));


        private RelayCommand _closeCommand;
        public RelayCommand CloseCommand => _closeCommand ?? (_closeCommand = new RelayCommand(ExecuteCloseCommand));

        /// <summary>
        /// Closing goes through the modal view model reached from ViewModelLocator. Nothing here
        /// clears this instance's data or its stored visuals.
        /// </summary>
        public void ExecuteCloseCommand()
        {
            ViewModelLocator.ModalVM.CloseModal();
        }

        private RelayCommand _saveCommand;
        public RelayCommand SaveCommand => _saveCommand ?? (_saveCommand = new RelayCommand(ExecuteSaveCommand));

        /// <summary>
        /// Saves in a fixed order: capital, spouse, orphan. Each call does its own early return for
        /// a visual without layout size, so one unrendered chart does not stop the others from
        /// being written.
        /// </summary>
        public override void ExecuteSaveCommand()
        {
            SaveGraphics(GraphMontantBesoinDCAP, GraphMontantBesoinDCAPPropertyName);
            SaveGraphics(GraphMontantBesoinRenteConjointAP, GraphMontantBesoinRenteConjointAPPropertyName);
            SaveGraphics(GraphMontantBesoinRenteOrphelinAP, GraphMontantBesoinRenteOrphelinAPPropertyName);
        }
        #endregion

        /// <summary>
        /// Item must be assigned before the fill methods run, because they read study answers from
        /// Item.Reponses. selectedHypothese supplies both the result rubrics and its own answers.
        /// </summary>
        public override void Init(Hypothese selectedHypothese, Welvovo.Model.Entity.Etude etude)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("APPopUpDeces"));
            Item = etude;
            base.Init(selectedHypothese, etude);
            // Charts are filled only when the study has answers and the first hypothesis result
            // has rubrics. Otherwise the collections keep their earlier contents, which on a first
            // call means empty.
            if (Item.Reponses.Any() && selectedHypothese.ResultatHypothese.FirstOrDefault()?.Rubrique.Any() == true)
            {
                // The client counts as salaried only when the study answer with code 145 exists
                // and its value is exactly the string "1". A missing answer, or any other value
                // such as "0" or " 1", selects the non-salaried branch.
                var estSalarie = Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 145)?.Valeur == "1";

                DataDecesCapitaux = RemplirListDataDecesCapitauxEnFonctionStatut(estSalarie, selectedHypothese);
                DataDecesRenteConjoint = RemplirListDataDecesRenteConjointEnFonctionStatut(estSalarie, selectedHypothese);
                DataDecesRenteOrphelin = RemplirListDataDecesRenteOrphelinEnFonctionStatut(estSalarie, selectedHypothese);
            }
        }


        /// <summary>
        /// Renders one chart visual to a PNG file in the AuditPrevoyance folder under the report
        /// path, creating the folder on first use.
        /// </summary>
        public void SaveGraphics(Visual ScreenToSave, string graphicName)
        {
            // A FrameworkElement with zero actual width or height has no laid-out size to render,
            // so it is skipped. Visuals that are not FrameworkElements bypass this check.
            if (ScreenToSave is FrameworkElement element && (element.ActualWidth == 0 || element.ActualHeight == 0))
            {
                return;
            }

            string PathToSave = Path.Combine(App.PathRapports, "AuditPrevoyance");
            // Directory.CreateDirectory also creates any missing parent folders, so a report path
            // that does not exist yet is built in full.
            if (!Directory.Exists(PathToSave))
            {
                Directory.CreateDirectory(PathToSave);
            }

            // The name pattern is graph.clientId.studyId.hypothesisId.png. For example,
            // GraphMontantBesoinDCAP with client 12, study 34 and hypothesis 5 gives
            // GraphMontantBesoinDCAP.12.34.5.png. The hypothesis id comes from
            // Item.HypotheseEnCours, not from the hypothesis given to Init.
            string fileName = string.Format(PathToSave + @"\{0}.{1}.{2}.{3}.png", graphicName,
                Item.IdClient,
                Item.Id,
                Item.HypotheseEnCours.Id);
            // Rendering and writing the bitmap are left to ScreenshotHelper. The same file name is
            // produced for the same graph, client, study and hypothesis, so repeated saves target
            // one path.
            ScreenshotHelper.CreateBitmapFromVisual(ScreenToSave, fileName);
        }
        #region Remplissages

        /// <summary>
        /// Builds the single orphan-pension bar. When its answer or rubric is absent, every amount
        /// falls back to the string "0" before conversion.
        /// </summary>
        private ObservableCollection<APGraphDatasModel> RemplirListDataDecesRenteOrphelinEnFonctionStatut(bool estSalarie, Hypothese selectedHypothese)
        {
            ObservableCollection <APGraphDatasModel> data = new ObservableCollection<APGraphDatasModel>();

            // Non-salaried clients get the mandatory-scheme amount from a result rubric. Contract
            // amounts come from study answers and the proposal comes from the hypothesis answers.
            if (!estSalarie)
            {
                data.Add(new APGraphDecesModel()
                {
                    Besoin = "Besoin en rente orphelin",
                    MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 593)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277611)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277880)?.Valeur ?? "0"),
                    MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1383)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 278993)?.Valeur ?? "0")
                });
            }

            else
            {
                // The salaried branch uses different question codes and rubric ids, and it sets
                // the mandatory-scheme amount to zero outright, so that bar is always empty for
                // salaried clients.
                data.Add(new APGraphDecesModel()
                {
                    Besoin = "Besoin en rente orphelin",
                    MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 526)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = 0,
                    MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277450)?.Valeur ?? "0"),
                    MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1359)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275638)?.Valeur ?? "0")
                });
            }

            return data;
        }

        /// <summary>
        /// Same shape as the orphan builder: one spouse-pension item, with the source codes chosen
        /// by estSalarie.
        /// </summary>
        private ObservableCollection<APGraphDatasModel> RemplirListDataDecesRenteConjointEnFonctionStatut(bool estSalarie, Hypothese selectedHypothese)
        {
            ObservableCollection<APGraphDatasModel> data = new ObservableCollection<APGraphDatasModel>();
           

            if (!estSalarie)
            {
                data.Add(new APGraphDecesModel()
                {
                    Besoin = "Besoin en rente conjoint",
                    MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 592)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 279011)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 279010)?.Valeur ?? "0"),
                    MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1381)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 278999)?.Valeur ?? "0")
                });
            }
            else
            {
                // As in the other branches, the proposal is read from the hypothesis answers.
                // The mandatory-scheme amount is again fixed at zero.
                data.Add(new APGraphDecesModel()
                {
                    Besoin = "Besoin en rente conjoint",
                    MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 524)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = 0,
                    MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277433)?.Valeur ?? "0"),
                    MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1357)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275636)?.Valeur ?? "0")
                });
            }
            return data;
        }

        /// <summary>
        /// Builds the death-capital item. Unlike the two pension builders, both branches read a
        /// mandatory-scheme amount from a rubric, so salaried clients can show a non-zero value
        /// here.
        /// </summary>
        private ObservableCollection<APGraphDatasModel> RemplirListDataDecesCapitauxEnFonctionStatut(bool estSalarie, Hypothese selectedHypothese)
        {
            ObservableCollection<APGraphDatasModel> data = new ObservableCollection<APGraphDatasModel>();

            if (!estSalarie)
            {
                data.Add(new APGraphDecesModel()
                {
                    Besoin = "Besoin en capitaux décès",
                    MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 589)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 279028)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 281631)?.Valeur ?? "0"),
                    MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1379)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277577)?.Valeur ?? "0")
                });
            }

            else
            {
                data.Add(new APGraphDecesModel()
                {
                    Besoin = "Besoin en capitaux décès",
                    MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 522)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275623)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277419)?.Valeur ?? "0"),
                    MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1355)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275628)?.Valeur ?? "0")
                });
            }

            // Returns a one-item collection. Init assigns it to the bound property, which replaces
            // the chart's source.
            return data;
        }

        #endregion
    }
}
