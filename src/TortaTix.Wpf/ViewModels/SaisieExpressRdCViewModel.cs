/*
 * Fills a run of career years under one pension scheme, either in a past record (ESTIMEE) or in
 * the current future hypothesis (HYPOTHESEFUTURE), from a quick-entry window. Init must run first:
 * it stores the window, study, career type and table, loads the client's birth date and the
 * schemes on offer, and sets default start and end dates. ValidateCommand then checks the dates
 * and the scheme, asks before overwriting existing years, writes one AnneeCarriere per year with
 * income compounding by TauxDirecteur, and closes the window. The date checks compare years only,
 * and their messages also set the BokDate*Error flags the view binds to.
 */
using DevExpress.Xpf.Core;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.Windows;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.CommandWpf;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using Syncfusion.XlsIO;
using Syncfusion.Data.Extensions;

namespace TortaTix.Wpf.ViewModels
{
	public class SaisieExpressRdCViewModel : NavigationFrameViewModel<Etude>
	{
		#region Attributes

		/// <summary>
		/// Window for this entry session; Init sets it and ExecuteCloseCommand closes it, so
		/// commands need Init to have run first.
		/// </summary>
		private SaisieExpress SaisieExpress;

		private readonly IDataService DataService;

		/// <summary>
		/// Client birth date loaded in Init; it bounds the valid years in both date checks and sets
		/// the default start of a past record.
		/// </summary>
		private DateTime DateDeNaissance;
		/// <summary>
		/// Set in Init; it picks which collection is written (the table's Carriere or the
		/// hypothesis' AnneeCarrieres) and which date rules apply.
		/// </summary>
		private ETypeCarriere typeCarriere;
		private Etude EtudeCourante;

		#endregion Attributes

		#region Properties

		/// <summary>
		/// Supplies the Carriere collection that ESTIMEE entries read and write.
		/// </summary>
		private TableauCarriereViewModel TableauCarriereVM { get; set; }

		#region PropertyName: (bool) EstPasBoutonAnnulerClick

		public const string EstPasBoutonAnnulerClickPropertyName = "EstPasBoutonAnnulerClick";
		private bool _EstPasBoutonAnnulerClick = false;

		/// <summary>
		/// Becomes true only just before the window closes after years were inserted; closing
		/// through CloseCommand alone or through "Non" on the overwrite prompt leaves it false.
		/// </summary>
		public bool EstPasBoutonAnnulerClick
		{
			get { return _EstPasBoutonAnnulerClick; }
			private set
			{
				if (_EstPasBoutonAnnulerClick == value)
					return;

				_EstPasBoutonAnnulerClick = value;

				RaisePropertyChanged(EstPasBoutonAnnulerClickPropertyName);
			}
		}
		#endregion // EstPasBoutonAnnulerClick

		#region PropertyName: (bool) EstFutur

		public const string EstFuturPropertyName = "EstFutur";
		private bool _estFutur = false;

		public bool EstFutur
		{
			get { return _estFutur; }
			private set
			{
				if (_estFutur == value)
					return;

				_estFutur = value;

				RaisePropertyChanged(EstFuturPropertyName);
			}
		}
		#endregion // EstFutur

		#region PropertyName: (bool) EstCadre

		public const string EstCadrePropertyName = "EstCadre";
		private bool _estCadre = false;

		public bool EstCadre
		{
			get { return _estCadre; }
			set
			{
				if (_estCadre == value)
					return;

				_estCadre = value;

				RaisePropertyChanged(EstCadrePropertyName);
			}
		}
		#endregion // EstCadre

		#region PropertyName: (DateTime) DateDebut

		public const string DateDebutPropertyName = "DateDebut";
		private DateTime _dateDebut = DateTime.Now;

		public DateTime DateDebut
		{
			get { return _dateDebut; }
			set
			{
				if (_dateDebut == value)
					return;

				_dateDebut = value;

				RaisePropertyChanged(DateDebutPropertyName);
			}
		}
		#endregion // DateDebut

		#region PropertyName: (DateTime) DateFin

		public const string DateFinPropertyName = "DateFin";
		private DateTime _dateFin = DateTime.Now;

		public DateTime DateFin
		{
			get { return _dateFin; }
			set
			{
				if (_dateFin == value)
					return;

				_dateFin = value;

				RaisePropertyChanged(DateFinPropertyName);
			}
		}
		#endregion // DateFin

		#region PropertyName: (string) MessageErrorDateFin

