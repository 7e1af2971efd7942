/*
 * Drives the home page of the advisers' desktop tool. On each OnNavigateTo it reloads the news and
 * featured item from XML files and rebuilds the client and study collections from the data
 * service's client cache. It then fills the recent-studies and recent-reports tabs, resets the
 * shared navigation chrome, and disables every module tile before re-enabling those that match the
 * user's licence codes. Finally it applies the yearly report quotas: AppliquerLimite sets each
 * limited module's LimiteAtteinte flag, and GererLimitationEdition uses it to toggle the matching
 * document-generation command and the tooltips bound here. Item clicks reopen a study or open a
 * report file, and the commands start external tools or show modal dialogs. Each dialog is wrapped
 * in a ChangeWindowOpacity and ResetWindowOpacity pair on the shared main window view model.
 */
using TortaTix.Wpf.Views.Windows;
using System;
using TortaTix.Wpf.Extensions;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;
using DevExpress.Mvvm.Native;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Properties;
using Settings = TortaTix.Wpf.Properties.Settings;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.Pages;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Controls.Base;
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using Welvovo.Model.Agenda;
using Welvovo.Model.CustomListView;
using Welvovo.Model.Entity;
using Welvovo.Model.Focus;
using Welvovo.Model.STATUTREM;
using GalaSoft.MvvmLight;
using Microsoft.ApplicationInsights.DataContracts;
using CommunityToolkit.Mvvm.Input;
using MvvmDialogs;

namespace TortaTix.Wpf.ViewModels;

public class AccueilViewModel : NavigationViewModel
{
	/// <summary>
	/// Used for every message box and modal window, always with this view model as the owner.
	/// </summary>
	private readonly IDialogService _dialogService;

	/// <summary>
	/// Source of ListeClientsWithEtudes, a cache of clients keyed by client id that carries their
	/// studies and documents. Every list on this page is derived from that cache.
	/// </summary>
	private readonly IDataService _dataService;

	private readonly IAuthentificationService _authentificationService;

	/// <summary>
	/// The setters raise literal strings equal to these constants rather than the constants
	/// themselves, so renaming a property means updating both places.
	/// </summary>
	public const string ListInfosPropertyName = "ListInfos";

	private ObservableCollection<InfosCollectionInfo> _listInfos;

	public const string FocusPropertyName = "Focus";

	private Welvovo.Model.Focus.Focus _focus;

	public const string VisibilityRecDateFocusPropertyName = "VisibilityRecDateFocus";

	private Visibility _visibilityRecDateFocus;

	public const string ListeEtudesPropertyName = "ListeEtudes";

	/// <summary>
	/// Starts as an empty collection so bindings have something to read before the first navigation
	/// fills it.
	/// </summary>
	private ObservableCollection<Etude> _listeEtude = new ObservableCollection<Etude>();
	public const string ListeClientsPropertyName = "ListeClients";

	private ObservableCollection<Client> _listeClient;

	public const string ListOfListPropertyName = "ListOfList";

	private List<ListeAOngletItem> _listOfList;

	public const string IconeMissionPropertyName = "IconeMission";

	public const string VisibilityIconeEtudePropertyName = "VisibilityIconeEtude";

	public const string VisibilityIconeMissionPropertyName = "VisibilityIconeMission";

	private Visibility _visibilityIconeMission;

	public const string VisibilityIconeRISPropertyName = "VisibilityIconeRIS";

	/// <summary>
	/// Backing field for VisibilityIconeRIS. Like the other icon visibilities, it is overwritten
	/// row by row while the study tab is built.
	/// </summary>
	private Visibility _visibililtyIconeRis;

	public const string IconeMiddleFontFamilyPropertyName = "IconeMiddleFontFamily";

	private System.Drawing.FontFamily _iconeMiddleFontFamily;

	public const string ToolTipCreationRapportPropertyName = "ToolTipCreationRapport";

	private string _toolTipCreationRapport;

	public const string ToolTipCreationRapportVisibilityPropertyName = "ToolTipCreationRapportVisibility";

	private bool _toolTipCreationRapportVisibility;

	public const string ToolTipCreationRapportAPPropertyName = "ToolTipCreationRapportAP";

	private string _toolTipCreationRapportAP;

	public const string ToolTipCreationRapportAPVisibilityPropertyName = "ToolTipCreationRapportAPVisibility";

	private bool _toolTipCreationRapportAPVisibility;

	public const string IsEnabledKitReunionPropertyName = "IsEnabledKitReunion";

	private bool _IsEnabledKitReunion;

	public const string IsEnabledArgusCoPropertyName = "IsEnabledArgusCo";

	private bool _isEnabledArgusCo;

	public const string IsEnabledChiffreClefPropertyName = "IsEnabledChiffreClef";

	private bool _isEnabledChiffreClef;

	public const string IsMissionsHighlightedPropertyName = "IsMissionsHighlighted";

	private bool _isMissionsHighlighted;

	public const string IsEnabledStrategieRetraiteTilePropertyName = "IsEnabledStrategieRetraiteTile";

	private bool _isEnabledStrategieRetraiteTile;

	public const string IsEnabledStrategieDeRemunerationTilePropertyName = "IsEnabledStrategieDeRemunerationTile";

	private bool _isEnabledStrategieDeRemunerationTile;

	public const string IsEnabledAuditPrevoyanceTilePropertyName = "IsEnabledAuditPrevoyanceTile";

	private bool _isEnabledAuditPrevoyanceTile;

	public const string IsEnabledSRemTilePropertyName = "IsEnabledSRemTile";

	private bool _isEnabledSRemTile;

	public const string IsEnabledStatutSocialDirigeantTilePropertyName = "IsEnabledStatutSocialDirigeantTile";

	private bool _isEnabledStatutSocialDirigeantTile;

	private string _iconeMission = string.Empty;

	/// <summary>
	/// Hidden, unlike Collapsed, keeps the icon's layout space reserved, so the rows stay aligned
	/// whether or not the icon shows.
	/// </summary>
	private Visibility _visibilityIconeEtude = Visibility.Hidden;

	public const string IsEnabledStatutDuConjointTilePropertyName = "IsEnabledStatutDuConjointTile";

	/// <summary>
	/// The only tile flag that starts as true. DesactivationAllTiles clears it on every
	/// OnNavigateTo, and none of the SetIsEnabled methods here sets it again.
	/// </summary>
	private bool _isEnabledStatutDuConjointTile = true;

	public const string IsEnabledBonusDuDirigeantTilePropertyName = "IsEnabledBonusDuDirigeantTile";

	private bool _isEnabledBonusDuDirigeantTile;

	public const string IsEnabledGpsTilePropertyName = "IsEnabledGpsTile";

	private bool _isEnabledGpsTile;

	public const string IsEnabledERETilePropertyName = "IsEnabledERETile";

	private bool _isEnabledERETile;

	public const string IsEnabledTuileOptimiseursPropertyName = "IsEnabledTuileOptimiseurs";

	private bool _isEnabledTuileOptimiseurs;

	/// <summary>
	/// Command backing fields stay null until their property is first read; from then on the same
	/// instance is returned.
	/// </summary>
	private RelayCommand<ListViewItem> _clickItemCommand;

	private RelayCommand<InfosCollectionInfo> _clickSelectedItemInfoCommand;

	private RelayCommand<EMission> _lancementDordabexnCommand;

	private RelayCommand<EMission> _listClientsCommand;

	private RelayCommand _lancementClubExpertCommand;

	private RelayCommand _lancementGpsCommand;

	private RelayCommand _lancementChiffreClefCommand;

	private RelayCommand _choixArgusCommand;

	private RelayCommand _choixKitsAnimationCommand;

	private RelayCommand _lancementPrevissimaCommand;

	private RelayCommand _choixLancementOptimiseursCommand;

	private RelayCommand _clickSuggestionsCommand;

	/// <summary>
	/// The NavigationService singleton, captured in the constructor. OnNavigateTo and
	/// OnNavigateFrom toggle its shared title-bar and side-panel properties.
	/// </summary>
	public NavigationService Service { get; }

