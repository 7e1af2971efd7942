/*
 * Code-behind for a WPF user control that shows career years (AnneeCarriere rows) in the
 * Syncfusion grid dataGridRdC, with a Syncfusion add-new row for entering a year. Does none of the
 * pension calculation itself; that work goes to the host through the bound ICommand properties,
 * mainly ValidateCommand and CalculerTxPleinEtDateDepartCommand. A new row is prefilled in
 * DataGridRdC_AddNewRowInitiating, checked for a duplicate year and regime in
 * DataGridRdC_RowValidating, then finished cell by cell in DataGrid_CurrentCellEndEdit. That
 * handler picks recalculation flags from the edited column, unmerges nearby merged cells,
 * validates the row and reruns the full-rate calculation. View_CollectionChanged revalidates rows
 * when records are added or removed, and SauvegardeEnCours switches that handler off while the
 * host saves. Two pieces of state link the handlers: the IsNewRowJustCancel flag, and
 * BlockFusionList, which holds the merged ranges split when a cell was last activated.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Syncfusion.Data;
using Syncfusion.UI.Xaml.Grid;
using Syncfusion.UI.Xaml.Grid.Helpers;
using Syncfusion.UI.Xaml.ScrollAxis;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Messaging;
using Tuple = System.Tuple;

namespace Welvovo.Controls.Main
{
    /// <summary>
    /// Interaction logic for ReleveDeCarriere.xaml
    /// </summary>
    public partial class ReleveDeCarriere : UserControl
    {
        /// <summary>
        /// Set by ValiderLigneAnneeCarriere when it cancels the pending new row. The next end-edit
        /// on the "Regime" column reads it and clears it, and in that case the row's points are not
        /// reset.
        /// </summary>
        bool IsNewRowJustCancel { get; set; }
        /// <summary>
        /// Read and cleared in DataGrid_CurrentCellActivated. While it is true, the next activation
        /// moves the current cell back onto the activated row and column.
        /// </summary>
        bool IsNewRowJustValidate { get; set; }

        /// <summary>
        /// Each constant repeats the name of a property registered below, so code can name the
        /// property by string. A renamed property needs its constant renamed too.
        /// </summary>
        public const string EstCalculPointsEnCoursPropertyName = "EstCalculPointsEnCours";
        public const string InfosCalculPointsPropertyName = "InfosCalculPoints";
        public const string AnneesCarrierePropertyName = "AnneesCarriere";
        public const string VisibilityBtnExportRdcPropertyName = "VisibilityBtnExportRdc";
        public const string RegimeListPropertyName = "RegimeList";
        public const string IsRegimeEditingPropertyName = "IsRegimeEditing";
        public const string CanEditDataGridPropertyName = "CanEditDataGrid";
        public const string IsHiddenPointsAutresPropertyName = "IsHiddenPointsAutres";
        public const string IsHiddenPointsArrcoPropertyName = "IsHiddenPointsArrco";
        public const string IsHiddenPointsAgircPropertyName = "IsHiddenPointsAgirc";
        public const string IsHiddenPointsAgircArrcoPropertyName = "IsHiddenPointsAgircArrco";
        public const string IsHiddenPointsIrcantecPropertyName = "IsHiddenPointsIrcantec";
        public const string IsHiddenRegimePropertyName = "IsHiddenRegime";
        public const string IsHiddenRevenusPropertyName = "IsHiddenRevenus";
        public const string HeaderTextRegimePropertyName = "HeaderTextRegime";
        public const string HeaderTextPtsBasePropertyName = "HeaderTextPtsBase";
        public const string HeaderTextPtsComplementairePropertyName = "HeaderTextPtsComplementaire";
        public const string HeaderTextPtsAutresPropertyName = "HeaderTextPtsAutres";
        public const string ShowToolTipPtsComplementairePropertyName = "ShowToolTipPtsComplementaire";
        public const string HeaderTextPtsAgircArrcoPropertyName = "HeaderTextPtsAgircArrco";
        public const string HeaderTextPtsIrcantecPropertyName = "HeaderTextPtsIrcantec";
        public const string AllowImportPropertyName = "AllowImport";
        public const string AllowSaisieExpressPropertyName = "AllowSaisieExpress";
        public const string AllowImportAgircArrcoPropertyName = "AllowImportAgircArrco";
        public const string AllowControleDesPointsPropertyName = "AllowControleDesPoints";
        public const string IsMessageArrcoAgircVisiblePropertyName = "IsMessageArrcoAgircVisible";
        public const string MinYearsValuePropertyName = "MinYearsValue";
        public const string MaxYearsValuePropertyName = "MaxYearsValue";
        public const string HeaderBarVisibilityPropertyName = "HeaderBarVisibility";
        public const string FontSizeHeaderPropertyName = "FontSizeHeader";
        public const string OrderColumnPtsAutresPropertyName = "OrderColumnPtsAutres";
        public const string TextContentSaisieExpressButtonPropertyName = "TextContentSaisieExpressButton";
        public const string ExportRdcCommandPropertyName = "ExportRdcCommand";
        public const string ImportCommandPropertyName = "ImportCommand";
        public const string ImportAgircArrcoCommandPropertyName = "ImportAgircArrcoCommand";
        public const string ImportReleveCARSATCommandPropertyName = "ImportReleveCARSATCommand";
        public const string SaisieExpressCommandPropertyName = "SaisieExpressCommand";
        public const string DuplicateCommandPropertyName = "DuplicateCommand";
        public const string DeleteCommandPropertyName = "DeleteCommand";
        public const string RowValidatingCommandPropertyName = "RowValidatingCommand";
        public const string ValidateCommandPropertyName = "ValidateCommand";
        public const string CalculerTxPleinEtDateDepartCommandPropertyName = "CalculerTxPleinEtDateDepartCommand";
        public const string ToutEffacerCommandPropertyName = "ToutEffacerCommand";
        public const string CheckPointsCommandPropertyName = "CheckPointsCommand";
        public const string OpenDoc_RISCommandPropertyName = "OpenDoc_RISCommand";
        public const string OpenDoc_CARSATCommandPropertyName = "OpenDoc_CARSATCommand";

        public static readonly DependencyProperty EstCalculPointsEnCoursProperty =
              DependencyProperty.Register(nameof(EstCalculPointsEnCours), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty InfosCalculPointsProperty =
              DependencyProperty.Register(nameof(InfosCalculPoints), typeof(string), typeof(ReleveDeCarriere), new UIPropertyMetadata(string.Empty));
        /// <summary>
        /// No default value is given, so AnneesCarriere stays null until the host binds a list.
        /// </summary>
        public static readonly DependencyProperty AnneesCarriereProperty =
              DependencyProperty.Register(nameof(AnneesCarriere), typeof(IList), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public static readonly DependencyProperty VisibilityBtnExportRdcProperty =
              DependencyProperty.Register(nameof(VisibilityBtnExportRdc), typeof(Visibility), typeof(ReleveDeCarriere), new UIPropertyMetadata(Visibility.Visible));
        public static readonly DependencyProperty RegimeListProperty =
              DependencyProperty.Register(nameof(RegimeList), typeof(IList), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public static readonly DependencyProperty IsRegimeEditingProperty =
            DependencyProperty.Register(nameof(IsRegimeEditing), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(true));
        /// <summary>
        /// Defaults to false. Until the host sets it, DataGrid_CurrentCellActivated returns at once
        /// and cells are not put into edit mode on activation.
        /// </summary>
        public static readonly DependencyProperty CanEditDataGridProperty =
            DependencyProperty.Register(nameof(CanEditDataGrid), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty IsHiddenPointsAutresProperty =
              DependencyProperty.Register(nameof(IsHiddenPointsAutres), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty IsHiddenPointsArrcoProperty =
              DependencyProperty.Register(nameof(IsHiddenPointsArrco), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty IsHiddenPointsAgircProperty =
              DependencyProperty.Register(nameof(IsHiddenPointsAgirc), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty IsHiddenPointsAgircArrcoProperty =
              DependencyProperty.Register(nameof(IsHiddenPointsAgircArrco), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty IsHiddenPointsIrcantecProperty =
              DependencyProperty.Register(nameof(IsHiddenPointsIrcantec), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty IsHiddenRegimeProperty =
              DependencyProperty.Register(nameof(IsHiddenRegime), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty IsHiddenRevenusProperty =
              DependencyProperty.Register(nameof(IsHiddenRevenus), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty HeaderTextRegimeProperty =
              DependencyProperty.Register(nameof(HeaderTextRegime), typeof(string), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public static readonly DependencyProperty HeaderTextPtsBaseProperty =
              DependencyProperty.Register(nameof(HeaderTextPtsBase), typeof (string), typeof (ReleveDeCarriere), new UIPropertyMetadata());
        public static readonly DependencyProperty HeaderTextPtsComplementaireProperty =
              DependencyProperty.Register(nameof(HeaderTextPtsComplementaire), typeof(string), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public static readonly DependencyProperty HeaderTextPtsAutresProperty =
              DependencyProperty.Register(nameof(HeaderTextPtsAutres), typeof(string), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public static readonly DependencyProperty ShowToolTipPtsComplementaireProperty =
              DependencyProperty.Register(nameof(ShowToolTipPtsComplementaire), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty HeaderTextPtsAgircArrcoProperty =
              DependencyProperty.Register(nameof(HeaderTextPtsAgircArrco), typeof(string), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public static readonly DependencyProperty HeaderTextPtsIrcantecProperty =
              DependencyProperty.Register(nameof(HeaderTextPtsIrcantec), typeof(string), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public static readonly DependencyProperty AllowImportProperty =
              DependencyProperty.Register(nameof(AllowImport), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty AllowSaisieExpressProperty =
              DependencyProperty.Register(nameof(AllowSaisieExpress), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty AllowImportAgircArrcoProperty =
              DependencyProperty.Register(nameof(AllowImportAgircArrco), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty AllowControleDesPointsProperty =
              DependencyProperty.Register(nameof(AllowControleDesPoints), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        public static readonly DependencyProperty IsMessageArrcoAgircVisibleProperty =
              DependencyProperty.Register(nameof(IsMessageArrcoAgircVisible), typeof(bool), typeof(ReleveDeCarriere), new UIPropertyMetadata(false));
        /// <summary>
        /// No default value is given, so the minimum year is 0 until it is bound. With 0,
        /// IsHypothese is false, and new rows in an empty grid, or rows left with year 0, get year
        /// 0.
        /// </summary>
        public static readonly DependencyProperty MinYearsValueProperty =
              DependencyProperty.Register(nameof(MinYearsValue), typeof(int), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        /// <summary>
        /// Defaults to int.MaxValue, so the Math.Min in DataGridRdC_AddNewRowInitiating never caps
        /// the proposed year unless the host sets a maximum.
        /// </summary>
        public static readonly DependencyProperty MaxYearsValueProperty =
              DependencyProperty.Register(nameof(MaxYearsValue), typeof(int), typeof(ReleveDeCarriere), new UIPropertyMetadata(int.MaxValue));
        public static readonly DependencyProperty HeaderBarVisibilityProperty =
              DependencyProperty.Register(nameof(HeaderBarVisibility), typeof(Visibility), typeof(ReleveDeCarriere), new UIPropertyMetadata(Visibility.Visible));
        /// <summary>
        /// The default is read from the application resources when the type is first initialised.
        /// The "TaillePoliceGrande" resource must therefore already exist and hold a double, or the
        /// type fails to initialise.
        /// </summary>
        public static readonly DependencyProperty FontSizeHeaderProperty =
              DependencyProperty.Register(nameof(FontSizeHeader), typeof(double), typeof(ReleveDeCarriere),
                  new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceGrande"]));
        /// <summary>
        /// Used once, in ReleveDeCarriereElement_Loaded, as the position the "PointsAutres" column
        /// is moved to when it is visible.
        /// </summary>
        public static readonly DependencyProperty OrderColumnPtsAutresProperty =
              DependencyProperty.Register(nameof(OrderColumnPtsAutres), typeof(int), typeof(ReleveDeCarriere), new UIPropertyMetadata(9));
        public static readonly DependencyProperty TextContentSaisieExpressButtonProperty =
             DependencyProperty.Register(nameof(TextContentSaisieExpressButton), typeof(string), typeof(ReleveDeCarriere), new UIPropertyMetadata(string.Empty));
        public bool EstCalculPointsEnCours
        {
            get { return (bool)GetValue(EstCalculPointsEnCoursProperty); }
            set { SetValue(EstCalculPointsEnCoursProperty, value); }
        }
        public string InfosCalculPoints
        {
            get { return (string)GetValue(InfosCalculPointsProperty); }
            set { SetValue(InfosCalculPointsProperty, value); }
        }
        public IList AnneesCarriere
        {
            get { return (IList)GetValue(AnneesCarriereProperty); }
            set { SetValue(AnneesCarriereProperty, value); }
        }
        public Visibility VisibilityBtnExportRdc
        {
            get { return (Visibility)GetValue(VisibilityBtnExportRdcProperty); }
            set { SetValue(VisibilityBtnExportRdcProperty, value); }
        }
        public IList RegimeList
        {
            get { return (IList)GetValue(RegimeListProperty); }
            set { SetValue(RegimeListProperty, value); }
        }
        public bool IsRegimeEditing
        {
            get { return (bool)GetValue(IsRegimeEditingProperty); }
            set { SetValue(IsRegimeEditingProperty, value); }
        }
        public bool CanEditDataGrid
        {
            get { return (bool)GetValue(CanEditDataGridProperty); }
            set { SetValue(CanEditDataGridProperty, value); }
        }
        public bool IsHiddenPointsAutres
        {
            get { return (bool)GetValue(IsHiddenPointsAutresProperty); }
            set { SetValue(IsHiddenPointsAutresProperty, value); }
        }
        public bool IsHiddenPointsArrco
        {
            get { return (bool)GetValue(IsHiddenPointsArrcoProperty); }
            set { SetValue(IsHiddenPointsArrcoProperty, value); }
        }
        public bool IsHiddenPointsAgirc
        {
            get { return (bool)GetValue(IsHiddenPointsAgircProperty); }
            set { SetValue(IsHiddenPointsAgircProperty, value); }
        }
        public bool IsHiddenPointsAgircArrco
        {
            get { return (bool)GetValue(IsHiddenPointsAgircArrcoProperty); }
            set { SetValue(IsHiddenPointsAgircArrcoProperty, value); }
        }
        public bool IsHiddenPointsIrcantec
        {
            get { return (bool)GetValue(IsHiddenPointsIrcantecProperty); }
            set { SetValue(IsHiddenPointsIrcantecProperty, value); }
        }
        public bool IsHiddenRegime
        {
            get { return (bool)GetValue(IsHiddenRegimeProperty); }
            set { SetValue(IsHiddenRegimeProperty, value); }
        }
        public bool IsHiddenRevenus
        {
            get { return (bool)GetValue(IsHiddenRevenusProperty); }
            set { SetValue(IsHiddenRevenusProperty, value); }
        }

        public string HeaderTextRegime
        {
            get { return (string)GetValue(HeaderTextRegimeProperty); }
            set { SetValue(HeaderTextRegimeProperty, value); }
        }
        public string HeaderTextPtsBase
        {
            get { return (string)GetValue(HeaderTextPtsBaseProperty); }
            set { SetValue(HeaderTextPtsBaseProperty, value); }
        }
        public string HeaderTextPtsComplementaire
        {
            get { return (string)GetValue(HeaderTextPtsComplementaireProperty); }
            set { SetValue(HeaderTextPtsComplementaireProperty, value); }
        }
        public string HeaderTextPtsAutres
        {
            get { return (string)GetValue(HeaderTextPtsAutresProperty); }
            set { SetValue(HeaderTextPtsAutresProperty, value); }
        }
        public bool ShowToolTipPtsComplementaire
        {
            get { return (bool)GetValue(ShowToolTipPtsComplementaireProperty); }
            set { SetValue(ShowToolTipPtsComplementaireProperty, value); }
        }
        public string HeaderTextPtsAgircArrco
        {
            get { return (string)GetValue(HeaderTextPtsAgircArrcoProperty); }
            set { SetValue(HeaderTextPtsAgircArrcoProperty, value); }
        }
        public string HeaderTextPtsIrcantec
        {
            get { return (string)GetValue(HeaderTextPtsIrcantecProperty); }
            set { SetValue(HeaderTextPtsIrcantecProperty, value); }
        }
        public bool AllowImport
        {
            get { return (bool)GetValue(AllowImportProperty); }
            set { SetValue(AllowImportProperty, value); }
        }
        public bool AllowSaisieExpress
        {
            get { return (bool)GetValue(AllowSaisieExpressProperty); }
            set { SetValue(AllowSaisieExpressProperty, value); }
        }
        public bool AllowImportAgircArrco
        {
            get { return (bool)GetValue(AllowImportAgircArrcoProperty); }
            set { SetValue(AllowImportAgircArrcoProperty, value); }
        }
        public bool AllowControleDesPoints
        {
            get { return (bool)GetValue(AllowControleDesPointsProperty); }
            set { SetValue(AllowControleDesPointsProperty, value); }
        }
        public bool IsMessageArrcoAgircVisible
        {
            get { return (bool)GetValue(IsMessageArrcoAgircVisibleProperty); }
            set { SetValue(IsMessageArrcoAgircVisibleProperty, value); }
        }
        public int MinYearsValue
        {
            get { return (int)GetValue(MinYearsValueProperty); }
            set { SetValue(MinYearsValueProperty, value); }
        }
        public int MaxYearsValue
        {
            get { return (int)GetValue(MaxYearsValueProperty); }
            set { SetValue(MaxYearsValueProperty, value); }
        }
        public Visibility HeaderBarVisibility
        {
            get { return (Visibility)GetValue(HeaderBarVisibilityProperty); }
            set { SetValue(HeaderBarVisibilityProperty, value); }
        }
        public double FontSizeHeader
        {
            get { return (double)GetValue(FontSizeHeaderProperty); }
            set { SetValue(FontSizeHeaderProperty, value); }
        }
        public int OrderColumnPtsAutres
        {
            get { return (int)GetValue(OrderColumnPtsAutresProperty); }
            set { SetValue(OrderColumnPtsAutresProperty, value); }
        }
        public string TextContentSaisieExpressButton
        {
            get { return (string)GetValue(TextContentSaisieExpressButtonProperty); }
            set { SetValue(TextContentSaisieExpressButtonProperty, value); }
        }
        /// <summary>
        /// Merged ranges that were split the last time a cell was activated.
        /// DataGrid_CurrentCellActivated checks it so that activating another cell inside the same
        /// split block does not look up and split cells again.
        /// </summary>
        public List<CoveredCellInfo> BlockFusionList { get; set; } = new List<CoveredCellInfo>();
        #region Properties Command
        public ICommand ExportRdcCommand
        {
            get { return (ICommand)GetValue(ExportRdcCommandProperty); }
            set { SetValue(ExportRdcCommandProperty, value); }
        }
        public static readonly DependencyProperty ExportRdcCommandProperty =
            DependencyProperty.Register(nameof(ExportRdcCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public ICommand ImportCommand
        {
            get { return (ICommand)GetValue(ImportCommandProperty); }
            set { SetValue(ImportCommandProperty, value); }
        }
        public static readonly DependencyProperty ImportCommandProperty =
            DependencyProperty.Register(nameof(ImportCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public ICommand ImportAgircArrcoCommand
        {
            get { return (ICommand)GetValue(ImportAgircArrcoCommandProperty); }
            set { SetValue(ImportAgircArrcoCommandProperty, value); }
        }
        public static readonly DependencyProperty ImportAgircArrcoCommandProperty =
            DependencyProperty.Register(nameof(ImportAgircArrcoCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public ICommand ImportReleveCARSATCommand
        {
            get { return (ICommand)GetValue(ImportReleveCARSATCommandProperty); }
            set { SetValue(ImportReleveCARSATCommandProperty, value); }
        }
        public static readonly DependencyProperty ImportReleveCARSATCommandProperty =
            DependencyProperty.Register(nameof(ImportReleveCARSATCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public ICommand SaisieExpressCommand
        {
            get { return (ICommand)GetValue(SaisieExpressCommandProperty); }
            set { SetValue(SaisieExpressCommandProperty, value); }
        }
        public static readonly DependencyProperty SaisieExpressCommandProperty =
            DependencyProperty.Register(nameof(SaisieExpressCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public ICommand DuplicateCommand
        {
            get { return (ICommand)GetValue(DuplicateCommandProperty); }
            set { SetValue(DuplicateCommandProperty, value); }
        }
        public static readonly DependencyProperty DuplicateCommandProperty =
            DependencyProperty.Register(nameof(DuplicateCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public ICommand DeleteCommand
        {
            get { return (ICommand)GetValue(DeleteCommandProperty); }
            set { SetValue(DeleteCommandProperty, value); }
        }
        public static readonly DependencyProperty DeleteCommandProperty =
            DependencyProperty.Register(nameof(DeleteCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public ICommand RowValidatingCommand
        {
            get { return (ICommand)GetValue(RowValidatingCommandProperty); }
            set { SetValue(RowValidatingCommandProperty, value); }
        }
        public static readonly DependencyProperty RowValidatingCommandProperty =
            DependencyProperty.Register(nameof(RowValidatingCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata(null));
        /// <summary>
        /// Every call from this code-behind passes either null or an object[] of { AnneeCarriere
        /// row, recompute quarters, quarters entered by hand, recompute the combined points }. For
        /// example, CheckBox_Click sends { row, false, false, true }.
        /// </summary>
        public ICommand ValidateCommand
        {
            get { return (ICommand)GetValue(ValidateCommandProperty); }
            set { SetValue(ValidateCommandProperty, value); }
        }
        public static readonly DependencyProperty ValidateCommandProperty =
            DependencyProperty.Register(nameof(ValidateCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        /// <summary>
        /// Executed after each cell edit with the "recompute quarters" flag as its parameter. It is
        /// skipped when no command is bound.
        /// </summary>
        public ICommand CalculerTxPleinEtDateDepartCommand
        {
            get { return (ICommand)GetValue(CalculerTxPleinEtDateDepartCommandProperty); }
            set { SetValue(CalculerTxPleinEtDateDepartCommandProperty, value); }
        }
        public static readonly DependencyProperty CalculerTxPleinEtDateDepartCommandProperty =
            DependencyProperty.Register(nameof(CalculerTxPleinEtDateDepartCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public ICommand ToutEffacerCommand
        {
            get { return (ICommand)GetValue(ToutEffacerCommandProperty); }
            set { SetValue(ToutEffacerCommandProperty, value); }
        }
        public static readonly DependencyProperty ToutEffacerCommandProperty =
            DependencyProperty.Register(nameof(ToutEffacerCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public ICommand CheckPointsCommand
        {
            get { return (ICommand)GetValue(CheckPointsCommandProperty); }
            set { SetValue(CheckPointsCommandProperty, value); }
        }
        public static readonly DependencyProperty CheckPointsCommandProperty =
            DependencyProperty.Register(nameof(CheckPointsCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());
        public ICommand OpenDoc_RISCommand
        {
            get { return (ICommand)GetValue(OpenDoc_RISCommandProperty); }
            set { SetValue(OpenDoc_RISCommandProperty, value); }
        }
        public static readonly DependencyProperty OpenDoc_RISCommandProperty =
            DependencyProperty.Register(nameof(OpenDoc_RISCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());

        public ICommand OpenDoc_CARSATCommand
        {
            get { return (ICommand)GetValue(OpenDoc_CARSATCommandProperty); }
            set { SetValue(OpenDoc_CARSATCommandProperty, value); }
        }
        public static readonly DependencyProperty OpenDoc_CARSATCommandProperty =
            DependencyProperty.Register(nameof(OpenDoc_CARSATCommand), typeof(ICommand), typeof(ReleveDeCarriere), new UIPropertyMetadata());

        #endregion

        #region Init
        /// <summary>
        /// GridColumnSizerExt replaces the grid's default column sizer. The grid's Loaded event is
        /// used because its View, needed to hook collection changes, exists only once the grid is
        /// loaded.
        /// </summary>
        public ReleveDeCarriere()
        {
            InitializeComponent();
            dataGridRdC.GridColumnSizer = new GridColumnSizerExt(dataGridRdC);
            dataGridRdC.Loaded += DataGrid_Loaded;
        }
        /// <summary>
        /// The column is removed and then inserted again, so OrderColumnPtsAutres is an index into
        /// the list without it. With the default 9, "PointsAutres" becomes the tenth column. A
        /// hidden column keeps its place from the XAML.
        /// </summary>
        private void ReleveDeCarriereElement_Loaded(object sender, RoutedEventArgs e)
        {
            var column = dataGridRdC.Columns["PointsAutres"];
            if (!column.IsHidden)
            {
                dataGridRdC.Columns.Remove(column);
                dataGridRdC.Columns.Insert(OrderColumnPtsAutres, column);
            }
            BtnImportRIS.Focus();
        }

        #endregion

        #region Properties Code
        /// <summary>
        /// True when the first allowed year is the current year or later, meaning the grid holds
        /// projected years only. In that case the empty-record hint spInfoRdcVide is never shown or
        /// hidden from this code.
        /// </summary>
        public bool IsHypothese => MinYearsValue >= DateTime.Now.Year;
        #endregion

        #region Handler Composants
        /// <summary>
        /// Call with true before a save and with false after it, always in pairs. While detached,
        /// the many collection changes of a save do not each trigger ValidateCommand. Calling it
        /// with false twice would attach the handler twice and validate every change twice.
        /// </summary>
        public void SauvegardeEnCours(bool isSaving)
        {
            if (isSaving)
            {
                dataGridRdC.View.CollectionChanged -= View_CollectionChanged;
            }
            else
            {
                dataGridRdC.View.CollectionChanged += View_CollectionChanged;
            }
        }
        /// <summary>
        /// Hooks collection changes only if the view exists.
        /// </summary>
        private void DataGrid_Loaded(object sender, RoutedEventArgs e)
        {
            if (dataGridRdC.View != null)
            {
                dataGridRdC.View.CollectionChanged += View_CollectionChanged;
            }
            if (SelectionHelper.GetLastDataRowIndex(dataGridRdC) > -1)
            {
                // Scrolls to whichever is lower in the grid, the add-new row or the last data row,
                // so the entry row is in view once the grid opens.
                var rowIndex = Math.Max(GridIndexResolver.GetAddNewRowIndex(dataGridRdC), SelectionHelper.GetLastDataRowIndex(dataGridRdC));
                dataGridRdC.ScrollInView(new RowColumnIndex(rowIndex, SelectionHelper.GetFirstColumnIndex(dataGridRdC, FlowDirection.LeftToRight)));

                // si on est en hypothèse on ne veut pas afficher le message ci-dessous
                if (!IsHypothese)
                {
                    spInfoRdcVide.Visibility = Visibility.Collapsed;
                }
            }
            else
            {
                if (! IsHypothese)
                    spInfoRdcVide.Visibility = Visibility.Visible;
            }

        }

        /// <summary>
        /// Keeps validation in step with the grid's view. Each added record is validated with
        /// quarter recalculation, meaning the parameter { row, true, false, false }. For any other
        /// change (remove, replace, reset), ValidateCommand is first executed with null. Each row
        /// still in the source that has the same year as the first removed record is then validated
        /// again with quarter recalculation.
        /// </summary>
        private void View_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.Action == NotifyCollectionChangedAction.Add)
            {
                // Items of the view's change events are RecordEntry wrappers, so the row object is
                // taken from Data.
                foreach (var au in e.NewItems.Cast<RecordEntry>().Select(item => item.Data))
                {
                    ValidateCommand?.Execute(new object[] { au, true, false, false });
                }
            }
            else
            {
                var acs = new List<AnneeCarriere>();
                // Only the first removed record's year is looked at. A reset carries no OldItems,
                // so the list stays empty and only the null validation runs. ItemsSource must be
                // an ObservableCollection<AnneeCarriere> for the casts here and in the other
                // handlers.
                if (e.OldItems != null && ((ObservableCollection<AnneeCarriere>)dataGridRdC.ItemsSource).Any(ac => ac.Annee == ((AnneeCarriere)((RecordEntry)e.OldItems[0]).Data).Annee))
                {
                    acs = ((ObservableCollection<AnneeCarriere>)dataGridRdC.ItemsSource).Where(ac => ac.Annee == ((AnneeCarriere)((RecordEntry)e.OldItems[0]).Data).Annee).ToList();
                }
                ValidateCommand?.Execute(null);
                foreach (var ac in acs)
                {
                    ValidateCommand?.Execute(new object[] { ac, true, false, false });
                }
            }
            // si on est en hypothèse on ne veut pas afficher le message ci-dessous
            if (IsHypothese) return;
            // Shows the empty-record hint only when the grid has no data row. GetLastDataRowIndex
            // returns -1 when it is empty.
            if (SelectionHelper.GetLastDataRowIndex(dataGridRdC) > -1) spInfoRdcVide.Visibility = Visibility.Collapsed;
            else spInfoRdcVide.Visibility = Visibility.Visible;
        }
        /// <summary>
        /// Runs on every row commit. The duplicate check only applies to the add-new row, which is
        /// not yet in ItemsSource, so any source row with the same Annee and IdRegime is a real
        /// duplicate. For example, adding year Y under a regime that Y already has sets IsValid to
        /// false and stores the message on the row.
        /// </summary>
        private void DataGridRdC_RowValidating(object sender, RowValidatingEventArgs e)
        {
            var acAValider = (AnneeCarriere)e.RowData;

            if (dataGridRdC.ItemsSource != null && GridIndexResolver.IsAddNewIndex(dataGridRdC, e.RowIndex) && acAValider != null)
            {
                // A row committed with no year gets MinYearsValue before the duplicate check, so
                // it is compared under that year.
                if (acAValider.Annee == 0)
                {
                    acAValider.Annee = MinYearsValue;
                }
                // Gestion du doublon 
                if (((ObservableCollection<AnneeCarriere>)dataGridRdC.ItemsSource).Any(ac => ac.Annee == acAValider.Annee && ac.IdRegime == acAValider.IdRegime))
                {
                    e.ErrorMessages.Add("Doublon", "Attention doublon : Vous ne pouvez pas ajouter une même année avec un même régime que précédemment.");
                    e.IsValid = false;
                    acAValider.Errors = e.ErrorMessages.Values.ToList();
                    acAValider.HasErrors = true;
                }
            }

            // Every non-null row is broadcast through Messenger under the "AnneeCarriere à
            // comparer" token, whether it passed or failed the duplicate check, together with the
            // DataContext type. DataContext must be set, or GetType throws.
            if (acAValider != null)
            {
                var ac = new Tuple<AnneeCarriere, Type>(acAValider, DataContext.GetType());
                Messenger.Default.Send(ac, "AnneeCarriere à comparer");
            }
        }
        /// <summary>
        /// The checkbox in a row asks only for the combined points to be recomputed: { row, false,
        /// false, true }.
        /// </summary>
        private void CheckBox_Click(object sender, RoutedEventArgs e)
        {
            var ac = (AnneeCarriere)((CheckBox)sender).DataContext;
            if (ac != null)
            {
                object[] parameters = { ac, false, false, true };
                ValidateCommand?.Execute(parameters);
            }
        }
        /// <summary>
        /// Takes the edited column's mapping name to choose what ValidateCommand must recompute. It
        /// then splits merged cells next to the edited row, validates the row and reruns the
        /// full-rate and leaving-date calculation. The row must exist at that index, since
        /// ValiderLigneAnneeCarriere reads its fields.
        /// </summary>
        private void DataGrid_CurrentCellEndEdit(object sender, CurrentCellEndEditEventArgs e)
        {
            var ac = (AnneeCarriere)dataGridRdC.GetRecordAtRowIndex(e.RowColumnIndex.RowIndex);
            var recalculerLesTrimestres = false;
            var saisieManuelleTrimestres = false;
            var recalculPointAgircArcco = false;

            // The event's column index is one ahead of the Columns collection here, so 1 is
            // subtracted. For example, an event column index of 3 reads Columns[2].
            switch (dataGridRdC.Columns[e.RowColumnIndex.ColumnIndex - 1].MappingName)
            {
                case "Id":
                case "RevenusAnnuel":
                    // When the Agirc points column is hidden, the combined points are recomputed
                    // without asking. Otherwise a Yes/No popup decides, and any answer other than
                    // Yes leaves the points as entered. In both cases the quarters are recomputed.
                    if (IsHiddenPointsAgirc)
                    {
                        recalculPointAgircArcco = true;
                    }
                    else
                    {
                        var popupConfirmationRecalculAgirc = new Controls.VNext.DataTemplateSelectors.ControlesUtilisateur.PopupValidation(MessageBoxButton.YesNo, MessageBoxImage.None)
                        {
                            HeaderText = "Recalcul des points",
                            Text = "Souhaitez-vous un recalcul automatique des points AA sur la base de votre saisie ?",
                            WindowStartupLocation = WindowStartupLocation.CenterScreen
                        };
                        popupConfirmationRecalculAgirc.ShowDialog();
                        if (popupConfirmationRecalculAgirc.Result == MessageBoxResult.Yes)
                        {
                            recalculPointAgircArcco = true;
                        }
                    }
                    recalculerLesTrimestres = true;
                    break;
                case "Regime":
                    // Changing the regime clears the cadre flag and every Arrco/Agirc points
                    // field, then asks for the points to be recomputed. The exception is an edit
                    // that follows a new row just cancelled by ValiderLigneAnneeCarriere: there
                    // only the flag is cleared.
                    if (!IsNewRowJustCancel)
                    {
                        ac.EstCadre = false;
                        ac.PointsArrco = 0;
                        ac.PointsAgircTB = 0;
                        ac.PointsAgircTC = 0;
                        ac.TotalPointsAgirc = 0;
                        ac.PointsAgircArrco = 0;
                        recalculPointAgircArcco = true;
                    }
                    else
                    {
                        IsNewRowJustCancel = false;
                    }
                    break;
                case "PointsAgircTB":
                case "PointsAgircTC":
                case "PointsArrco":
                    // For the "RG", "SA_MSA" and "CHOMAGE" regimes the combined total is rebuilt
                    // from its parts. For example, 120 Arrco + 30 TB + 10 TC gives
                    // PointsAgircArrco 160. Other regimes keep the combined value they had.
                    if (ac != null &&
                        ac.Regime != null &&
                        (ac.Regime.Acronyme == "RG" || ac.Regime.Acronyme == "SA_MSA" || ac.Regime.Acronyme == "CHOMAGE"))
                    {
                        ac.PointsAgircArrco = ac.PointsArrco + ac.PointsAgircTB + ac.PointsAgircTC;
                    }
                    break;
                case "TotalPointsAgirc":
                    // Same three regimes, but the Agirc part comes from the single total. For
                    // example, 120 Arrco + 40 TotalPointsAgirc gives 160.
                    if (ac != null &&
                        ac.Regime != null &&
                        (ac.Regime.Acronyme == "RG" || ac.Regime.Acronyme == "SA_MSA" || ac.Regime.Acronyme == "CHOMAGE"))
                    {
                        ac.PointsAgircArrco = ac.PointsArrco + ac.TotalPointsAgirc;
                    }
                    break;
                case "Trimestres":
                    // Marks the quarters as entered by hand. The "recompute quarters" flag stays
                    // false, so the command receives { row, false, true, false } unless another
                    // case set something else.
                    saisieManuelleTrimestres = true;
                    break;
                default:
                    recalculerLesTrimestres = false;
                    break;
            }
            // Splits merges that cover the rows just above and below the edited row in the edited
            // column. For example, an edit on row 5 checks rows 4 and 6. The event's own column
            // index is passed unchanged, without the minus one used above.
            RemovesRowsRange(new List<int> { e.RowColumnIndex.RowIndex - 1, e.RowColumnIndex.RowIndex + 1 }, e.RowColumnIndex.ColumnIndex);
            ValiderLigneAnneeCarriere(ac, recalculerLesTrimestres, saisieManuelleTrimestres, recalculPointAgircArcco);

            // The wait cursor is reset in finally, so it never stays on if the calculation throws.
            // The exception is only written to the console, so the edit still completes.
            try
            {
                if (CalculerTxPleinEtDateDepartCommand != null)
                {
                    Mouse.OverrideCursor = Cursors.Wait;
                    CalculerTxPleinEtDateDepartCommand.Execute(recalculerLesTrimestres);
                }
            }
            catch (Exception exp)
            {
                Console.WriteLine(exp.Message);
            }
            finally
            {
                Mouse.OverrideCursor = null;
            }
            // Turns hover highlighting back on. DataGrid_CurrentCellActivated turns it off while a
            // cell is active.
            dataGridRdC.AllowRowHoverHighlighting = true;
        }
        /// <summary>
        /// Three outcomes. If another row object has the same year and regime, the row gets the
        /// duplicate error. If the regime is missing, it gets a regime error. Otherwise
        /// ValidateCommand runs with the four flags. On either error a pending new row is cancelled
        /// and IsNewRowJustCancel is set, so the regime end-edit that may follow does not wipe
        /// points. Errors are appended to ac.Errors, which must be non-null.
        /// </summary>
        private void ValiderLigneAnneeCarriere(AnneeCarriere ac, bool recalculerLesTrimestres, bool saisieManuelleTrimestres, bool recalculPointAgircArcco)
        {
            object[] parameters = { ac, recalculerLesTrimestres, saisieManuelleTrimestres, recalculPointAgircArcco };

            // Rows are compared by reference (ac2 != ac), so the row being validated is not
            // counted as its own duplicate.
            if (((ObservableCollection<AnneeCarriere>)dataGridRdC.ItemsSource).Any(ac2 => ac2 != ac && ac2.Annee == ac.Annee && ac2.IdRegime == ac.IdRegime))
            {
                ac.Errors.Add("Attention doublon : Vous ne pouvez pas ajouter une même année avec un même régime que précédemment.");
                ac.HasErrors = true;
                if (dataGridRdC.View.IsAddingNew)
                {
                    dataGridRdC.GetAddNewRowController().CancelAddNew();
                    IsNewRowJustCancel = true;
                }
            }
            else if (ac.Regime == null)
            {
                ac.Errors.Add("Veuillez saisir un régime pour l'année : " + ac.Annee);
                ac.HasErrors = true;
                if (dataGridRdC.View.IsAddingNew)
                {
                    dataGridRdC.GetAddNewRowController().CancelAddNew();
                    IsNewRowJustCancel = true;
                }
            }
            else
            {
                ValidateCommand?.Execute(parameters);
            }
        }
        /// <summary>
        /// Turns activation into editing. On an existing row, the current cell is set if needed,
        /// selection is cleared and the editor opens at once. The add-new row keeps the grid's
        /// normal behaviour.
        /// </summary>
        private void DataGrid_CurrentCellActivated(object sender, CurrentCellActivatedEventArgs e)
        {
            if (!CanEditDataGrid)
                return;
            // Gestion edition de la ligne à ajouter
            if (!GridIndexResolver.IsAddNewIndex(dataGridRdC, e.CurrentRowColumnIndex.RowIndex))
            {
                if (!dataGridRdC.SelectionController.CurrentCellManager.HasCurrentCell)
                {
                    dataGridRdC.MoveCurrentCell(e.CurrentRowColumnIndex);
                }
                dataGridRdC.SelectionController.ClearSelections(true);
                dataGridRdC.SelectionController.CurrentCellManager.BeginEdit();
            }
            dataGridRdC.AllowRowHoverHighlighting = false;
            var columnIndex = e.CurrentRowColumnIndex.ColumnIndex;
            var rowIndex = e.CurrentRowColumnIndex.RowIndex;
            // Gére le cas où la liste contiendrait déjà les cellules à éclater
            if (BlockFusionList.Any(cc => cc.Right == columnIndex && cc.Left == columnIndex && cc.Top <= rowIndex && !(cc.Bottom < rowIndex)))
                return;
            BlockFusionList.Clear();
            BlockFusionList.AddRange(RemovesRowsRange(e.CurrentRowColumnIndex.RowIndex, e.CurrentRowColumnIndex.ColumnIndex));
            // Moves the current cell again onto the same row and column, then clears the flag so
            // this happens only once.
            if (IsNewRowJustValidate)
            {
                IsNewRowJustValidate = false;
                var rowInd = e.CurrentRowColumnIndex.RowIndex;
                var cellInd = e.CurrentRowColumnIndex.ColumnIndex;
                dataGridRdC.MoveCurrentCell(new RowColumnIndex(rowInd, cellInd));
            }
        }
        /// <summary>
        /// On any mouse press, clears the selection unless the first selected cell is in the
        /// "Regime" column. Cells of that column keep their selection.
        /// </summary>
        private void DataGridRdC_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            if (dataGridRdC.GetSelectedCells().Count > 0 && dataGridRdC.GetSelectedCells()[0].Column.MappingName != "Regime")
            {
                dataGridRdC.ClearSelections(false);
            }
        }
        /// <summary>
        /// Eclate les cellules fusionnées (selon une valeur fournie)
        /// </summary>
        /// <param name="rowIndex"></param>
        /// <param name="columnIndex"></param>
        private List<CoveredCellInfo> RemovesRowsRange(int rowIndex, int columnIndex)
        {
            // A single row is wrapped in a list so both overloads share the same splitting and
            // redraw.
            return RemovesRowsRange(new List<int>() { rowIndex }, columnIndex);
        }
        /// <summary>
        /// For each row, looks up the merged range at (row, column). If one exists, the range is
        /// recorded and the merge is removed. When the column index is 2, the merge at column 8 of
        /// the same row is removed as well. Rows without a merge add nothing. The visual container
        /// is then remeasured so the split cells are laid out again, even when nothing was split.
        /// The returned ranges are what DataGrid_CurrentCellActivated keeps in BlockFusionList.
        /// </summary>
        private List<CoveredCellInfo> RemovesRowsRange(List<int> rowsIndex, int columnIndex)
        {
            var listCoveredCellInfo = new List<CoveredCellInfo>();
            foreach (var rowIndex in rowsIndex)
            {
                var coveredCellInfo = dataGridRdC.CoveredCells.GetCoveredCellInfo(rowIndex, columnIndex);
                if (coveredCellInfo != null)
                {
                    listCoveredCellInfo.Add(coveredCellInfo);
                    MergedCellHelper.RemoveRange(dataGridRdC, coveredCellInfo);
                }
                if (columnIndex == 2)
                {
                    var coveredCellInfoTypeRetraite = dataGridRdC.CoveredCells.GetCoveredCellInfo(rowIndex, 8);
                    if (coveredCellInfoTypeRetraite != null)
                    {
                        listCoveredCellInfo.Add(coveredCellInfoTypeRetraite);
                        MergedCellHelper.RemoveRange(dataGridRdC, coveredCellInfoTypeRetraite);
                    }
                }
            }
            GridHelper.GetVisualContainer(dataGridRdC).InvalidateMeasure();
            return listCoveredCellInfo;
        }
        /// <summary>
        /// Rebuilds the "Regime" column filter from this selection change alone. Old predicates are
        /// always cleared, then one Equals predicate is added per newly selected item whose
        /// IdGroupeRegimes is not "None". A change that only removes items leaves the column
        /// unfiltered.
        /// </summary>
        private void ComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            dataGridRdC.Columns["Regime"]?.FilterPredicates.Clear();
            if (e.AddedItems.Count > 0)
            {
                foreach (var item in e.AddedItems)
                {
                    // The property is read by reflection, so every item must have a non-null
                    // IdGroupeRegimes property, or this throws.
                    if (item.GetType().GetProperty("IdGroupeRegimes").GetValue(item).ToString() != "None")
                    {
                        dataGridRdC.Columns["Regime"]?.FilterPredicates.Add(
                            new FilterPredicate()
                            {
                                FilterBehavior = FilterBehavior.StringTyped,
                                FilterType = FilterType.Equals,
                                FilterValue = item
                            });
                    }
                }
            }
        }

        /// <summary>
        /// Only acts while a new row is being entered. Any open edit is ended first so the cancel
        /// applies to a committed editor state. After cancelling, the cell in Columns[9] of the row
        /// following the last row index is selected, or the selection is cleared when the grid has
        /// no rows. Existing rows are left untouched.
        /// </summary>
        private void ButtonDelete_Click(object sender, RoutedEventArgs e)
        {
            if (dataGridRdC.View.IsAddingNew)
            {
                if (dataGridRdC.SelectionController.CurrentCellManager.CurrentCell.IsEditing)
                {
                    dataGridRdC.SelectionController.CurrentCellManager.EndEdit();
                }
                dataGridRdC.GetAddNewRowController().CancelAddNew();
                if (SelectionHelper.GetLastRowIndex(dataGridRdC) > -1)
                {
                    dataGridRdC.SelectCell(SelectionHelper.GetNextRowInfo(dataGridRdC, SelectionHelper.GetLastRowIndex(dataGridRdC)).RowData, dataGridRdC.Columns[9]);
                }
                else
                {
                    dataGridRdC.ClearSelections(false);
                }
            }
        }
        /// <summary>
        /// Prefills the row the grid is about to add. Any open edit is ended first, so the
        /// collection read below holds the committed values.
        /// </summary>
        private void DataGridRdC_AddNewRowInitiating(object sender, AddNewRowInitiatingEventArgs e)
        {
            if (dataGridRdC.SelectionController.CurrentCellManager.CurrentCell.IsEditing)
            {
                dataGridRdC.SelectionController.CurrentCellManager.EndEdit();
            }

            var ac = (AnneeCarriere)e.NewObject;
            if (((ObservableCollection<AnneeCarriere>)((SfDataGrid)sender).ItemsSource).Count > 0)
            {
                // Réupère l'objet AnneCarriere le plus grand et on additionné 1 pour dupliquer cette ligne sur l'année suivante
                var auSaisirButRows = (ObservableCollection<AnneeCarriere>)((SfDataGrid)sender).ItemsSource;
                // Proposes the year after the highest one, capped at MaxYearsValue. For example, a
                // highest year Y gives Y + 1. If MaxYearsValue equals Y, the new row gets Y with
                // the regime copied below, and then fails the duplicate check.
                ac.Annee = Math.Min(auSaisirButRows.Max(ac2 => ac2.Annee) + 1, MaxYearsValue);
                // Copies the regime of a row holding the highest year. OrderBy is stable, so when
                // several regimes share that year, the one latest in collection order is used.
                ac.Regime = auSaisirButRows.OrderBy(ac2 => ac2.Annee).Last().Regime;
            }
            else
            {
                // An empty grid starts at MinYearsValue, and the regime is left as the new object
                // has it.
                ac.Annee = MinYearsValue;
            }
        }

        private void DataGrid_CellToolTipOpening(object sender, GridCellToolTipOpeningEventArgs e)
        {
        }

        #endregion
       
    }
}