		public const string MessageErrorDateFinPropertyName = "MessageErrorDateFin";
		private string _messageErrorDateFin = string.Empty;

		/// <summary>
		/// A non-empty message raises BokDateFinError and clearing it lowers the flag, so the flag
		/// always matches the message.
		/// </summary>
		public string MessageErrorDateFin
		{
			get { return _messageErrorDateFin; }
			set
			{
				if (_messageErrorDateFin == value)
					return;

				_messageErrorDateFin = value;

				if (!string.IsNullOrEmpty(_messageErrorDateFin))
				{
					BokDateFinError = true;
				}
				else
				{
					BokDateFinError = false;
				}

				RaisePropertyChanged(MessageErrorDateFinPropertyName);
			}
		}
		#endregion // MessageErrorDateFin

		#region PropertyName: (string) MessageErrorDateDebut

		public const string MessageErrorDateDebutPropertyName = "MessageErrorDateDebut";
		private string _messageErrorDateDebut = string.Empty;

		/// <summary>
		/// Same coupling as MessageErrorDateFin, here with BokDateDebutError.
		/// </summary>
		public string MessageErrorDateDebut
		{
			get { return _messageErrorDateDebut; }
			set
			{
				if (_messageErrorDateDebut == value)
					return;

				_messageErrorDateDebut = value;

				if (!string.IsNullOrEmpty(_messageErrorDateDebut))
				{
					BokDateDebutError = true;
				}
				else
				{
					BokDateDebutError = false;
				}

				RaisePropertyChanged(MessageErrorDateDebutPropertyName);
			}
		}
		#endregion // MessageErrorDateDebut

		#region PropertyName: (bool) BokDateDebutError

		public const string BokDateDebutErrorPropertyName = "BokDateDebutError";
		private bool _bokDateDebutError = false;

		public bool BokDateDebutError
		{
			get { return _bokDateDebutError; }
			set
			{
				if (_bokDateDebutError == value)
					return;

				_bokDateDebutError = value;

				RaisePropertyChanged(BokDateDebutErrorPropertyName);
			}
		}
		#endregion // BokDateDebutError

		#region PropertyName: (bool) BokDateFinError

		public const string BokDateFinErrorPropertyName = "BokDateFinError";
		private bool _bokDateFinError = false;

		public bool BokDateFinError
		{
			get { return _bokDateFinError; }
			set
			{
				if (_bokDateFinError == value)
					return;

				_bokDateFinError = value;

				RaisePropertyChanged(BokDateFinErrorPropertyName);
			}
		}
		#endregion // BokDateFinError

		#region PropertyName: (int) Revenu

		public const string RevenuPropertyName = "Revenu";
		private int _revenu = 0;

		public int Revenu
		{
			get { return _revenu; }
			set
			{
				if (_revenu == value)
					return;

				_revenu = value;

				RaisePropertyChanged(RevenuPropertyName);
			}
		}
		#endregion // Revenu

		#region PropertyName: (double) TauxDirecteur

		/// <summary>
		/// Yearly growth applied as a fraction: 0.02 adds 2% to each following year's income.
		/// </summary>
		public const string TauxDirecteurPropertyName = "TauxDirecteur";
		private double _tauxDirecteur = 0;

		public double TauxDirecteur
		{
			get { return _tauxDirecteur; }
			set
			{
				if (_tauxDirecteur == value)
					return;

				_tauxDirecteur = value;

				RaisePropertyChanged(TauxDirecteurPropertyName);
			}
		}
		#endregion // TauxDirecteur

		#region PropertyName: (List<Regime>) Regimes

		public const string RegimesPropertyName = "Regimes";
		private List<Regime> _regimes;

		public List<Regime> Regimes
		{
			get { return _regimes; }
			set
			{
				if (_regimes == value)
				{
					return;
				}
				_regimes = value;
				RaisePropertyChanged(RegimesPropertyName);
			}
		}
		#endregion // Regimes

		#region PropertyName: (Regime) SelectedRegime

		public const string SelectedRegimePropertyName = "SelectedRegime";
		private Regime _selectedRegime = null;

		/// <summary>
		/// Every change resets EstCadre to false, so a cadre flag never carries over from the
		/// previously selected scheme.
		/// </summary>
		public Regime SelectedRegime
		{
			get { return _selectedRegime; }
			set
			{
				if (_selectedRegime == value)
				{
					return;
				}
				_selectedRegime = value;
				EstCadre = false;
				RaisePropertyChanged(SelectedRegimePropertyName);
			}
		}
		#endregion // SelectedRegime