	/// <summary>
	/// Set by GetParametresV2. When it is true, ExecuteLancementDordabexnCommand starts the external
	/// executable under a DPI-unaware compatibility layer.
	/// </summary>
	private bool DordabexDpiUnAware { get; set; }

	/// <summary>
	/// Holds at most five news entries. GetInfos replaces the whole collection instead of editing
	/// it.
	/// </summary>
	public ObservableCollection<InfosCollectionInfo> ListInfos
	{
		get
		{
			return _listInfos;
		}
		set
		{
			if (_listInfos != value)
			{
				_listInfos = value;
				RaisePropertyChanged("ListInfos");
			}
		}
	}

	/// <summary>
	/// Stays null until GetFocus deserializes the featured item successfully.
	/// </summary>
	public Welvovo.Model.Focus.Focus Focus
	{
		get
		{
			return _focus;
		}
		set
		{
			if (_focus != value)
			{
				_focus = value;
				RaisePropertyChanged("Focus");
			}
		}
	}

	/// <summary>
	/// Starts as Visible, the enum's default value. GetFocus only ever assigns Collapsed, and only
	/// when the featured item has no date.
	/// </summary>
	public Visibility VisibilityRecDateFocus
	{
		get
		{
			return _visibilityRecDateFocus;
		}
		set
		{
			if (_visibilityRecDateFocus != value)
			{
				_visibilityRecDateFocus = value;
				RaisePropertyChanged("VisibilityRecDateFocus");
			}
		}
	}

	/// <summary>
	/// Holds every study of every cached client, most recently modified first. The studies tab
	/// takes the first five.
	/// </summary>
	public ObservableCollection<Etude> ListeEtudes
	{
		get
		{
			return _listeEtude;
		}
		set
		{
			if (_listeEtude != value)
			{
				_listeEtude = value;
				RaisePropertyChanged("ListeEtudes");
			}
		}
	}

	/// <summary>
	/// Used to resolve the client name shown on each study and report row. A row whose client is
	/// not in this collection cannot be built.
	/// </summary>
	public ObservableCollection<Client> ListeClients
	{
		get
		{
			return _listeClient;
		}
		set
		{
			if (_listeClient != value)
			{
				_listeClient = value;
				RaisePropertyChanged("ListeClients");
			}
		}
	}

	/// <summary>
	/// A plain List does not raise collection change events, so the tabs refresh only when a new
	/// list instance is assigned, as RemplirTuileActivites does.
	/// </summary>
	public List<ListeAOngletItem> ListOfList
	{
		get
		{
			return _listOfList;
		}
		set
		{
			if (_listOfList != value)
			{
				_listOfList = value;
				RaisePropertyChanged("ListOfList");
			}
		}
	}

	public string IconeMission
	{
		get
		{
			return _iconeMission;
		}
		set
		{
			if (!(_iconeMission == value))
			{
				_iconeMission = value;
				RaisePropertyChanged("IconeMission");
			}
		}
	}

	/// <summary>
	/// Written once per study row by RemplirOnglet5DernieresEtudes, so after a rebuild it holds the
	/// value computed for the last row.
	/// </summary>
	public Visibility VisibilityIconeEtude
	{
		get
		{
			return _visibilityIconeEtude;
		}
		set
		{
			if (_visibilityIconeEtude != value)
			{
				_visibilityIconeEtude = value;
				RaisePropertyChanged("VisibilityIconeEtude");
			}
		}
	}

	public Visibility VisibilityIconeMission
	{
		get
		{
			return _visibilityIconeMission;
		}
		set
		{
			if (_visibilityIconeMission != value)
			{
				_visibilityIconeMission = value;
				RaisePropertyChanged("VisibilityIconeMission");
			}
		}
	}

	/// <summary>
	/// Written once per study row and copied into each ListViewItem at the time it is created.
	/// </summary>
	public Visibility VisibilityIconeRIS
	{
		get
		{
			return _visibililtyIconeRis;
		}
		set
		{
			if (_visibililtyIconeRis != value)
			{
				_visibililtyIconeRis = value;
				RaisePropertyChanged("VisibilityIconeRIS");
			}
		}
	}

	public System.Drawing.FontFamily IconeMiddleFontFamily
	{
		get
		{
			return _iconeMiddleFontFamily;
		}
		set
		{
			if (_iconeMiddleFontFamily != value)
			{
				_iconeMiddleFontFamily = value;
				RaisePropertyChanged("IconeMiddleFontFamily");
			}
		}
	}

	/// <summary>
	/// The tooltip for the retirement-strategy module. The AP pair below serves the
	/// protection-audit module. Both are filled by the quota methods.
	/// </summary>
	public string ToolTipCreationRapport
	{
		get
		{
			return _toolTipCreationRapport;
		}
		set
		{
			if (!(_toolTipCreationRapport == value))
			{
				_toolTipCreationRapport = value;
				RaisePropertyChanged("ToolTipCreationRapport");
			}
		}
	}

	public bool ToolTipCreationRapportVisibility
	{
		get
		{
			return _toolTipCreationRapportVisibility;
		}
		set
		{
			if (_toolTipCreationRapportVisibility != value)
			{
				_toolTipCreationRapportVisibility = value;
				RaisePropertyChanged("ToolTipCreationRapportVisibility");
			}
		}
	}

	public string ToolTipCreationRapportAP
	{
		get
		{
			return _toolTipCreationRapportAP;
		}
		set
		{
			if (!(_toolTipCreationRapportAP == value))
			{
				_toolTipCreationRapportAP = value;
				RaisePropertyChanged("ToolTipCreationRapportAP");
			}
		}
	}

	public bool ToolTipCreationRapportAPVisibility
	{
		get
		{
			return _toolTipCreationRapportAPVisibility;
		}
		set
		{
			if (_toolTipCreationRapportAPVisibility != value)
			{
				_toolTipCreationRapportAPVisibility = value;
				RaisePropertyChanged("ToolTipCreationRapportAPVisibility");
			}
		}
	}

	public bool IsEnabledKitReunion
	{
		get
		{
			return _IsEnabledKitReunion;
		}
		set
		{
			if (_IsEnabledKitReunion != value)
			{
				_IsEnabledKitReunion = value;
				RaisePropertyChanged("IsEnabledKitReunion");
			}
		}
	}

	public bool IsEnabledArgusCo
	{
		get
		{
			return _isEnabledArgusCo;
		}
		set
		{
			if (_isEnabledArgusCo != value)
			{
				_isEnabledArgusCo = value;
				RaisePropertyChanged("IsEnabledArgusCo");
			}
		}
	}

	public bool IsEnabledChiffreClef
	{
		get
		{
			return _isEnabledChiffreClef;
		}
		set
		{
			if (_isEnabledChiffreClef != value)
			{
				_isEnabledChiffreClef = value;
				RaisePropertyChanged("IsEnabledChiffreClef");
			}
		}
	}

	/// <summary>
	/// The setter is private, so the value is only ever derived through
	/// UpdateIsMissionsHighlighted.
	/// </summary>
	public bool IsMissionsHighlighted
	{
		get
		{
			return _isMissionsHighlighted;
		}
		private set
		{
			if (_isMissionsHighlighted != value)
			{
				_isMissionsHighlighted = value;
				RaisePropertyChanged("IsMissionsHighlighted");
			}
		}
	}

	/// <summary>
	/// True as soon as any one of the three tiles is enabled. For example, a user licensed only for
	/// code 8 enables the protection-audit tile, and this becomes true.
	/// </summary>
	private void UpdateIsMissionsHighlighted()
	{
		IsMissionsHighlighted = IsEnabledStrategieRetraiteTile || IsEnabledAuditPrevoyanceTile || IsEnabledBonusDuDirigeantTile;
	}

	/// <summary>
	/// The highlight is recomputed after this property's own change notification, so the highlight
	/// always follows the latest tile state.
	/// </summary>
	public bool IsEnabledStrategieRetraiteTile
	{
		get
		{
			return _isEnabledStrategieRetraiteTile;
		}
		set
		{
			if (_isEnabledStrategieRetraiteTile != value)
			{
				_isEnabledStrategieRetraiteTile = value;
				RaisePropertyChanged("IsEnabledStrategieRetraiteTile");
				UpdateIsMissionsHighlighted();
			}
		}
	}

	public bool IsEnabledStrategieDeRemunerationTile
	{
		get
		{
			return _isEnabledStrategieDeRemunerationTile;
		}
		set
		{
			if (_isEnabledStrategieDeRemunerationTile != value)
			{
				_isEnabledStrategieDeRemunerationTile = value;
				RaisePropertyChanged("IsEnabledStrategieDeRemunerationTile");
				UpdateIsMissionsHighlighted();
			}
		}
	}

	public bool IsEnabledAuditPrevoyanceTile
	{
		get
		{
			return _isEnabledAuditPrevoyanceTile;
		}
		set
		{
			if (_isEnabledAuditPrevoyanceTile != value)
			{
				_isEnabledAuditPrevoyanceTile = value;
				RaisePropertyChanged("IsEnabledAuditPrevoyanceTile");
				UpdateIsMissionsHighlighted();
			}
		}
	}

	public bool IsEnabledSRemTile
	{
		get
		{
			return _isEnabledSRemTile;
		}
		set
		{
			if (_isEnabledSRemTile != value)
			{
				_isEnabledSRemTile = value;
				RaisePropertyChanged("IsEnabledSRemTile");
				UpdateIsMissionsHighlighted();
			}
		}
	}

	public bool IsEnabledStatutSocialDirigeantTile
	{
		get
		{
			return _isEnabledStatutSocialDirigeantTile;
		}
		set
		{
			if (_isEnabledStatutSocialDirigeantTile != value)
			{
				_isEnabledStatutSocialDirigeantTile = value;
				RaisePropertyChanged("IsEnabledStatutSocialDirigeantTile");
				UpdateIsMissionsHighlighted();
			}
		}
	}

	public bool IsEnabledStatutDuConjointTile
	{
		get
		{
			return _isEnabledStatutDuConjointTile;
		}
		set
		{
			if (_isEnabledStatutDuConjointTile != value)
			{
				_isEnabledStatutDuConjointTile = value;
				RaisePropertyChanged("IsEnabledStatutDuConjointTile");
			}
		}
	}

	public bool IsEnabledBonusDuDirigeantTile
	{
		get
		{
			return _isEnabledBonusDuDirigeantTile;
		}
		set
		{
			if (_isEnabledBonusDuDirigeantTile != value)
			{
				_isEnabledBonusDuDirigeantTile = value;
				RaisePropertyChanged("IsEnabledBonusDuDirigeantTile");
				UpdateIsMissionsHighlighted();
			}
		}
	}

	public bool IsEnabledGpsTile
	{
		get
		{
			return _isEnabledGpsTile;
		}
		set
		{
			if (_isEnabledGpsTile != value)
			{
				_isEnabledGpsTile = value;
				RaisePropertyChanged("IsEnabledGpsTile");
			}
		}
	}

	public bool IsEnabledERETile
	{
		get
		{
			return _isEnabledERETile;
		}
		set
		{
			if (_isEnabledERETile != value)
			{
				_isEnabledERETile = value;
				RaisePropertyChanged("IsEnabledERETile");
			}
		}
	}

	public bool IsEnabledTuileOptimiseurs
	{
		get
		{
			return _isEnabledTuileOptimiseurs;
		}
		set
		{
			if (_isEnabledTuileOptimiseurs != value)
			{
				_isEnabledTuileOptimiseurs = value;
				RaisePropertyChanged("IsEnabledTuileOptimiseurs");
			}
		}
	}

	/// <summary>
	/// ListView rows bind to this command. It passes the clicked row, whose TypeObject and IdObject
	/// decide what opens.
	/// </summary>
	public RelayCommand<ListViewItem> ClickItemCommand
	{
		get
		{
			return _clickItemCommand ?? (_clickItemCommand = new RelayCommand<ListViewItem>(ExecuteClickItemCommand));
		}
	}

	public RelayCommand<InfosCollectionInfo> ClickSelectedItemInfoCommand
	{
		get
		{
			// With the .NET Framework default of UseShellExecute = true, the link opens in its
			// registered handler, such as the default browser. An entry with a null link does
			// nothing.
			return _clickSelectedItemInfoCommand ?? (_clickSelectedItemInfoCommand = new RelayCommand<InfosCollectionInfo>(delegate (InfosCollectionInfo info)
			{
				string link = info.Link;
				if (link != null)
				{
					Process.Start(new ProcessStartInfo(link));
				}
			}));
		}
	}

	/// <summary>
	/// Only stores the services. No data is loaded until OnNavigateTo runs.
	/// </summary>
	public AccueilViewModel(IDialogService dialogService, IDataService dataService, IAuthentificationService authentificationService)
	{
		Service = NavigationService.Instance;
		_dialogService = dialogService;
		_dataService = dataService;
		_authentificationService = authentificationService;
		_dataService = dataService;
	}

	/// <summary>
	/// Reads the DordabexDpiUnAware configuration entry. A missing key yields a default pair with a
	/// null Value, and TryParse fails on it, so the flag becomes false. "True" in any letter case
	/// gives true, while a value like "yes" gives false. An exception is logged and leaves the flag
	/// unchanged.
	/// </summary>
	private void GetParametresV2()
	{
		try
		{
			KeyValuePair<string, string> parametre = ConfigHelper.GetParametresV2().ToList().FirstOrDefault((KeyValuePair<string, string> p) => p.Key == "DordabexDpiUnAware");
			if (bool.TryParse(parametre.Value, out bool dordabexDpiUnAware))
			{
				DordabexDpiUnAware = dordabexDpiUnAware;
			}
			else
			{
				DordabexDpiUnAware = false;
			}
		}
		catch (Exception ex)
		{
			LogHelper.MessageError(ex);
			App.InsightHelper.TrackNonFatalExceptions(ex);
		}
	}

	/// <summary>
	/// async void, because it is a command handler. It dims the window, opens the item by its type,
	/// then clears IsBusy and restores opacity for every type. A null item returns before anything
	/// is dimmed.
	/// </summary>
	private async void ExecuteClickItemCommand(ListViewItem listViewItem)
	{
		if (listViewItem == null)
		{
			return;
		}
		MainViewModel mainWindowViewModel = ViewModelLocator.MainWindowVM;
		mainWindowViewModel.ChangeWindowOpacity();
		switch (listViewItem.TypeObject)
		{
			case EtypeObject.Rapport:
				// GoToRapport finishes synchronously, so this await completes immediately, still
				// on the UI thread.
				mainWindowViewModel.IsBusy = true;
				await GoToRapport(listViewItem.IdObject);
				break;
			case EtypeObject.Etude:
				{
					// The spinner text is set through the dispatcher before the heavy lookup moves
					// to the thread pool.
					Application.Current.Dispatcher.Invoke(delegate
					{
						mainWindowViewModel.SpinnerText = "Ouverture de votre étude...";
					});
					mainWindowViewModel.IsBusy = true;
					// Task.Run with a Task-returning lambda unwraps the inner task. GoToEtude
					// therefore runs on a worker thread, which is why it sends every navigation
					// back through Dispatcher.Invoke.
					await Task.Run(() => GoToEtude(listViewItem.IdObject));
					break;
				}
			case EtypeObject.Client:
				mainWindowViewModel.IsBusy = true;
				GoToClient(listViewItem.IdObject);
				break;
		}
		mainWindowViewModel.IsBusy = false;
		mainWindowViewModel.ResetWindowOpacity();
	}