		#region PropertyName: (bool) ActivationCalculPointsAgircArrco

		public const string ActivationCalculPointsAgircArrcoPropertyName = "ActivationCalculPointsAgircArrco";
		private bool _activationCalculPointsAgircArrco = true;

		public bool ActivationCalculPointsAgircArrco
		{
			get { return _activationCalculPointsAgircArrco; }
			set
			{
				if (_activationCalculPointsAgircArrco == value)
				{
					return;
				}
				_activationCalculPointsAgircArrco = value;


				RaisePropertyChanged(ActivationCalculPointsAgircArrcoPropertyName);
			}
		}
		#endregion // ActivationCalculPointsAgircArrco

		#endregion // Properties

		#region Commands

		#region CloseCommand

		private readonly IDialogService _dialogService;
		protected readonly IDataWebApiService _dataWebApiService;

		private RelayCommand _CloseCommand;

		public RelayCommand CloseCommand
		{
			get
			{
				return _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));
			}
		}

		/// <summary>
		/// Closes the window and records how long that took as a telemetry event; it writes no
		/// data.
		/// </summary>
		private void ExecuteCloseCommand()
		{
			var watch = Stopwatch.StartNew();
			SaisieExpress.Close();
			watch.Stop();
			App.InsightHelper.TrackEvent(new EventTelemetry("SaisieExpressRdCViewModel/CloseCommand"), watch.Elapsed.TotalSeconds);
		}

		#endregion // CloseCommand

		#region ValidateCommand

		private RelayCommand<bool> _validateCommand;

		public RelayCommand<bool> ValidateCommand
		{
			get
			{
				return _validateCommand ?? (_validateCommand = new RelayCommand<bool>(ValiderSaisie));
			}
		}

		/// <summary>
		/// With bokClose false it only runs the date and scheme checks, which refreshes the error
		/// messages and flags shown in the view. With true it also checks scheme compatibility for
		/// a future career, shows any errors, and otherwise inserts the years and closes, after a
		/// confirmation if they overlap existing ones.
		/// </summary>
		private void ValiderSaisie(bool bokClose)
		{
			// Returns before any check when ConnexionHelper reports no connection.
			if (!ConnexionHelper.VerifyConnexionAndPopup())
				return;

			var watch = Stopwatch.StartNew();
			StringBuilder messageErreur = new StringBuilder();
			// Runs even when bokClose is false, so every call updates the view's error state.
			DefaultDatesVerification(ref messageErreur, typeCarriere);

			if (bokClose)
			{
				if (typeCarriere == ETypeCarriere.HYPOTHESEFUTURE)
				{
					// Checked before the date errors, so an incompatible scheme is reported on its
					// own and the method stops there.
					if (!ViewModelLocator.HypothesesVM.VerifCumulRegimesRdcFutur(SelectedRegime))
					{
						_dialogService.ShowMessageBox(this,
						"Le régime saisi n'est pas compatible avec les saisies antérieures.");
						return;
					}
				}
				if (messageErreur.Length > 0)
				{
					_dialogService.ShowMessageBox(this, messageErreur.ToString(), "TortaTix", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.OK);
				}
				else if (string.IsNullOrEmpty(MessageErrorDateDebut)
						&& string.IsNullOrEmpty(MessageErrorDateFin))
				{
					// An overlap needs confirmation; without one the years are written and the
					// window closes straight away.
					if (TesterEcrasement())
					{
						ShowMessageBoxEcrasement();
					}
					else
					{
						InsertAnneesCarrieresSaisies();
						EstPasBoutonAnnulerClick = true;
						ExecuteCloseCommand();
					}
				}
				// Timing is recorded only when bokClose is true and no early return happened.
				watch.Stop();
				App.InsightHelper.TrackEvent(new EventTelemetry("SaisieExpressRdCViewModel/ValidateCommand"), watch.Elapsed.TotalSeconds);
			}
		}

		/// <summary>
		/// Tests the same collection that InsertAnneesCarrieresSaisies will write for the current
		/// career type; any other type never counts as an overlap.
		/// </summary>
		private bool TesterEcrasement()
		{
			if (typeCarriere == ETypeCarriere.ESTIMEE)
			{
				return TesterExistanceCarriere(TableauCarriereVM.Carriere);
			}
			else if (typeCarriere == ETypeCarriere.HYPOTHESEFUTURE)
			{
				return TesterExistanceCarriere(EtudeCourante.HypotheseEnCours.AnneeCarrieres);
			}
			return false;
		}

		private bool TesterExistanceCarriere(ObservableCollection<AnneeCarriere> anneesExistantes)
		{
			bool bExist = false;
			// A null or empty collection has nothing to overwrite, so the result is false.
			if (anneesExistantes?.FirstOrDefault() != null)
			{
				foreach (AnneeCarriere annee in anneesExistantes)
				{
					bExist = CheckAnnees(annee);
					if (bExist)
						break;
				}
			}

			return bExist;
		}

		/// <summary>
		/// True when the row's year lies in the entered span (years only, both ends included) under
		/// the selected scheme, or when the row has no Regime, whatever its year. With start year
		/// S, end year S+5 and scheme Id 3, a row for S+3 with IdRegime 3 gives true, a row for
		/// S+10 gives false, and any row with a null Regime gives true.
		/// </summary>
		private bool CheckAnnees(AnneeCarriere annee)
		{
			if (annee.Annee >= DateDebut.Year)
			{
				if (annee.Annee <= DateFin.Year)
				{
					if (SelectedRegime.Id == annee.IdRegime)
					{
						return true;
					}
				}
			}
			return annee.Regime == null;
		}

		/// <summary>
		/// "Non" closes without writing anything and leaves EstPasBoutonAnnulerClick false; "Oui"
		/// sets the flag, inserts the years and closes.
		/// </summary>
		private void ShowMessageBoxEcrasement()
		{
			MessageBoxResult result = _dialogService.ShowMessageBox(this,
				"Le relevé de carrière comporte déjà des données." + Environment.NewLine + 
				"Si vous cliquez sur « Oui », ces données seront écrasées par votre nouvelle saisie." + 
				Environment.NewLine + "Si vous souhaitez conserver vos données initiales, cliquez sur « Non ».",
				"Ecrasement de données",
				MessageBoxButton.YesNo);
			if (result == MessageBoxResult.No)
			{
				ExecuteCloseCommand();
			}
			else
			{
				EstPasBoutonAnnulerClick = true;
				InsertAnneesCarrieresSaisies();
				ExecuteCloseCommand();
			}
		}

		#endregion // ValidateCommand

		#endregion // Commands

		#region Constructors

		public SaisieExpressRdCViewModel(IDataService dataService, IDialogService dialogService, IDataWebApiService dataWebApiService)
		{
			DataService = dataService;
			_dialogService = dialogService;
			_dataWebApiService = dataWebApiService;
		}

		/// <summary>
		/// Prepares all state for one entry session and resets income, growth rate, cadre flag and
		/// error messages left over from an earlier session.
		/// </summary>
		public void Init(
			Etude etude,
			ETypeCarriere _typeCarriere, 
			EGroupeRegimes groupesDeRegimes,
			List<Regime> regimesAExclure,
			TableauCarriereViewModel tableauCarriereVM,
			SaisieExpress saisieExpressWindow)
		{
#pragma warning disable CS0618 // Le type ou le membre est obsolète
			App.InsightHelper.TrackPageView(new PageViewTelemetry("SaisieExpressRdC"));
#pragma warning restore CS0618 // Le type ou le membre est obsolète

			SaisieExpress = saisieExpressWindow;
			EtudeCourante = etude;
			typeCarriere = _typeCarriere;
			TableauCarriereVM = tableauCarriereVM;
			// Reads .Value of the client's birth date, so the client must have one or Init throws
			// here.
			DateDeNaissance = DataService.GetClient(EtudeCourante.IdClient).DateDeNaissance.Value;
			Revenu = 0;
			TauxDirecteur = 0;
			EstPasBoutonAnnulerClick = false;
			EstCadre = false;
			Regimes = DataService.GetRegimeList(groupesDeRegimes);
			if (regimesAExclure != null)
			{
				// Excluded schemes are matched by acronym only, through RegimeParAcronymeComparer,
				// and the result goes into a new list.
				Regimes = new List<Regime>(Regimes.Except(regimesAExclure, new RegimeParAcronymeComparer()));
			}
			// Defaults to the first scheme, so the list must still hold at least one entry after
			// exclusion; the setter also resets EstCadre.
			SelectedRegime = Regimes[0];
			this.MessageErrorDateDebut = string.Empty;
			this.MessageErrorDateFin = string.Empty;

			switch (typeCarriere)
			{
				case ETypeCarriere.ESTIMEE:
					EstFutur = false;
					// A past record defaults to the span from the year the client turned 14
					// through last year.
					DateDebut = DateDeNaissance.AddYears(14);
					DateFin = DateTime.Now.AddYears(-1);
					Title = "Saisie express d'un relevé de carrière";
					break;

				case ETypeCarriere.HYPOTHESEFUTURE:
					Title = "Saisie d'une carrière future";
					EstFutur = true;
					DateDebut = DateTime.Now;
					DateTime dtFinhypothese = EtudeCourante.HypotheseEnCours.DateDebutHypothese;
					// Time from the hypothesis start (DateDebutHypothese) to TauxPlein.
					TimeSpan nbJoursRestantsAvantHypothese = EtudeCourante.HypotheseEnCours.TauxPlein - dtFinhypothese;
					// With more than 1826 days to go, the span ends at TauxPlein; otherwise it
					// ends five years after DateDebutHypothese.
					if (nbJoursRestantsAvantHypothese.Days > 1826)
					{
						dtFinhypothese = EtudeCourante.HypotheseEnCours.TauxPlein;
					}
					else
					if (nbJoursRestantsAvantHypothese.Seconds > 0)
					{
						dtFinhypothese = dtFinhypothese.AddYears(5);
					}
					else
					{
						dtFinhypothese = dtFinhypothese.AddYears(5);
					}
					DateFin = dtFinhypothese;
					break;
			}
		}

		/// <summary>
		/// Clears both date messages, applies the rules for the career type, then adds the order
		/// check. Every resulting message, plus a missing-scheme message, is appended to
		/// messageErreur, which stays empty when the input is valid.
		/// </summary>
		private void DefaultDatesVerification(
			ref StringBuilder messageErreur, ETypeCarriere typeCarriere)
		{
			MessageErrorDateDebut = string.Empty;
			MessageErrorDateFin = string.Empty;
			switch (typeCarriere)
			{
				case ETypeCarriere.ESTIMEE:
					VerifieDatePassee();
					break;

				case ETypeCarriere.HYPOTHESEFUTURE:
					VerifieDateFuture();
					break;
			}

			// The order check runs only when the start year passed its own rules, so the start
			// field shows one message at a time. It compares years, so a start later in the same
			// year as the end is accepted.
			if (string.IsNullOrEmpty(MessageErrorDateDebut))
			{
				if (DateDebut.Year > DateFin.Year)
				{
					MessageErrorDateDebut = "La date de début doit être inférieure à la date de fin.";
				}
			}

			// A null scheme or one named "Aucun" counts as no selection; this error has no field
			// flag and reaches the user only through messageErreur.
			if (SelectedRegime == null
				|| (SelectedRegime.Nom == "Aucun"))
			{
				messageErreur.AppendLine("Veuillez sélectionner un régime.");
			}

			if (!string.IsNullOrEmpty(MessageErrorDateDebut))
			{
				messageErreur.AppendLine(MessageErrorDateDebut);
			}

			if (!string.IsNullOrEmpty(MessageErrorDateFin))
			{
				messageErreur.AppendLine(MessageErrorDateFin);
			}
		}

		/// <summary>
		/// Future span: both years must lie between the current year and the year of the client's
		/// 80th birthday, both included.
		/// </summary>
		private void VerifieDateFuture()
		{
			if (DateDebut.Year < DateTime.Now.Date.Year)
			{
				MessageErrorDateDebut = "La date de début doit débuter au minimum à l'année en cours.";
			}
			else if (DateDebut.Year > DateTime.Now.AddYears(DateDeNaissance.AddYears(80).Year - DateTime.Now.Year).Year)
			{
				MessageErrorDateDebut = "La date de début doit être inférieure à 80 ans.";
			}

			// The limit works out to the 80th-birthday year: for birth year B and current year N,
			// adding (B+80)−N years to now gives year B+80.
			if (DateFin.Year > DateTime.Now.AddYears(DateDeNaissance.AddYears(80).Year - DateTime.Now.Year).Year)
			{
				MessageErrorDateFin = "La date de fin doit être inférieure à 80 ans.";
			}
			else if (DateFin.Year < DateTime.Now.Date.Year)
			{
				MessageErrorDateFin = "La date de fin doit débuter au minimum à l'année en cours.";
			}
		}

		/// <summary>
		/// Past span: both years must lie between the birth year and last year, both included, so
		/// the current year is refused.
		/// </summary>
		private void VerifieDatePassee()
		{
			if (DateDebut.Year < DateDeNaissance.Year)
			{
				MessageErrorDateDebut = "La date de début doit débuter au minimum à la date de naissance.";
			}
			else if (DateDebut.Year > DateTime.Now.AddYears(-1).Year)
			{
				MessageErrorDateDebut = "La date de début doit être inférieure à l'année en cours.";
			}

			if (DateFin.Year > DateTime.Now.AddYears(-1).Year)
			{
				MessageErrorDateFin = "La date de fin doit être inférieure à l'année en cours.";
			}
			else if (DateFin.Year < DateDeNaissance.Year)
			{
				MessageErrorDateFin = "La date de fin doit débuter au minimum à la date de naissance.";
			}
		}

		/// <summary>
		/// Writes one row per calendar year from DateDebut's year through DateFin's year, both
		/// included; AddYears keeps the month and day and only Year is compared. When TauxDirecteur
		/// is non-zero the income compounds after each year: Revenu 30000 at 0.02 gives 30000,
		/// 30600, then 31212.
		/// </summary>
		private void InsertAnneesCarrieresSaisies()
		{
			DateTime dtCurrent = DateDebut;
			// A double keeps the fractions of the compounded amounts from year to year, while
			// Revenu itself is an int.
			double revenu = Revenu;
			while (dtCurrent.Year <= DateFin.Year)
			{
				if (typeCarriere == ETypeCarriere.ESTIMEE)
				{
					RemplirAnneeCarriere(TableauCarriereVM.Carriere, dtCurrent, revenu);
				}
				else if (typeCarriere == ETypeCarriere.HYPOTHESEFUTURE)
				{
					RemplirAnneeCarriere(EtudeCourante.HypotheseEnCours.AnneeCarrieres, dtCurrent, revenu);
				}
				if (TauxDirecteur != 0)
				{
					revenu = revenu + TauxDirecteur * revenu;
				}

				dtCurrent = dtCurrent.AddYears(1);
			}
		}

		/// <summary>
		/// Removes at most one existing row, then adds a row for the year with 4 quarters under
		/// SelectedRegime and EstCadre, after DistribuerTrimestres has run on it.
		/// </summary>
		private void RemplirAnneeCarriere(ObservableCollection<AnneeCarriere> lesAnneesCarrieres, 
			DateTime currentDate, double revenu)
		{
			// The conversion changes only this call's copy of revenu, so the caller keeps
			// compounding from the unconverted amount.
			revenu = TableauCarriereHelper.ConvertirEnFrancInf2002(currentDate, revenu);
			// Because && binds tighter than ||, a row matches when it has this year and the
			// selected scheme, or when it has no Regime whatever its year; only the first match is
			// removed.
			if (lesAnneesCarrieres.Any(obj => (obj.Annee == currentDate.Year)
			&& (obj.IdRegime == SelectedRegime.Id) || obj.Regime == null))
			{
				var lAnnee = lesAnneesCarrieres.FirstOrDefault(obj => (obj.Annee == currentDate.Year)
				&& (obj.IdRegime == SelectedRegime.Id) || obj.Regime == null);
				lesAnneesCarrieres.Remove(lAnnee);
			}
			AnneeCarriere anneeCarriere = new AnneeCarriere
			{
				IdClient = EtudeCourante.IdClient,
				IdEtude = EtudeCourante.Id,
				Annee = currentDate.Year,
				RevenusAnnuel = revenu,
				Regime = SelectedRegime,
				IdRegime = SelectedRegime.Id,
				Trimestres = 4,
				TypeCarriere = typeCarriere,
				EstTrimestresSaisieManuelle = false,
				EstCadre = EstCadre
			};
			// DistribuerTrimestres gets a copy holding the existing rows plus the new one; the new
			// row joins the real collection only after the helper has run.
			TableauCarriereHelper.DistribuerTrimestres(
				new ObservableCollection<AnneeCarriere>(lesAnneesCarrieres) { anneeCarriere }, anneeCarriere, _dataWebApiService.ValeursValidationTrimestreCotise, EtudeCourante);

			lesAnneesCarrieres.Add(anneeCarriere);
		}

		#endregion // Constructors
	}

	#region RegimeParAcronymeComparer

	/// <summary>
	/// Two schemes are equal when their Acronyme strings match, and the hash uses the same field,
	/// so Except treats all schemes that share an acronym as one.
	/// </summary>
	public class RegimeParAcronymeComparer : IEqualityComparer<Regime>
	{
		public bool Equals(Regime x, Regime y)
		{
			return x.Acronyme == y.Acronyme;
		}

		public int GetHashCode(Regime obj)
		{
			return obj.Acronyme.GetHashCode();
		}
	}
	#endregion // RegimeParAcronymeComparer

}