	/// <summary>
	/// Deserializes the news XML from the configured path and keeps the first five entries in file
	/// order; a file with fewer entries keeps them all. A missing file or malformed XML is logged
	/// and leaves ListInfos as it was.
	/// </summary>
	public void GetInfos()
	{
		try
		{
			InfosCollection infosCollection = null;
			XDocument xDocument = XDocument.Load(Settings.Default.DocActualitePath);
			XmlSerializer xmlSerializer = new XmlSerializer(typeof(InfosCollection));
			XmlReader reader = xDocument.CreateReader();
			infosCollection = (InfosCollection)xmlSerializer.Deserialize(reader);
			reader.Close();
			ListInfos = new ObservableCollection<InfosCollectionInfo>(infosCollection.Infos.Take(5));
		}
		catch (Exception argument)
		{
			LogHelper.MessageError(argument);
			App.InsightHelper.TrackNonFatalExceptions(argument);
		}
	}

	/// <summary>
	/// Works like GetInfos, for the featured item. Any failure is logged and leaves Focus
	/// unchanged.
	/// </summary>
	public void GetFocus()
	{
		try
		{
			Welvovo.Model.Focus.Focus focus = null;
			XDocument xDocument = XDocument.Load(Settings.Default.DocFocusPath);
			XmlSerializer xmlSerializer = new XmlSerializer(typeof(Welvovo.Model.Focus.Focus));
			XmlReader reader = xDocument.CreateReader();
			focus = (Welvovo.Model.Focus.Focus)xmlSerializer.Deserialize(reader);
			reader.Close();
			Focus = focus;
			if (string.IsNullOrEmpty(Focus.Date))
			{
				VisibilityRecDateFocus = Visibility.Collapsed;
			}
		}
		catch (Exception argument)
		{
			LogHelper.MessageError(argument);
			App.InsightHelper.TrackNonFatalExceptions(argument);
		}
	}

	public void GoToClient(double idObject)
	{
	}

	/// <summary>
	/// Looks up the study by id across all cached clients and opens the page that fits its mission;
	/// other missions navigate nowhere. The id must belong to a cached study. The returned task is
	/// always already completed with true.
	/// </summary>
	public Task GoToEtude(double idObject)
	{
		Etude etudeEnCours = _dataService.ListeClientsWithEtudes.SelectMany((KeyValuePair<int, Client> cl) => cl.Value.Etude).FirstOrDefault((Etude et) => et.Id == idObject);
		switch ((EMission)etudeEnCours.Mission.Value)
		{
			case EMission.SREM:
				{
					// The SREM report table is loaded onto the study before conversion, so the
					// converted EtudeSrem carries it to the StatutRem page.
					etudeEnCours.TableauRapports = _dataService.GetTableauRapportByIdEtude(etudeEnCours.Id);
					EtudeSrem etudeSREM = new EtudeSrem().ConvertiEtudeEnEtudeSREM(etudeEnCours);
					Application.Current.Dispatcher.Invoke(delegate
					{
						NavigationService.Instance.Navigate(typeof(StatutRem), etudeSREM, stack: true);
					});
					break;
				}
			case EMission.SR:
				// If every hypothesis has results, the results page opens. Otherwise BilanRetraite
				// opens on the first uncomputed hypothesis. For example, with three hypotheses of
				// which two are computed, BilanRetraite opens on the one without results.
				if (etudeEnCours.Hypothese != null && etudeEnCours.Hypothese.Count > 0)
				{
					if (etudeEnCours.Hypothese.All((Hypothese hyp) => hyp.ResultatHypothese.Any()))
					{
						// An ascending sort followed by LastOrDefault picks the hypothesis with
						// the latest DateDernierCalcul.
						etudeEnCours.HypotheseEnCours = etudeEnCours.Hypothese.OrderBy((Hypothese obj) => obj.DateDernierCalcul).LastOrDefault();
						// The results page reads the current client from NavigationService, so the
						// client is set before navigating. It is looked up by the study's IdClient
						// in the cache dictionary.
						NavigationService.Instance.ClientEnCours = _dataService.ListeClientsWithEtudes[etudeEnCours.IdClient];
						Application.Current.Dispatcher.Invoke(delegate
						{
							NavigationService.Instance.Navigate(typeof(ResultatEtude), etudeEnCours, stack: true);
						});
					}
					else
					{
						etudeEnCours.HypotheseEnCours = etudeEnCours.Hypothese.FirstOrDefault((Hypothese hyp) => hyp.ResultatHypothese.Count == 0);
						Application.Current.Dispatcher.Invoke(delegate
						{
							NavigationService.Instance.Navigate(typeof(BilanRetraite), etudeEnCours, stack: true);
						});
					}
				}
				else
				{
					// A retirement study with no hypotheses goes straight to BilanRetraite.
					Application.Current.Dispatcher.Invoke(delegate
					{
						NavigationService.Instance.Navigate(typeof(BilanRetraite), etudeEnCours, stack: true);
					});
				}
				break;
			case EMission.AP:
				Application.Current.Dispatcher.Invoke(delegate
				{
					NavigationService.Instance.Navigate(typeof(AuditPrevoyance), etudeEnCours, stack: true);
				});
				break;
		}
		return Task.FromResult(result: true);
	}

	/// <summary>
	/// Resolves the document by id (the cast to long drops any fraction) and opens its stored path
	/// with the shell's default application. The lookup sits outside the try, so its exceptions
	/// reach the caller. A start failure shows the path, is logged, and returns false.
	/// </summary>
	private Task GoToRapport(double idObject)
	{
		string nomDocument = _dataService.GetDocument((long)idObject).NomDocument;
		try
		{
			Process process = new Process
			{
				StartInfo = 
			{
				FileName = nomDocument,
				UseShellExecute = true
			}
			};
			process.Start();
			return Task.FromResult(result: true);
		}
		catch (Exception ex)
		{
			_dialogService.ShowMessageBox(this, "Aucun fichier n'a été trouvé à l'emplacement : " + nomDocument, string.Empty, MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
			LogHelper.MessageError(ex);
			return Task.FromResult(result: false);
		}
	}

	/// <summary>
	/// First pass: AppliquerLimite sets LimiteAtteinte for each module with a nonzero
	/// NombreRapportsMax. Second pass: for the modules that have a generation view model, it
	/// enables or disables report creation and sets the tooltip.
	/// </summary>
	public void GererLimitationEdition(List<Logiciel> logiciels)
	{
		// Keeps this year's documents that are linked to a study, excluding those whose name
		// contains one of the four excluded markers. The query is lazy and is re-run by each Count
		// below.
		IEnumerable<Document> lstDocuments = from d in _dataService.ListeClientsWithEtudes.Values.SelectMany((Client client) => client.Document).ToList()
			where d.DateCreation > new DateTime(DateTime.Now.Year, 1, 1) && !d.NomDocument.Contains("Doc_RIS") && !d.NomDocument.Contains("Doc_Releve-Agirc-Arrco") && !d.NomDocument.Contains("Releve-CARSAT") && !d.NomDocument.Contains("RapportZoomRis") && d.IdEtude.HasValue
			select d;
		int nbRapportsRestants = 0;
		// If no module is limited, nothing here changes, and the create commands and tooltips keep
		// their earlier values.
		if (logiciels.Any((Logiciel log) => log.NombreRapportsMax != 0))
		{
			logiciels.Where((Logiciel log) => log.NombreRapportsMax != 0).ForEach(delegate (Logiciel log)
			{
				// The threshold passed is the account-level NbreRapportMax from the authentication
				// service. The module's own NombreRapportsMax is used only for the remaining count
				// below.
				AppliquerLimite(log, _authentificationService.NbreRapportMax);
			});
			foreach (Logiciel log2 in logiciels.Where((Logiciel log) => log.NombreRapportsMax != 0))
			{
				// Only RetraiteSociale and PlatefomeExpert map to a generation view model; modules
				// with other missions are skipped.
				AbstractGenerationDocumentViewModel viewModelSelonMission = GetViewModelSelonMission(log2.MissionType);
				if (viewModelSelonMission != null)
				{
					if (log2.LimiteAtteinte)
					{
						GererLimiteAtteinte(log2, viewModelSelonMission);
					}
					else
					{
						viewModelSelonMission.CanExecuteCreerDocumentCommand = true;
						// Remaining equals the maximum minus this year's reports for the mission,
						// plus one. For example, a maximum of 10 with 4 reports gives 10 − 4 + 1 =
						// 7.
						nbRapportsRestants = log2.NombreRapportsMax - lstDocuments.Count((Document r) => (short)r.IdEtudeNavigation.Mission.Value == (int)log2.MissionType) + 1;
						GererAffichageSelonNbRapportsRestants(nbRapportsRestants, log2);
					}
				}
			}
		}
	}

	/// <summary>
	/// A positive remaining count shows the tooltip with that count. Zero or less hides the
	/// module's tooltip. Names other than the two modules are ignored.
	/// </summary>
	private void GererAffichageSelonNbRapportsRestants(int nbRapportsRestants, Logiciel log)
	{
		if (nbRapportsRestants > 0)
		{
			AfficherNbRapportsRestants(nbRapportsRestants, log);
			return;
		}
		string nom = log.Nom;
		if (nom == "Stratégie retraite")
		{
			ToolTipCreationRapportVisibility = false;
		}
		else
		{
			if (!(nom == "Audit prévoyance"))
			{
				return;
			}
			ToolTipCreationRapportAPVisibility = false;
		}
	}

	/// <summary>
	/// Picks the tooltip pair by module name and writes the remaining count into that text.
	/// </summary>
	private void AfficherNbRapportsRestants(int nbRapportsRestants, Logiciel log)
	{
		string nom = log.Nom;
		if (nom == "Stratégie retraite")
		{
			ToolTipCreationRapport = "Dans le cadre de votre contrat, le nombre d'étditions autorisées restantes pour l'année est de : " + nbRapportsRestants + ".";
			ToolTipCreationRapportVisibility = true;
		}
		else
		{
			if (!(nom == "Audit prévoyance"))
			{
				return;
			}
			ToolTipCreationRapportAP = "Dans le cadre de votre contrat, le nombre d'étditions autorisées restantes pour l'année est de : " + nbRapportsRestants + ".";
			ToolTipCreationRapportAPVisibility = true;
		}
	}

	/// <summary>
	/// The create command is disabled for any module that reaches this point, but only the two
	/// named modules get a tooltip.
	/// </summary>
	private void GererLimiteAtteinte(Logiciel log, AbstractGenerationDocumentViewModel viewModelGenerationDocument)
	{
		viewModelGenerationDocument.CanExecuteCreerDocumentCommand = false;
		string nom = log.Nom;
		if (nom == "Stratégie retraite")
		{
			ToolTipCreationRapport = "Vous avez atteint le nombre d'éditions autorisées annuellement pour votre contrat." + Environment.NewLine + "Vous n'êtes plus autorisé à éditer un nouveau rapport avec votre contrat actuel." + Environment.NewLine + "En cas de besoin, veuillez vous rapprocher de votre délégué commercial chez Welvovo.";
			ToolTipCreationRapportVisibility = true;
		}
		else
		{
			if (!(nom == "Audit prévoyance"))
			{
				return;
			}
			ToolTipCreationRapportAP = "Vous avez atteint le nombre d'éditions autorisées annuellement pour votre contrat." + Environment.NewLine + "Vous n'êtes plus autorisé à éditer un nouveau rapport avec votre contrat actuel." + Environment.NewLine + "En cas de besoin, veuillez vous rapprocher de votre délégué commercial chez Welvovo.";
			ToolTipCreationRapportAPVisibility = true;
		}
	}

	/// <summary>
	/// Only the two named modules are checked; any other module keeps its current LimiteAtteinte.
	/// </summary>
	public void AppliquerLimite(Logiciel logicielALimiter, int nbreLimiteDeRapports)
	{
		string nom = logicielALimiter.Nom;
		if (nom == "Stratégie retraite" || nom == "Audit prévoyance")
		{
			VerifDocumentOfLogiciel(logicielALimiter, nbreLimiteDeRapports);
		}
	}

	/// <summary>
	/// Reloads all documents and studies from the data service and links each document to its
	/// study. It counts this year's reports for the module's mission, excluding the same markers as
	/// GererLimitationEdition. For example, with a limit of 5, five reports leave LimiteAtteinte
	/// false and six set it true. With an empty document list the flag is left unchanged.
	/// </summary>
	private void VerifDocumentOfLogiciel(Logiciel logiciel, int nbreLimiteDeRapports)
	{
		List<Document> lstDocuments = _dataService.GetAllDocuments();
		List<Etude> listeEtudes = _dataService.GetEtudes(false).ToList();
		lstDocuments.ForEach(delegate (Document doc)
		{
			// GetValueOrDefault yields 0 for a document with no study. The HasValue check stops
			// such a document from matching a study whose Id is 0.
			doc.IdEtudeNavigation = listeEtudes.FirstOrDefault((Etude et) => et.Id == doc.IdEtude.GetValueOrDefault() && doc.IdEtude.HasValue);
		});
		if (lstDocuments.Any())
		{
			IEnumerable<Document> source = from d in lstDocuments
				where d.DateCreation > new DateTime(DateTime.Now.Year, 1, 1) && !d.NomDocument.Contains("Doc_RIS") && !d.NomDocument.Contains("Doc_Releve-Agirc-Arrco") && !d.NomDocument.Contains("Releve-CARSAT") && !d.NomDocument.Contains("RapportZoomRis") && d.IdEtudeNavigation != null && (short)d.IdEtudeNavigation.Mission.Value == (int)logiciel.MissionType
				select d;
			logiciel.LimiteAtteinte = source.Count() > nbreLimiteDeRapports;
		}
	}

	/// <summary>
	/// Each SetIsEnabled method only ever sets a flag to true for its licence codes. Clearing
	/// happens in DesactivationAllTiles, which OnNavigateTo runs before the licence loop.
	/// </summary>
	private void SetIsEnabledArgus(Logiciel logiciel)
	{
		if (logiciel.CodeLogiciel == 19)
		{
			IsEnabledArgusCo = true;
		}
	}

	private void SetIsEnabledKitReunion(Logiciel logiciel)
	{
		if (logiciel.CodeLogiciel == 17)
		{
			IsEnabledKitReunion = true;
		}
	}

	private void SetIsEnabledStrategieRetraite(Logiciel logiciel)
	{
		if (logiciel.CodeLogiciel == 1 || logiciel.CodeLogiciel == 21)
		{
			IsEnabledStrategieRetraiteTile = true;
		}
	}

	private void SetIsEnabledGPS(Logiciel logiciel)
	{
		if (logiciel.CodeLogiciel == 9)
		{
			IsEnabledGpsTile = true;
		}
	}

	private void SetIsEnabledSRem(Logiciel logiciel)
	{
		if (logiciel.CodeLogiciel == 26 || logiciel.CodeLogiciel == 4 || logiciel.CodeLogiciel == 3)
		{
			IsEnabledSRemTile = true;
		}
	}

	private void SetIsEnabledBonus(Logiciel logiciel)
	{
		if (logiciel.CodeLogiciel == 6)
		{
			IsEnabledBonusDuDirigeantTile = true;
		}
	}

	private void SetIsEnabledAuditPrevoyance(Logiciel logiciel)
	{
		if (logiciel.CodeLogiciel == 8)
		{
			IsEnabledAuditPrevoyanceTile = true;
		}
	}

	/// <summary>
	/// IsEnabledKitReunion and IsEnabledArgusCo are not part of this reset.
	/// </summary>
	private void DesactivationAllTiles()
	{
		IsEnabledAuditPrevoyanceTile = false;
		IsEnabledBonusDuDirigeantTile = false;
		IsEnabledERETile = false;
		IsEnabledGpsTile = false;
		IsEnabledStatutDuConjointTile = false;
		IsEnabledStatutSocialDirigeantTile = false;
		IsEnabledStrategieDeRemunerationTile = false;
		IsEnabledStrategieRetraiteTile = false;
		IsEnabledTuileOptimiseurs = false;
		IsEnabledSRemTile = false;
	}

	/// <summary>
	/// Maps a mission to the shared document-generation view model that owns its create command.
	/// Any other mission gets null, which callers skip.
	/// </summary>
	private AbstractGenerationDocumentViewModel GetViewModelSelonMission(EMission missionType)
	{
		return missionType switch
		{
			EMission.SR => ViewModelLocator.GenerationDocumentVM, 
			EMission.AP => ViewModelLocator.APGenerationDocumentVM, 
			_ => null, 
		};
	}

	/// <summary>
	/// Builds the argument line from a fixed first token, a mission code appended to a fixed
	/// prefix, the user's login, a fixed token and a mission keyword. For example, Bonus
	/// contributes "6" and "BONUS". An unmatched mission leaves the code and keyword empty.
	/// Telemetry is recorded whether or not the executable exists.
	/// </summary>
	public void ExecuteLancementDordabexnCommand(EMission mission)
	{
		try
		{
			Stopwatch stopwatch = Stopwatch.StartNew();
			string text = "5";
			string text2, text3;
			string login = NavigationService.Instance.GetUser().Login;
			string text4 = "mdp";
			text3 = string.Empty;
			switch (mission)
			{
				case EMission.SREM:
					text2 = "3";
					text3 = "OPTIMUM";
					break;
				case EMission.Bonus:
					text2 = "6";
					text3 = "BONUS";
					break;
				case EMission.AP:
					text2 = "8";
					text3 = "AUDIT_PREVOYANCE";
					break;
				default:
					text2 = string.Empty;
					break;
			}
			if (File.Exists(App.PathDordabex))
			{
				// Environment variables are applied to a child process only when UseShellExecute
				// is false, which is why the DPI-unaware branch builds the ProcessStartInfo
				// itself.
				if (!DordabexDpiUnAware)
				{
					Process.Start(App.PathDordabex, $"{text} Dordabex{text2} {login} {text4} {text3}");
				}
				else
				{
					Process process = new Process
					{
						StartInfo = new ProcessStartInfo
						{
							FileName = App.PathDordabex,
							Arguments = $"{text} Dordabex{text2} {login} {text4} {text3}",
							UseShellExecute = false
						}
					};
					// __COMPAT_LAYER is the Windows variable that applies compatibility settings
					// to the started process. Here it asks for the process to run DPI-unaware with
					// GDI scaling.
					process.StartInfo.EnvironmentVariables["__COMPAT_LAYER"] = "GDIDPISCALING DpiUnAware";
					process.Start();
				}
			}
			else
			{
				_dialogService.ShowMessageBox(this, "Cet outil est indisponible.", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK);
			}
			stopwatch.Stop();
			App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/LancementDordabexnCommand/Mission : " + mission), stopwatch.Elapsed.TotalSeconds);
		}
		catch (Exception ex)
		{
			LogHelper.MessageError(ex);
			App.InsightHelper.TrackNonFatalExceptions(ex);
		}
	}

	/// <summary>
	/// Opens the configured path through the shell. Any failure shows a generic path error, and
	/// telemetry is sent only when the start succeeds.
	/// </summary>
	public void ExecuteLancementClubExpert()
	{
		Stopwatch stopwatch = Stopwatch.StartNew();
		try
		{
			Process.Start(Settings.Default.PathPlateformeClubExpert);
			stopwatch.Stop();
			App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ExecuteLancementClubExpert"), stopwatch.Elapsed.TotalSeconds);
		}
		catch (Exception ex)
		{
			_dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK);
			LogHelper.MessageError(ex);
			App.InsightHelper.TrackNonFatalExceptions(ex);
		}
	}

	/// <summary>
	/// Combines the documents folder with a relative HTML page, which the shell opens in the
	/// default browser.
	/// </summary>
	public void ExecuteLancementGPS()
	{
		Stopwatch stopwatch = Stopwatch.StartNew();
		try
		{
			Process.Start(Path.Combine(App.PathDocsArgusEtKits, "GPS/index.html"));
			stopwatch.Stop();
			App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ExecuteLancementGPS"), stopwatch.Elapsed.TotalSeconds);
		}
		catch (Exception ex)
		{
			_dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK);
			LogHelper.MessageError(ex);
			App.InsightHelper.TrackNonFatalExceptions(ex);
		}
	}

	/// <summary>
	/// Follows the same pattern as the other launchers, using the configured ChiffreClef target.
	/// </summary>
	public void ExecuteLancementChiffreClef()
	{
		Stopwatch stopwatch = Stopwatch.StartNew();
		try
		{
			Process.Start(Settings.Default.ChiffreClef);
			stopwatch.Stop();
			App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ExecuteLancementChiffreClef"), stopwatch.Elapsed.TotalSeconds);
		}
		catch (Exception ex)
		{
			_dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK);
			LogHelper.MessageError(ex);
			App.InsightHelper.TrackNonFatalExceptions(ex);
		}
	}

	/// <summary>
	/// Reuses the shared ModalViewModel by swapping its title and content. The timing covers only
	/// this setup, because ShowDialog blocks until the dialog closes, after which opacity is
	/// restored.
	/// </summary>
	public void ExecuteChoixArgusCommand()
	{
		Stopwatch stopwatch = Stopwatch.StartNew();
		ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
		PopUpChoixArgusCommerciauxViewModel argusVM = ViewModelLocator.PopUpChoixArgusCommerciauxVM;
		ModalViewModel modalVM = ViewModelLocator.ModalVM;
		modalVM.Title = "Argumentaires commerciaux";
		modalVM.ViewModelControl = argusVM;
		modalVM.NeedMousePosition = true;
		stopwatch.Stop();
		App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ChoixArgusCommand"), stopwatch.Elapsed.TotalSeconds);
		_dialogService.ShowDialog<ModalWindow>(this, modalVM);
		ViewModelLocator.MainWindowVM.ResetWindowOpacity();
	}

	/// <summary>
	/// Same modal pattern as the argus dialog, with the animation-kit chooser as content.
	/// </summary>
	public void ExecuteChoixKitsAnimationCommand()
	{
		Stopwatch stopwatch = Stopwatch.StartNew();
		ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
		PopUpChoixKitsAnimationViewModel kitVM = ViewModelLocator.PopUpChoixKitsAnimationVM;
		ModalViewModel modalVM = ViewModelLocator.ModalVM;
		modalVM.Title = "Kits d'animation";
		modalVM.ViewModelControl = kitVM;
		modalVM.NeedMousePosition = true;
		stopwatch.Stop();
		App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ChoixKitsAnimationCommand"), stopwatch.Elapsed.TotalSeconds);
		_dialogService.ShowDialog<ModalWindow>(this, modalVM);
		ViewModelLocator.MainWindowVM.ResetWindowOpacity();
	}

	/// <summary>
	/// Opens the configured target through the shell, timing only the start call.
	/// </summary>
	public void ExecuteLancementPrevissima()
	{
		try
		{
			Stopwatch stopwatch = Stopwatch.StartNew();
			Process.Start(Settings.Default.Previssima);
			stopwatch.Stop();
			App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ExecuteLancementPrevissima"), stopwatch.Elapsed.TotalSeconds);
		}
		catch (Exception ex)
		{
			_dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK);
			LogHelper.MessageError(ex);
			App.InsightHelper.TrackNonFatalExceptions(ex);
		}
	}

	/// <summary>
	/// Same modal pattern, with the optimiser chooser as content.
	/// </summary>
	public void ExecuteChoixLancementOptimiseursCommand()
	{
		Stopwatch stopwatch = Stopwatch.StartNew();
		ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
		ChoixOptimiseursViewModel vM = ViewModelLocator.ChoixOptimiseurVM;
		ModalViewModel modalVM = ViewModelLocator.ModalVM;
		modalVM.Title = "Choix de l'Optimiseur";
		modalVM.ViewModelControl = vM;
		modalVM.NeedMousePosition = true;
		stopwatch.Stop();
		App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ChoixLancementOptimiseursCommand"), stopwatch.Elapsed.TotalSeconds);
		_dialogService.ShowDialog<ModalWindow>(this, modalVM);
		ViewModelLocator.MainWindowVM.ResetWindowOpacity();
	}

	/// <summary>
	/// MissionCourante is set first so the client picker knows which mission the new study is for.
	/// The quota warning is shown only for the two limited missions, and the picker opens even
	/// after the warning.
	/// </summary>
	public void ExecuteListClientsCommand(EMission mission)
	{
		Stopwatch stopwatch = Stopwatch.StartNew();
		NavigationService.Instance.MissionCourante = mission;
		User user = NavigationService.Instance.GetUser();
		switch (mission)
		{
			case EMission.SR:
				VerifyLogicielLimitation(user, "Stratégie retraite");
				break;
			case EMission.AP:
				VerifyLogicielLimitation(user, "Audit prévoyance");
				break;
			case EMission.Bonus:
			case EMission.Certification:
			case EMission.SREM:
				break;
		}
		ModalViewModel modalVM = ViewModelLocator.ModalVM;
		PopupViewModel popupVM = ViewModelLocator.PopupVM;
		popupVM.InitPopupClientViewModel();
		modalVM.ViewModelControl = popupVM;
		modalVM.Title = "Pour quel client voulez-vous réaliser une étude ?";
		ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
		stopwatch.Stop();
		App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ExecuteListClientsCommand"), stopwatch.Elapsed.TotalSeconds);
		_dialogService.ShowDialog<ModalWindow>(this, modalVM);
		ViewModelLocator.MainWindowVM.ResetWindowOpacity();
	}

	/// <summary>
	/// The mission is supplied as the command parameter from the view.
	/// </summary>
	public RelayCommand<EMission> LancementDordabexnCommand
	{
		get
		{
			return _lancementDordabexnCommand ?? (_lancementDordabexnCommand = new RelayCommand<EMission>(ExecuteLancementDordabexnCommand));
		}
	}

	public RelayCommand<EMission> ListClientsCommand
	{
		get
		{
			return _listClientsCommand ?? (_listClientsCommand = new RelayCommand<EMission>(ExecuteListClientsCommand));
		}
	}

	public RelayCommand LancementClubExpertCommand
	{
		get
		{
			return _lancementClubExpertCommand ?? (_lancementClubExpertCommand = new RelayCommand(ExecuteLancementClubExpert));
		}
	}

	public RelayCommand LancementGPSCommand
	{
		get
		{
			return _lancementGpsCommand ?? (_lancementGpsCommand = new RelayCommand(ExecuteLancementGPS));
		}
	}

	public RelayCommand LancementChiffreClefCommand
	{
		get
		{
			return _lancementChiffreClefCommand ?? (_lancementChiffreClefCommand = new RelayCommand(ExecuteLancementChiffreClef));
		}
	}

	public RelayCommand ChoixArgusCommand
	{
		get
		{
			return _choixArgusCommand ?? (_choixArgusCommand = new RelayCommand(delegate
			{
				ExecuteChoixArgusCommand();
			}));
		}
	}

	public RelayCommand ChoixKitsAnimationCommand
	{
		get
		{
			return _choixKitsAnimationCommand ?? (_choixKitsAnimationCommand = new RelayCommand(delegate
			{
				ExecuteChoixKitsAnimationCommand();
			}));
		}
	}

	public RelayCommand LancementPrevissimaCommand
	{
		get
		{
			return _lancementPrevissimaCommand ?? (_lancementPrevissimaCommand = new RelayCommand(ExecuteLancementPrevissima));
		}
	}

	public RelayCommand ChoixLancementOptimiseursCommand
	{
		get
		{
			return _choixLancementOptimiseursCommand ?? (_choixLancementOptimiseursCommand = new RelayCommand(delegate
			{
				ExecuteChoixLancementOptimiseursCommand();
			}));
		}
	}

	public RelayCommand ClickSuggestionsCommand
	{
		get
		{
			return _clickSuggestionsCommand ?? (_clickSuggestionsCommand = new RelayCommand(delegate
			{
				ExecuteClickSuggestionsCommand();
			}));
		}
	}

	/// <summary>
	/// Wraps the suggestions popup in telemetry. The popup does the rest of the work.
	/// </summary>
	private void ExecuteClickSuggestionsCommand()
	{
		Stopwatch stopwatch = Stopwatch.StartNew();
		ShowPopUpSuggestions();
		stopwatch.Stop();
		App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ClickSuggestionsCommand"), stopwatch.Elapsed.TotalSeconds);
	}

	/// <summary>
	/// Show is non-modal and returns at once, so no opacity reset follows in this method.
	/// </summary>
	private void ShowPopUpSuggestions()
	{
		ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
		Stopwatch stopwatch = Stopwatch.StartNew();
		PopUpSuggestions popUpSuggestions = new PopUpSuggestions();
		ViewModelLocator.PopUpSuggestionsVM.Init(popUpSuggestions);
		popUpSuggestions.Show();
		stopwatch.Stop();
		App.InsightHelper.TrackEvent(new EventTelemetry("AccueilViewModel/ShowPopUpSuggestions"), stopwatch.Elapsed.TotalSeconds);
	}

	/// <summary>
	/// Matches the module by name. A user without that module gets no message, because the
	/// null-conditional lookup compares null with true.
	/// </summary>
	private void VerifyLogicielLimitation(User user, string logiciel)
	{
		ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
		if (user.Logiciel.FirstOrDefault((Logiciel log) => log.Nom == logiciel)?.LimiteAtteinte == true)
		{
			_dialogService.ShowMessageBox(this, "L'offre à laquelle vous avez souscrit vous autorise un nombre limité de rapports. Afin de pouvoir éditer de nouveaux rapports, veuillez contacter Welvovo.", "VNext Welvovo - Compte limité", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
		}
		ViewModelLocator.MainWindowVM.ResetWindowOpacity();
	}

	/// <summary>
	/// Order matters here. ListeClients and ListeEtudes must be filled before RemplirTuileActivites
	/// reads them. Tiles are reset before the licence loop enables them. Quotas come last, because
	/// they read the user's module list.
	/// </summary>
	public override void OnNavigateTo(NavigationEventArgs argument)
	{
		// Leaving a mission context: a new study starts only after ExecuteListClientsCommand sets
		// a mission.
		NavigationService.Instance.MissionCourante = EMission.Indetermine;
		GetInfos();
		GetFocus();
		ListeClients = new ObservableCollection<Client>(_dataService.ListeClientsWithEtudes.Values);
		ListeEtudes = new ObservableCollection<Etude>(from et in _dataService.ListeClientsWithEtudes.Values.SelectMany((Client cl) => cl.Etude)
			orderby et.DateModification descending
			select et);
		RemplirTuileActivites();
		// The home tiles are filled from the same cache.
		ViewModelLocator.TuileDernieresEtudesVM.Init();
		ViewModelLocator.TuileBientotRetraiteVM.Init();
		ViewModelLocator.TuileBientotRisEigVM.Init();
		ViewModelLocator.TuileDocumentsVM.Init();
		GetParametresV2();
		ConnexionHelper.VerifyConnexionAndPopup();
		Service.VisibilityIconSRem = Visibility.Collapsed;
		NavigationService.Instance.TuileFicheClientVisibility = Visibility.Collapsed;
		NavigationService.Instance.TitreMarginLeft = new Thickness(0.0, 30.0, 0.0, 0.0);
		Service.VisibilityBienvenue = Visibility.Visible;
		Service.Title = "Espace Welvovo";
		Service.VersionZoomVisibility = Visibility.Collapsed;
		Service.BandeauDroitVisibility = Visibility.Visible;
		Service.ButtonNewClientVisibility = Visibility.Visible;
		Service.ButtonRecupClientVisibility = Visibility.Collapsed;
		Service.TextBoxSearchVisibility = Visibility.Visible;
		Service.ResetTitleForeground();
		Service.UpdateTitleForeground((SolidColorBrush)Application.Current.Resources["textPrimary"]);
		DesactivationAllTiles();
		User user = NavigationService.Instance.GetUser();
		// A null module list is replaced with an empty one, so the loop and the quota pass still
		// run and leave every tile disabled.
		if (user.Logiciel == null)
		{
			user.Logiciel = new List<Logiciel>();
		}
		List<Logiciel> list = user.Logiciel.ToList();
		foreach (Logiciel item in list)
		{
			SetIsEnabledAuditPrevoyance(item);
			SetIsEnabledBonus(item);
			SetIsEnabledGPS(item);
			SetIsEnabledStrategieRetraite(item);
			SetIsEnabledKitReunion(item);
			SetIsEnabledArgus(item);
			SetIsEnabledSRem(item);
		}
		GererLimitationEdition(list);
		base.OnNavigateTo(argument);
		if (App.InsightHelper != null)
		{
			App.InsightHelper.TrackPageView(new PageViewTelemetry("Accueil"));
		}
	}

	/// <summary>
	/// Takes all cached documents except three technical types and those not linked to a study,
	/// sorted newest first. The five newest become report rows, and the five most recently modified
	/// studies become study rows.
	/// </summary>
	private void RemplirTuileActivites()
	{
		// The ordered sequence is lazy. The study tab searches it again for career-zoom reports,
		// and each search re-enumerates the cache.
		IOrderedEnumerable<Document> lstDocumentsOrderedByDate = new ObservableCollection<Document>((from doc in _dataService.ListeClientsWithEtudes.Values.SelectMany((Client cl) => cl.Document)
			where doc.TypesDeDocument != ETypesDeDocument.Sierra && doc.TypesDeDocument != ETypesDeDocument.Ris && doc.TypesDeDocument != ETypesDeDocument.Idr && doc.IdEtude.HasValue
			select doc).ToList()).OrderByDescending((Document doc) => doc.DateCreation);
		IEnumerable<Document> list5DerniersRapport = lstDocumentsOrderedByDate.Take(5);
		ObservableCollection<ListViewItem> listOfEtude = new ObservableCollection<ListViewItem>();
		IEnumerable<Etude> listCinqDernieresEtudes = ListeEtudes.Take(5);
		RemplirOnglet5DernieresEtudes(lstDocumentsOrderedByDate, listOfEtude, listCinqDernieresEtudes);
		ObservableCollection<ListViewItem> listOfRapport = new ObservableCollection<ListViewItem>();
		RemplirOnglet5DerniersRapports(list5DerniersRapport, listOfRapport);
		List<ListeAOngletItem> list = new List<ListeAOngletItem>();
		list.Add(new ListeAOngletItem
		{
			ListName = "Dernières études",
			ListTypeObject = ListeAOngletItem.ETypeListObject.ETUDE,
			ListItems = listOfEtude.ToList()
		});
		list.Add(new ListeAOngletItem
		{
			ListName = "Derniers rapports",
			ListTypeObject = ListeAOngletItem.ETypeListObject.RAPPORT,
			ListItems = listOfRapport.ToList()
		});
		ListOfList = list;
	}

	/// <summary>
	/// Each row shows the creation date, the file name without its folder, an icon chosen by
	/// TypeDoc 2 or 6 (otherwise none), and the client's name.
	/// </summary>
	private void RemplirOnglet5DerniersRapports(IEnumerable<Document> liste5DerniersRapport, ObservableCollection<ListViewItem> listOfRapport)
	{
		foreach (Document rapport in liste5DerniersRapport)
		{
			Client client = ListeClients.FirstOrDefault((Client c) => c.Id == rapport.IdClient);
			string iconeMiddle = string.Empty;
			// FileInfo.Name keeps only the last path segment, so "dossier\Rapport.pdf" is shown as
			// "Rapport.pdf".
			string textMiddle = new FileInfo(rapport.NomDocument).Name;
			int? typeDoc = rapport.TypeDoc;
			if (typeDoc.HasValue)
			{
				switch (typeDoc.GetValueOrDefault())
				{
					case 2:
						iconeMiddle = "\uf1c1";
						break;
					case 6:
						iconeMiddle = "\uf1c9";
						break;
				}
			}
			listOfRapport.Add(new ListViewItem
			{
				TextLeft = rapport.DateCreation.ToShortDateString(),
				IconeMiddle = iconeMiddle,
				VisibilityIconeMission = Visibility.Visible,
				TextMiddle = textMiddle,
				TextRight = client.Nom + " " + client.Prenom,
				IdObject = rapport.Id,
				TypeObject = EtypeObject.Rapport,
				VisibilityIconeEtude = Visibility.Collapsed
			});
		}
	}

	/// <summary>
	/// For each of the five studies it decides whether results exist, picks the label and icon by
	/// mission, and snapshots the current icon visibilities into a new row.
	/// </summary>
	private void RemplirOnglet5DernieresEtudes(IOrderedEnumerable<Document> listeRapports, ObservableCollection<ListViewItem> listOfEtude, IEnumerable<Etude> listCinqDernieresEtudes)
	{
		foreach (Etude etude in listCinqDernieresEtudes)
		{
			Client client = ListeClients.FirstOrDefault((Client c) => c.Id == etude.IdClient);
			EMission missionId = etude.MissionId;
			string textLeft = etude.DateModification.ToShortDateString();
			string textMiddle = string.Empty;
			// True when there are no hypotheses or none has a result. A single computed hypothesis
			// makes it false.
			bool flag = etude.Hypothese == null || etude.Hypothese.Count == 0 || etude.Hypothese.All((Hypothese hyp) => hyp.ResultatHypothese.Count == 0);
			if (!flag)
			{
				VisibilityIconeEtude = Visibility.Visible;
				VisibilityIconeRIS = Visibility.Collapsed;
				VisibilityIconeMission = Visibility.Visible;
			}
			else
			{
				VisibilityIconeEtude = Visibility.Hidden;
				VisibilityIconeMission = Visibility.Collapsed;
			}
			// A retirement study with no results but with a type-2 document whose name contains
			// "RapportZoomRis" is labelled as a career zoom. Any other study uses its mission's
			// DisplayAttribute description.
			if (flag && missionId == EMission.SR && listeRapports.Any((Document rap) => rap.IdEtude == etude.Id && rap.NomDocument.Contains("RapportZoomRis") && rap.TypeDoc == 2))
			{
				textMiddle = "Zoom Carrière";
				VisibilityIconeRIS = Visibility.Visible;
			}
			else
			{
				VisibilityIconeRIS = Visibility.Collapsed;
				// Each EMission value reaching this point needs a DisplayAttribute with a
				// Description.
				textMiddle = missionId.GetAttributeDescription<DisplayAttribute>().Description;
			}
			string iconeMiddle = string.Empty;
			switch (missionId)
			{
				case EMission.AP:
					iconeMiddle = "\ue2bc";
					break;
				case EMission.SR:
					iconeMiddle = "\uf277";
					break;
				case EMission.SREM:
					iconeMiddle = "\ue02f";
					break;
			}
			// The visibilities are copied from the view model properties as they stand at this
			// moment. The font is null when there is no Application or the resource is missing.
			listOfEtude.Add(new ListViewItem
			{
				FontFamilyIcone = (System.Windows.Media.FontFamily)Application.Current?.TryFindResource("FontAwesomeSolid"),
				TextLeft = textLeft,
				IconeMiddle = iconeMiddle.ToLower(),
				VisibilityIconeMission = VisibilityIconeMission,
				VisibilityIconeRIS = VisibilityIconeRIS,
				TextMiddle = textMiddle,
				TextRight = client.Nom + " " + client.Prenom,
				IdObject = etude.Id,
				TypeObject = EtypeObject.Etude,
				VisibilityIconeEtude = VisibilityIconeEtude
			});
		}
	}

	/// <summary>
	/// Hides the welcome text, new-client button, search box and right panel, and clears the
	/// subtitle, before the base class completes the navigation away.
	/// </summary>
	public override void OnNavigateFrom()
	{
		Service.UpdateSubTitle(string.Empty);
		Service.UpdateBandeauDroitVisibility(Visibility.Collapsed);
		Service.ButtonNewClientVisibility = Visibility.Collapsed;
		Service.VisibilityBienvenue = Visibility.Collapsed;
		Service.TextBoxSearchVisibility = Visibility.Collapsed;
		base.OnNavigateFrom();
	}
}
