/*
 * Builds the display model for a WPF list from whichever entity collection is bound to Items:
 * studies, clients, users, documents, news alerts or attached files. When Items changes,
 * ConvertItems picks a filler by the collection's element type. The filler turns each entity into
 * a ContentItem and, where grouping applies, a HeaderItem labelled by month, year or client name.
 * Every group goes through GetListItems, which arranges it according to KindOfList. KindOfList,
 * ForcedAffichage and the static DisplayedEtudes are only read during that conversion, so they
 * must hold their final values before Items is assigned. The result is published through
 * GroupByItemsList with a PropertyChanged notification.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Welvovo.Controls.Base.Extensions;
using Welvovo.FontWelvovo;
using Welvovo.Model.CustomListView;
using Welvovo.Model.Entity;
using System.Windows.Media;
using Welvovo.Model.JT;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour TorverenListView.xaml
    /// </summary>
    public partial class TorverenListView : UserControl, INotifyPropertyChanged
    {
        public TorverenListView()
        {
            InitializeComponent();

            ButtonIcon = FontWelvovoIconEnum.Deplacer;
        }

        /// <summary>
        /// Plain CLR property with no change notification, so only the value it holds when bindings
        /// first read it is shown; the constructor sets it to Deplacer.
        /// </summary>
        public FontWelvovoIconEnum ButtonIcon { get; set; }

        #region Properties

        #region DisplayedEtudes
        /// <summary>
        /// Static, so one value is shared by every TorverenListView in the process. Only
        /// AfficherEtudesCallBack writes it, and it is read when client headers are built, so the
        /// last instance whose AfficherEtudes changed decides for all of them.
        /// </summary>
        public static bool DisplayedEtudes { get; set; } = true;

        #endregion

        #region AfficherEtudes
        public bool AfficherEtudes
        {
            get { return (bool)GetValue(AfficherEtudesProperty); }
            set { SetValue(AfficherEtudesProperty, value); }
        }

        /// <summary>
        /// The callback runs only when the effective value actually changes, so DisplayedEtudes
        /// starts at true to match the default of true.
        /// </summary>
        public static readonly DependencyProperty AfficherEtudesProperty =
            DependencyProperty.Register(nameof(AfficherEtudes), typeof(bool), typeof(TorverenListView), new UIPropertyMetadata(true, new PropertyChangedCallback(AfficherEtudesCallBack)));

        private static void AfficherEtudesCallBack(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // No rebuild happens here; client lists already converted keep their headers until
            // Items is assigned again.
            DisplayedEtudes = (bool)e.NewValue;
        }

        public new const string AfficherEtudesPropertyName = nameof(AfficherEtudes);

        #endregion

        #region SupprHypotheseCommand

        /// <summary>
        /// TextBlock_Executed invokes this command, passing the sender's Tag as the parameter.
        /// </summary>
        public ICommand SupprHypotheseCommand
        {
            get => (ICommand)GetValue(SupprHypotheseCommandProperty);
            set => SetValue(SupprHypotheseCommandProperty, value);
        }
        public static readonly DependencyProperty SupprHypotheseCommandProperty =
            DependencyProperty.Register(nameof(SupprHypotheseCommand), typeof(ICommand), typeof(TorverenListView), new UIPropertyMetadata());

        public new const string SupprHypotheseCommandPropertyName = nameof(SupprHypotheseCommand);
        #endregion

        #region ClickItemCommand
        /// <summary>
        /// Gets or sets the ClickItem command.
        /// </summary>
        public ICommand ClickItemCommand
        {
            get => (ICommand)GetValue(ClickItemCommandProperty);
            set => SetValue(ClickItemCommandProperty, value);
        }
        public static readonly DependencyProperty ClickItemCommandProperty =
            DependencyProperty.Register(nameof(ClickItemCommand), typeof(ICommand), typeof(TorverenListView), new UIPropertyMetadata());
        public new const string ClickItemCommandPropertyName = nameof(ClickItemCommand);
        #endregion

        #region ClickHeaderCommand

        public ICommand ClickHeaderCommand
        {
            get => (ICommand)GetValue(ClickHeaderCommandProperty);
            set => SetValue(ClickHeaderCommandProperty, value);
        }

        public static readonly DependencyProperty ClickHeaderCommandProperty =
            DependencyProperty.Register(nameof(ClickHeaderCommand), typeof(ICommand), typeof(TorverenListView), new UIPropertyMetadata());

        public new const string ClickHeaderCommandPropertyName = nameof(ClickHeaderCommand);

        #endregion

        #region ToolBarHeaderVisibility

        public bool ToolBarHeaderVisibility
        {
            get => (bool)GetValue(ToolBarHeaderVisibilityProperty);
            set => SetValue(ToolBarHeaderVisibilityProperty, value);
        }

        public static readonly DependencyProperty ToolBarHeaderVisibilityProperty =
            DependencyProperty.Register(nameof(ToolBarHeaderVisibility), typeof(bool), typeof(TorverenListView), new UIPropertyMetadata(false));

        public new const string ToolBarHeaderVisibilityPropertyName = nameof(ToolBarHeaderVisibility);
        #endregion

        #region KindOfList - Get depuis XAML (GroupByLabel, GroupByLevel1, GroupByLevel2)

        /// <summary> Kind Of List (kind of group by) </summary>
        public KindOfGroupBy KindOfList
        {
            get => (KindOfGroupBy)GetValue(KindOfListProperty);
            set => SetValue(KindOfListProperty, value);
        }
        /// <summary>
        /// No change callback is registered, so a new grouping mode only applies at the next Items
        /// conversion. The default, GroupByLevel1, flattens every row into a single list without
        /// headers.
        /// </summary>
        public static readonly DependencyProperty KindOfListProperty =
            DependencyProperty.Register(nameof(KindOfList), typeof(KindOfGroupBy), typeof(TorverenListView), new PropertyMetadata(KindOfGroupBy.Liste));

        #endregion

        #region BigTitre1FontSize

        public double BigTitre1FontSize
        {
            get => (double)GetValue(BigTitre1FontSizeProperty);
            set => SetValue(BigTitre1FontSizeProperty, value);
        }

        /// <summary>
        /// The default is read once from the application's TaillePoliceMoyenne resource when the
        /// static field is initialised, when this type is first used, so changing that resource
        /// later does not change the default.
        /// </summary>
        public static readonly DependencyProperty BigTitre1FontSizeProperty =
            DependencyProperty.Register(nameof(BigTitre1FontSize), typeof(double), typeof(TorverenListView), new UIPropertyMetadata((double)System.Windows.Application.Current.TryFindResource("TaillePoliceMoyenne")));

        public new const string BigTitre11FontSizePropertyName = nameof(BigTitre1FontSize);
        #endregion

        #region GroupByItemsList

        /// <summary>
        /// Replaced as a whole on every conversion rather than cleared, so a binding keeps the old
        /// collection until the setter raises PropertyChanged.
        /// </summary>
        private ObservableCollection<IListGeneric> _groupByItemsList = new ObservableCollection<IListGeneric>();
        /// <summary> Items groupes par level en fonction du Kind Of List </summary>
        public ObservableCollection<IListGeneric> GroupByItemsList
        {
            get => _groupByItemsList;
            set
            {
                // This is a reference comparison. ConvertItems always passes a freshly built
                // collection, so every conversion raises a notification.
                if (_groupByItemsList == value)
                    return;
                _groupByItemsList = value;
                NotifyPropertyChanged(GroupByItemsListPropertyName);
            }
        }

        public new const string GroupByItemsListPropertyName = nameof(GroupByItemsList);
        #endregion

        #region Items
        /// <summary>
        /// Gets the custom list view item collection. 
        /// This is the DependencyProperty backing property of the CustomListView class.
        /// Use this property to populate the control header and items collection.
        /// </summary>
        public IList Items
        {
            get { return (IList)GetValue(ItemsProperty); }
            set { SetValue(ItemsProperty, value); }
        }

        /// <summary>
        /// ConvertItems runs only when the Items reference changes. Adding or removing elements in
        /// the same ObservableCollection does not rebuild the rows.
        /// </summary>
        public static readonly DependencyProperty ItemsProperty =
            DependencyProperty.Register(nameof(Items), typeof(IList)
                , typeof(TorverenListView), new UIPropertyMetadata(ConvertItems));

        /// <summary>
        /// Static group that GroupByLevel2 keeps appending to while consecutive groups share a
        /// label. It is shared across instances and set back to null after each conversion, so a
        /// new conversion starts a fresh top-level group instead of extending the last one.
        /// </summary>
        private static HierarchicalListGroupItems HierarchicalListGroupItems = null;

        public new const string ItemsPropertyName = nameof(Items);

        #endregion

        #region SelectedItem

        public ContentItem SelectedItem
        {
            get => (ContentItem)GetValue(SelectedItemProperty);
            set => SetValue(SelectedItemProperty, value);
        }

        public static readonly DependencyProperty SelectedItemProperty =
            DependencyProperty.Register(nameof(SelectedItem), typeof(ContentItem), typeof(TorverenListView), new UIPropertyMetadata());

        public new const string SelectedItemPropertyName = nameof(SelectedItem);

        #endregion

        #region IsListGroupExpanded
        public bool IsListGroupExpanded
        {
            get => (bool)GetValue(IsListGroupExpandedProperty);
            set => SetValue(IsListGroupExpandedProperty, value);
        }

        public static readonly DependencyProperty IsListGroupExpandedProperty =
            DependencyProperty.Register(nameof(IsListGroupExpanded), typeof(bool), typeof(TorverenListView), new UIPropertyMetadata(false));

        public new const string IsListGroupExpandedPropertyName = nameof(IsListGroupExpanded);
        #endregion

        #region Private Static Methods

        /// <summary>
        /// Reads Items from the instance that raised the change and fills a new collection with the
        /// matching filler. It then publishes that collection and clears the shared hierarchical
        /// group.
        /// </summary>
        private static void ConvertItems(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var contentItemSource = (TorverenListView)d;
            var items = contentItemSource.Items;
            // A null Items leaves GroupByItemsList as it was, so the rows from before stay on
            // screen.
            if (items == null) return;

            var collectionGeneric = new ObservableCollection<IListGeneric>();
            // Dispatch uses the first generic type argument, so Items must be a generic
            // collection. Each filler then casts it to ObservableCollection of that element type.
            // An element type not listed here produces an empty list.
            if (items.GetType().GenericTypeArguments[0] == typeof(Etude))               //if items is List<Etude>
                RemplirListItemsFromEtude(items, collectionGeneric, contentItemSource);
            else if (items.GetType().GenericTypeArguments[0] == typeof(Client))          //if items is List<Client>
                RemplirListItemsFromClient(items, collectionGeneric, contentItemSource);
            else if (items.GetType().GenericTypeArguments[0] == typeof(User))            //if items is List<User>
                RemplirListeItemsFromUtilisateur(items, collectionGeneric, contentItemSource);
            else if (items.GetType().GenericTypeArguments[0] == typeof(Document))       //if items is List<Document>
                RemplirListeItemsFromDocument(items, collectionGeneric, contentItemSource);
            else if (items.GetType().GenericTypeArguments[0] == typeof(JT))             // if items is List<JT>
                RemplirListItemsFromJT(items, collectionGeneric, contentItemSource);
            else if (items.GetType().GenericTypeArguments[0] == typeof(AttachedFile))   //if items is List<AttachedFile>
                RemplirListeItemsFromJTAttachedFiles(items, collectionGeneric, contentItemSource);

            // The setter raises PropertyChanged so bound views pick up the newly built groups.
            contentItemSource.GroupByItemsList = collectionGeneric;
            // Cleared after the fillers finish so the next conversion, on this or any other
            // instance, cannot append into this list's last hierarchical group.
            HierarchicalListGroupItems = null;
        }

        #endregion

        #region ForcedAffichage
        /// <summary>
        /// Read by PreparerItems for study rows only. There is no change callback, so it must be
        /// set before Items to take effect.
        /// </summary>
        public int ForcedAffichage
        {
            get => (int)GetValue(ForcedAffichageProperty);
            set => SetValue(ForcedAffichageProperty, value);
        }
        public static readonly DependencyProperty ForcedAffichageProperty =
            DependencyProperty.Register(nameof(ForcedAffichage), typeof(int), typeof(TorverenListView), new UIPropertyMetadata(0));
        //0 : par Client, 1 : Par Mission, 2 Mission Client

        public new const string ForcedAffichagePropertyName = nameof(ForcedAffichage);
        #endregion  

        #region RemplirListeItemsFromJTAttachedFiles

        private static void RemplirListeItemsFromJTAttachedFiles(IList items, ObservableCollection<IListGeneric> collectionGeneric,
            TorverenListView customListView)
        {
            // Rows keep the collection's own order; no sorting is done.
            var JtAttachedFilesOrdonnes = (ObservableCollection<AttachedFile>)items;

            var listContentItems = new List<ContentItem>();

            foreach (var file in JtAttachedFilesOrdonnes)
            {
                listContentItems.Add(new ContentItem()
                {
                    AttachedObject = file,
                    BigTitre1 = file.Title,
                    BigTitre2 = String.Empty,
                    SousTitres = null,
                    SousTitreDroit = null,
                    Icon = FontWelvovoIconEnum.Empty,
                    VisibilityIcone = Visibility.Visible,
                    ToolTipIcone = null
                });
            }
            // No header or label is passed. Under GroupByLevel1 the rows join the single flat
            // list; under GroupByLabel they become one group with a null header.
            GetListItems(collectionGeneric, customListView, null, listContentItems, null, null);
        }

        #endregion

        #region RemplirListItemsFromJT

        private static void RemplirListItemsFromJT(IList items, ObservableCollection<IListGeneric> collectionGeneric,
            TorverenListView customListView)
        {
            // Split into three lazily evaluated queries. DateTime.Now is read again each time a
            // query is enumerated.
            var JTsOrdonnes = (ObservableCollection<JT>)items;

            //Mise a jour des JTs du mois en cours
            IEnumerable<JT> JtsDuMoisEnCours = JTsOrdonnes.Where(obj => obj.Date.Month == DateTime.Now.Month && obj.Date.Year == DateTime.Now.Year);
            //Mise a jour des JTs de l'annee en cours
            IEnumerable<JT> JTsAnneeEnCours = JTsOrdonnes.Where(obj => obj.Date.Month < DateTime.Now.Month && obj.Date.Year == DateTime.Now.Year);
            //Mise a jour des JTs des années precedentes
            IEnumerable<JT> jtsAnneePrecedente = JTsOrdonnes.Where(obj => obj.Date.Year != DateTime.Now.Year);

            // The order of these calls sets the display order: the current month first, then
            // earlier months of this year, then every other year.
            FillJTsMoisEnCours(collectionGeneric, customListView, JtsDuMoisEnCours);
            FillJTsAnneeEnCours(collectionGeneric, customListView, JTsAnneeEnCours);
            FillJTsAnneesPrecedentes(collectionGeneric, customListView, jtsAnneePrecedente);
        }

        private static void FillJTsMoisEnCours(ObservableCollection<IListGeneric> collectionGeneric, TorverenListView customListView, IEnumerable<JT> JtsDuMoisEnCours)
        {
            // A header is added only when this month has at least one alert, so no empty group is
            // created.
            if (JtsDuMoisEnCours.Any())
            {
                var headerItem = GetHeaderItems("Alertes actualités du mois en cours", JtsDuMoisEnCours);
                var contentItems = new List<ContentItem>();
                foreach (var jt in JtsDuMoisEnCours)
                {
                    contentItems.Add(new ContentItem()
                    {
                        AttachedObject = jt,
                        BigTitre1 = jt.Title,
                        BigTitre2 = string.Empty,
                        SousTitres = null,
                        SousTitreDroit = jt.Date.ToShortDateString(),
                        Icon = FontWelvovoIconEnum.CalendrierSeul,
                        VisibilityIcone = Visibility.Visible,
                        ToolTipIcone = null
                    });
                }
                // An empty label means that, under GroupByLevel2, every alert group falls under
                // one hierarchical group, because any string contains the empty string.
                GetListItems(collectionGeneric, customListView, headerItem, contentItems, string.Empty, null);
            }
        }
        private static void FillJTsAnneeEnCours(ObservableCollection<IListGeneric> collectionGeneric, TorverenListView customListView, IEnumerable<JT> JTsAnneeEnCours)
        {
            // Sorting newest first keeps each month's alerts together, so each month gets one
            // header, in descending month order.
            JTsAnneeEnCours = JTsAnneeEnCours.OrderByDescending(obj => obj.Date);

            var currentMonth = 0;
            foreach (var jt in JTsAnneeEnCours)
            {
                // Only the first alert of a month starts a group. Later alerts of the same month
                // fail this test and are skipped, because the inner query already collected them.
                if (jt.Date.Month != currentMonth) //groups by month
                {
                    currentMonth = jt.Date.Month;
                    // Only the month part is used, to get a month name in the current culture. For
                    // month 5 the header reads the fifth month's name with its first letter
                    // capitalised.
                    var dt = new DateTime(2010, currentMonth, 1);
                    //Items par mois
                    var currentJTsOfTheMonth = JTsAnneeEnCours.Where(obj => obj.Date.Month == currentMonth);
                    var headerItem = GetHeaderItems(
                         dt.ToString("MMMM").FirstCharToUpper(), currentJTsOfTheMonth);

                    var contentItems = new List<ContentItem>();
                    // The query captures currentMonth, and these rows are built before the outer
                    // loop changes it, so each group holds only its own month.
                    foreach (var jt2 in currentJTsOfTheMonth)
                    {
                        contentItems.Add(new ContentItem()
                        {
                            AttachedObject = jt2,
                            BigTitre1 = jt2.Title,
                            BigTitre2 = string.Empty,
                            SousTitres = null,
                            SousTitreDroit = jt2.Date.ToShortDateString(),
                            Icon = FontWelvovoIconEnum.CalendrierSeul,
                            VisibilityIcone = Visibility.Visible,
                            ToolTipIcone = null
                        });
                    }
                    GetListItems(collectionGeneric, customListView, headerItem, contentItems, string.Empty, null);
                }
            }
        }


        private static void FillJTsAnneesPrecedentes(ObservableCollection<IListGeneric> collectionGeneric, TorverenListView customListView, IEnumerable<JT> jtsAnneePrecedente)
        {
            var currentYear = 0;
            // No sorting is done here. Each time the year differs from the previous alert's year,
            // a group for that year is built from the whole sequence, so the input must keep each
            // year's alerts together to get one header per year.
            foreach (var jt in jtsAnneePrecedente)
            {
                //Items par annee                
                if (jt.Date.Year != currentYear) //groups by year
                {
                    currentYear = jt.Date.Year;
                    var dt = new DateTime(currentYear, 10, 1);
                    var currentJTsOfTheYear = jtsAnneePrecedente.Where(obj => obj.Date.Year == currentYear);
                    // The label is the year's digits; FirstCharToUpper leaves digits as they are.
                    var headerItem = GetHeaderItems(
                        dt.Year.ToString().FirstCharToUpper(), currentJTsOfTheYear);

                    var contentItems = new List<ContentItem>();
                    foreach (var jt2 in currentJTsOfTheYear)
                    {
                        contentItems.Add(new ContentItem()
                        {
                            AttachedObject = jt2,
                            BigTitre1 = jt2.Title,
                            BigTitre2 = string.Empty,
                            SousTitres = null,
                            SousTitreDroit = jt2.Date.ToShortDateString(),
                            Icon = FontWelvovoIconEnum.CalendrierSeul,
                            VisibilityIcone = Visibility.Visible,
                            ToolTipIcone = null
                        });
                    }
                    GetListItems(collectionGeneric, customListView, headerItem, contentItems, string.Empty, null);
                }
            }
        }
        #endregion

        #region RemplirListeItemsFromUtilisateur

        private static void RemplirListeItemsFromUtilisateur(IList items, ObservableCollection<IListGeneric> collectionGeneric,
            TorverenListView customListView)
        {
            // Users form a single header-less group ordered by Nom, with Nom as the main title and
            // Prenom beside it.
            List<User> utilisateursOrdonnes = ((ObservableCollection<User>)items).OrderBy(obj => obj.Nom).ToList();
            List<ContentItem> listContentItems = new List<ContentItem>();

            foreach (var utilisateur in utilisateursOrdonnes)
            {
                listContentItems.Add(new ContentItem()
                {
                    AttachedObject = utilisateur,
                    BigTitre1 = utilisateur.Nom,
                    BigTitre2 = utilisateur.Prenom,
                    SousTitres = null,
                    SousTitreDroit = null,
                    Icon = FontWelvovoIconEnum.Empty,
                    VisibilityIcone = Visibility.Visible,
                    ToolTipIcone = null
                });
            }
            GetListItems(collectionGeneric, customListView, null, listContentItems, null, null);
        }
        #endregion

        #region RemplirListeItemsFromDocument

        private static void RemplirListeItemsFromDocument(IList items, ObservableCollection<IListGeneric> collectionGeneric,
            TorverenListView customListView)
        {
            // Documents are ordered by Id, and the creation date is shown as the second title.
            var documents = ((ObservableCollection<Document>)items).OrderBy(obj => obj.Id).ToList();
            var listContentItems = new List<ContentItem>();
            foreach (var document in documents)
            {
                // The title keeps only the text after the last backslash. For a\b\c.pdf that is
                // c.pdf; with no backslash, LastIndexOf gives -1 and Substring(0) keeps the whole
                // name.
                listContentItems.Add(new ContentItem()
                {
                    AttachedObject = document,
                    BigTitre1 = document.NomDocument.Substring(document.NomDocument.LastIndexOf("\\") + 1),
                    BigTitre2 = document.DateCreation.ToShortDateString(),
                    SousTitres = null,
                    SousTitreDroit = null,
                    Icon = FontWelvovoIconEnum.Empty,
                    VisibilityIcone = Visibility.Visible,
                    ToolTipIcone = null
                });
            }
            GetListItems(collectionGeneric, customListView, null, listContentItems, null, null);
        }

        #endregion

        #region RemplirListItemsFromClient

        private static void RemplirListItemsFromClient(IList items, ObservableCollection<IListGeneric> collectionGeneric,
            TorverenListView customListView)
        {
            // Sorting by Nom puts clients with the same initial next to each other, so each letter
            // is handled once by the outer test below.
            List<Client> clientsOrdonnes = ((ObservableCollection<Client>)items).OrderBy(obj => obj.Nom).ToList();

            var currentLetter = String.Empty;
            foreach (var client in clientsOrdonnes)
            {
                //Grouping by first letter of the Last name
                if (currentLetter.ToUpper() != client.Nom.ToUpper().First().ToString()) //groups by first letter
                {
                    // Upper-cased initial of the name; a Nom starting with d sets D. First() needs
                    // a non-empty Nom. Once a letter is set, the inner loop makes one group per
                    // client with that letter, and later clients with the same letter are skipped
                    // by the outer test.
                    currentLetter = client.Nom.ToUpper().First().ToString();

                    //Get All (maybe more than one client) with the current same last name Letter
                    foreach (var clientSameLetter in clientsOrdonnes.Where(obj =>
                        obj.Nom.ToUpper().First().ToString() == currentLetter))
                    {
                        //Soit les Etudes sont affichees juste sous le nom du client
                        //Soit les Etudes sont affichees en tant qu'headers de premier niveau
                        var headerItem = AffecterHeaderEnFonctionDeEtudeAfficheOuNon(clientSameLetter);
                        var contentItems = new List<ContentItem>();

                        GetContentItemsForClient(clientSameLetter, contentItems);

                        // Passing the letter as the label makes GroupByLevel2 nest all clients of
                        // one letter under a single hierarchical group, with a new one starting
                        // when the letter changes. The client is attached to its group.
                        GetListItems(collectionGeneric, customListView, headerItem, contentItems, currentLetter, clientSameLetter);
                    }
                }
            }
        }

        /// <summary>
        /// Appends one row per study of the client, most recently modified first. A study counts as
        /// finished when it has hypotheses and at least one of them has results.
        /// </summary>
        private static void GetContentItemsForClient(Client clientSameLetter, List<ContentItem> listContentItems)
        {
            //Etudes sorded descending
            var orderedEnEtudes = clientSameLetter.Etude.OrderByDescending(obj => obj.DateModification);

            //Children Items
            foreach (var etude in orderedEnEtudes)
            {
                // A finished study shows its icon, lists its hypotheses as child objects, and uses
                // the hypothesis names that are not empty as subtitles.
                if (!(etude.Hypothese == null || etude.Hypothese.Count == 0 || etude.Hypothese.All(hyp => hyp.ResultatHypothese.Count == 0)))
                {
                    listContentItems.Add(new ContentItem()
                    {

                        AttachedObject = etude,
                        AttachedObjectChildren = etude.Hypothese.ToList<object>(),
                        BigTitre1 = EnumExtension.GetDescription(etude.MissionId),
                        BigTitre2 = "Étude N°" + etude.Id,
                        SousTitres = etude.Hypothese
                            .Where(obj => obj.Nom != string.Empty)
                            .Select(obj => obj.Nom).ToList(),
                        SousTitreDroit = etude.DateModification.FormatModifiedDate(),
                        Icon = etude.GetFontWelvovoIcon(),
                        VisibilityIcone = Visibility.Visible,
                        ToolTipIcone = null
                    });
                }
                else //Etude en cours de creation
                {
                    // A study still being created hides its icon and gets the not-finalised
                    // tooltip, but keeps the same titles and date.
                    var contentItem = new ContentItem()
                    {
                        AttachedObject = etude,
                        BigTitre1 = EnumExtension.GetDescription(etude.MissionId),
                        BigTitre2 = "Étude N°" + etude.Id,
                        SousTitreDroit = etude.DateModification.FormatModifiedDate(),
                        Icon = etude.GetFontWelvovoIcon(),
                        VisibilityIcone = Visibility.Hidden,
                        ToolTipIcone = "Étude non finalisée",
                    };
                    var collection = etude.Hypothese;
                    // Children and subtitles are added only when the study already has hypotheses,
                    // so a study without any has neither.
                    if (collection != null && collection.Any())
                    {
                        contentItem.AttachedObjectChildren = collection.ToList<object>();
                        contentItem.SousTitres = collection.Where(obj => obj.Nom != string.Empty).Select(obj => obj.Nom).ToList();
                    }
                    listContentItems.Add(contentItem);

                }


            }
        }

        /// <summary>
        /// The header reads the upper-cased Nom followed by Prenom; Nom abc with Prenom Xy gives
        /// ABC Xy. The client's studies are passed for the count label only when DisplayedEtudes is
        /// true; otherwise no collection is passed.
        /// </summary>
        private static HeaderItem AffecterHeaderEnFonctionDeEtudeAfficheOuNon(Client clientSameLetter)
        {
            HeaderItem headerItem;
            if (DisplayedEtudes == false)
                headerItem = GetHeaderItems($"{clientSameLetter.Nom.ToUpper()} {clientSameLetter.Prenom}", null);
            else
                headerItem = GetHeaderItems($"{clientSameLetter.Nom.ToUpper()} {clientSameLetter.Prenom}", clientSameLetter.Etude);
            return headerItem;
        }

        #endregion

        #region RemplirListItemsFromEtude

        /// <summary>
        /// Studies are re-sorted newest first, then by client name, with a null client navigation
        /// handled by the null-conditional operator. They are then split into the same three date
        /// buckets as the news alerts.
        /// </summary>
        private static void RemplirListItemsFromEtude(IList items, ObservableCollection<IListGeneric> collectionGeneric,
            TorverenListView customListView)
        {
            //After the More on a UserControl.Items losts its sorting => ReSort
            ObservableCollection<Etude> collectionEtudes = new ObservableCollection<Etude>(((ObservableCollection<Etude>)items).OrderByDescending(obj => obj.DateModification).ThenBy(obj => obj.IdClientNavigation?.Nom));

            // These queries are lazy and read DateTime.Now again each time they are enumerated.
            var etudesDuMoisEnCours = collectionEtudes.Where(obj => obj.DateModification.Month == DateTime.Now.Month && obj.DateModification.Year == DateTime.Now.Year);
            var etudesAnneeEnCours = collectionEtudes.Where(obj => obj.DateModification.Month < DateTime.Now.Month && obj.DateModification.Year == DateTime.Now.Year);
            var etudesAnneePrecedente = collectionEtudes.Where(obj => obj.DateModification.Year != DateTime.Now.Year);

            // The order of these calls sets the display order: the current month, then earlier
            // months of this year, then every other year.
            FillEtudesMoisEnCours(collectionGeneric, customListView, etudesDuMoisEnCours);
            FillEtudesAnneeEnCours(collectionGeneric, customListView, etudesAnneeEnCours);
            FillEtudesAnneesPrecedentes(collectionGeneric, customListView, etudesAnneePrecedente);
        }

        private static void FillEtudesAnneesPrecedentes(ObservableCollection<IListGeneric> collectionGeneric, TorverenListView customListView,
            IEnumerable<Etude> etudesAnneePrecedente)
        {
            var currentYear = 0;
            foreach (var etude in etudesAnneePrecedente)

            {
                // Works because the caller sorted by modification date, newest first. Each year's
                // studies are therefore contiguous, and years appear in descending order with one
                // header each.
                if (etude.DateModification.Year != currentYear) //groups by year
                {
                    currentYear = etude.DateModification.Year;
                    var dt = new DateTime(currentYear, 10, 1);
                    IEnumerable<Etude> currentEtudesOfTheYear = etudesAnneePrecedente.Where(obj => obj.DateModification.Year == currentYear);
                    var headerItem = GetHeaderItems(
                        dt.ToString("yyyy"), currentEtudesOfTheYear);
                    var contentItems = new List<ContentItem>();

                    PreparerItems(customListView, currentEtudesOfTheYear, contentItems);

                    GetListItems(collectionGeneric, customListView, headerItem, contentItems, string.Empty, null);
                }
            }
        }
        private static void FillEtudesAnneeEnCours(ObservableCollection<IListGeneric> collectionGeneric, TorverenListView customListView,
            IEnumerable<Etude> etudesAnneeEnCours)
        {
            // Re-sorting keeps each month contiguous, newest month first, so each month gets one
            // header.
            etudesAnneeEnCours = etudesAnneeEnCours.OrderByDescending(obj => obj.DateModification);

            var currentMonth = 0;
            foreach (var etude in etudesAnneeEnCours)
            {
                if (etude.DateModification.Month != currentMonth) //groups by month
                {
                    currentMonth = etude.DateModification.Month;
                    // Only the month part is used, to get the month name in the current culture.
                    // Month 3 gives the third month's name with its first letter capitalised.
                    var dt = new DateTime(2010, currentMonth, 1);
                    var currentEtudesOfTheMonth = etudesAnneeEnCours.Where(obj => obj.DateModification.Month == currentMonth);
                    var headerItem = GetHeaderItems(
                        dt.ToString("MMMM").FirstCharToUpper(), currentEtudesOfTheMonth);
                    var contentItems = new List<ContentItem>();

                    PreparerItems(customListView, currentEtudesOfTheMonth, contentItems);

                    GetListItems(collectionGeneric, customListView, headerItem, contentItems, string.Empty, null);
                }
            }
        }


        private static void FillEtudesMoisEnCours(ObservableCollection<IListGeneric> collectionGeneric, TorverenListView customListView,
            IEnumerable<Etude> etudesDuMoisEnCours)
        {
            // The group, headed "Récemment consultées", is only added when a study was modified
            // this month.
            if (etudesDuMoisEnCours.Any())

            {
                var headerItem = GetHeaderItems("Récemment consultées", etudesDuMoisEnCours);
                var contentItems = new List<ContentItem>();

                PreparerItems(customListView, etudesDuMoisEnCours, contentItems);

                GetListItems(collectionGeneric, customListView, headerItem, contentItems, string.Empty, null);
            }
        }

        /// <summary>
        /// Builds one row per study. The titles depend on ForcedAffichage, and the icon, children
        /// and subtitles depend on whether the study has results.
        /// </summary>
        private static void PreparerItems(TorverenListView customListView, IEnumerable<Etude> listEtudes, List<ContentItem> listContentItems)
        {
            foreach (var etude in listEtudes)
            {
                // True when there are no hypotheses or none of them has any results. This is the
                // same test as in GetContentItemsForClient, inverted.
                bool etudeSansResultat = (etude.Hypothese == null || etude.Hypothese.Count == 0 || etude.Hypothese.All(hyp => hyp.ResultatHypothese.Count == 0));

                var contentItem = new ContentItem { AttachedObject = etude };
                // Values other than 0, 1 or 2 leave both titles and the date empty; only
                // AttachedObject and the icon fields below are set.
                switch (customListView.ForcedAffichage)
                {
                    // Client name first, then the mission description. This is the only mode that
                    // sets subtitles for every study; the unfinished branch below can also set
                    // them.
                    case 2: //par Mission Client
                        contentItem.BigTitre1 = etude.IdClientNavigation.GetNomPrenomFromClientProperty();
                        contentItem.BigTitre2 = EnumExtension.GetDescription(etude.MissionId);
                        contentItem.SousTitres = etude.Hypothese?.Where(obj => obj.Nom != string.Empty).Select(obj => obj.Nom).ToList();
                        contentItem.SousTitreDroit = etude.DateModification.FormatModifiedDate();
                        break;
                    case 1: //par Mission
                        contentItem.BigTitre1 = EnumExtension.GetDescription(etude.MissionId);
                        contentItem.BigTitre2 = "Étude N°" + etude.Id;
                        contentItem.SousTitreDroit = etude.DateModification.FormatModifiedDate();
                        break;
                    case 0: //par Client
                        contentItem.BigTitre1 = etude.IdClientNavigation.GetNomPrenomFromClientProperty();
                        contentItem.BigTitre2 = EnumExtension.GetDescription(etude.MissionId) + " Étude N°" + etude.Id;
                        contentItem.SousTitreDroit = etude.DateModification.FormatModifiedDate();
                        break;
                }

                // A study with results exposes its hypotheses as children and shows its icon
                // without a tooltip.
                if (!etudeSansResultat)
                {
                    contentItem.AttachedObjectChildren = etude.Hypothese.ToList<object>();
                    contentItem.Icon = etude.GetFontWelvovoIcon();
                    contentItem.VisibilityIcone = Visibility.Visible;
                    contentItem.ToolTipIcone = null;
                }
                else //Etude en cours de creation
                {
                    // The icon is still computed but hidden. Children and subtitles are only
                    // filled when hypotheses exist.
                    contentItem.Icon = etude.GetFontWelvovoIcon();
                    contentItem.VisibilityIcone = Visibility.Hidden;
                    var collection = etude.Hypothese;
                    if (collection != null && collection.Any())
                    {
                        contentItem.AttachedObjectChildren = collection.ToList<object>();
                        contentItem.SousTitres = collection.Where(obj => obj.Nom != string.Empty).Select(obj => obj.Nom).ToList();
                    }
                }

                listContentItems.Add(contentItem);
            }
        }
        #endregion

        #region GetListItems
        /// <summary>
        /// Places one group in the output according to KindOfList. GroupByLevel2 nests groups under
        /// a shared labelled parent, GroupByLevel1 merges every row into one flat list, and
        /// GroupByLabel adds each group directly.
        /// </summary>
        private static void GetListItems(ObservableCollection<IListGeneric> listGroupByItems, TorverenListView customListView
            , HeaderItem headerItem, List<ContentItem> contentItems, string groupByLabel, object attachedObject)
        {
            switch (customListView.KindOfList)
            {
                case KindOfGroupBy.ListeGroupeHierarchique:
                    var listGroupItem = GetListGroupItems(customListView.KindOfList, headerItem, contentItems, attachedObject);

                    // A new parent starts when none exists yet or its label does not contain this
                    // one. This is a substring test: D then E starts a new parent, while an empty
                    // label always matches the current parent.
                    if (HierarchicalListGroupItems == null || !HierarchicalListGroupItems.GroupByLabel.Contains(groupByLabel))
                    {
                        HierarchicalListGroupItems = new HierarchicalListGroupItems()
                        {
                            GroupByLabel = groupByLabel,
                            KindOfList = customListView.KindOfList
                        };
                        listGroupByItems.Add(HierarchicalListGroupItems);
                    }
                    // The group joins the current parent, whether that parent was just created or
                    // kept from the previous call.
                    HierarchicalListGroupItems.ListGroupItems.Add(listGroupItem);
                    break;
                case KindOfGroupBy.Liste:
                    // Groups with no rows are skipped, so an empty month or client adds nothing in
                    // this mode.
                    if (contentItems.Any())
                    {
                        // The first non-empty group creates the single flat list. Later groups add
                        // their rows to it, and their headers are dropped. The cast in the else
                        // branch relies on index 0 always being that flat list, which holds
                        // because each conversion starts from an empty collection.
                        if (listGroupByItems.Count == 0)
                        {
                            var listGenericItems = GetListGenericItem(customListView.KindOfList, contentItems);
                            listGroupByItems.Add(listGenericItems);
                        }
                        else
                            ((ListGenericItems)listGroupByItems[0]).ContentItems.AddRange(contentItems);
                    }
                    break;
                case KindOfGroupBy.ListeGroupe:
                    var listGroupItem2 = GetListGroupItems(customListView.KindOfList, headerItem, contentItems, attachedObject);
                    // One entry per call, each with its own header and attached object, in the
                    // order the fillers produce them.
                    listGroupByItems.Add(listGroupItem2);
                    break;
            }
        }
        private static ListGenericItems GetListGenericItem(KindOfGroupBy kindOfList, List<ContentItem> contentItems)
        {
            // Wraps the rows in the flat container used by GroupByLevel1; the list instance is
            // stored, not copied.
            return new ListGenericItems()
            {
                KindOfList = kindOfList,
                ContentItems = contentItems
            };
        }
        private static ListGroupItems GetListGroupItems(KindOfGroupBy kindOfList, HeaderItem headerItem, List<ContentItem> contentItems, object attachedObject)
        {
            // Bundles header, rows and the attached object; for client groups the attached object
            // is the client.
            return new ListGroupItems()
            {
                AttachedObject = attachedObject,
                KindOfList = kindOfList,
                HeaderItems = headerItem,
                ContentItems = contentItems
            };
        }
        private static HeaderItem GetHeaderItems(string label, IEnumerable<object> collection)
        {
            // Text2 holds the count label computed from the collection by GetCountLabel.
            return new HeaderItem()
            {
                Text1 = label,
                Text2 = collection.GetCountLabel(),
            };
        }
        #endregion

        #endregion

        #region ToolBarTitreEtudeBrush
        /// <summary>
        /// Defaults to the shared black brush.
        /// </summary>
        public Brush ToolBarTitreEtudeBrush
        {
            get => (Brush)GetValue(ToolBarTitreEtudeBrushProperty);
            set => SetValue(ToolBarTitreEtudeBrushProperty, value);
        }

        public static readonly DependencyProperty ToolBarTitreEtudeBrushProperty =
            DependencyProperty.Register(nameof(ToolBarTitreEtudeBrush), typeof(Brush), typeof(TorverenListView), new UIPropertyMetadata(Brushes.Black));

        public new const string ToolBarTitreEtudeBrushPropertyName = nameof(ToolBarTitreEtudeBrush);
        #endregion

        #region ToolBarTitreEtudeFontSize
        /// <summary>
        /// Defaults to a font size of 20.
        /// </summary>
        public double ToolBarTitreEtudeFontSize
        {
            get => (double)GetValue(ToolBarTitreEtudeFontSizeProperty);
            set => SetValue(ToolBarTitreEtudeFontSizeProperty, value);
        }

        public static readonly DependencyProperty ToolBarTitreEtudeFontSizeProperty =
            DependencyProperty.Register(nameof(ToolBarTitreEtudeFontSize), typeof(double), typeof(TorverenListView), new UIPropertyMetadata((double)20));

        public new const string ToolBarTitreEtudeFootSizePropertyName = nameof(ToolBarTitreEtudeFontSize);
        #endregion


        #region ToolBarTitreEtudeActionsVisibility

        public int ToolBarTitreEtudeActionsVisibility
        {
            get => (int)GetValue(ToolBarTitreEtudeActionsVisibilityProperty);
            set => SetValue(ToolBarTitreEtudeActionsVisibilityProperty, value);
        }
        /// <summary>
        /// Integer setting whose default is 1.
        /// </summary>
        public static readonly DependencyProperty ToolBarTitreEtudeActionsVisibilityProperty =
            DependencyProperty.Register(nameof(ToolBarTitreEtudeActionsVisibility), typeof(int), typeof(TorverenListView), new UIPropertyMetadata( 1));

        public new const string ToolBarTitreEtudeActionsVisibilityPropertyName = nameof(ToolBarTitreEtudeActionsVisibility);
        #endregion  
        #region ToolBarTitreEtudeActions

        public IList ToolBarTitreEtudeActions
        {
            get => (IList)GetValue(ToolBarTitreEtudeActionsProperty);
            set => SetValue(ToolBarTitreEtudeActionsProperty, value);
        }

        public static readonly DependencyProperty ToolBarTitreEtudeActionsProperty =
            DependencyProperty.Register(nameof(ToolBarTitreEtudeActions), typeof(IList), typeof(TorverenListView), new UIPropertyMetadata());

        public new const string ToolBarTitreEtudeActionsPropertyName = nameof(ToolBarTitreEtudeActions);



        #endregion


        #region ListActionsToolBarClient

        public IList ListActionsToolBarClient
        {
            get => (IList)GetValue(ListActionsToolBarClientProperty);
            set => SetValue(ListActionsToolBarClientProperty, value);
        }

        public static readonly DependencyProperty ListActionsToolBarClientProperty =
            DependencyProperty.Register(nameof(ListActionsToolBarClient), typeof(IList), typeof(TorverenListView), new PropertyMetadata());

        public new const string ListActionsToolBarClientPropertyName = nameof(ListActionsToolBarClient);
        #endregion

        #region ToolBarHeaderActionsVisibility

        /// <summary>
        /// Integer setting whose default is 1, like ToolBarTitreEtudeActionsVisibility.
        /// </summary>
        public int ToolBarHeaderActionsVisibility
        {
            get => (int)GetValue(ToolBarHeaderActionsVisibilityProperty);
            set => SetValue(ToolBarHeaderActionsVisibilityProperty, value);
        }

        public static readonly DependencyProperty ToolBarHeaderActionsVisibilityProperty =
            DependencyProperty.Register(nameof(ToolBarHeaderActionsVisibility), typeof(int), typeof(TorverenListView), new UIPropertyMetadata(1));

        public new const string ToolBarHeaderActionsVisibilityPropertyName = nameof(ToolBarHeaderActionsVisibility);
        #endregion



        #region Private and Protected Methods
        /// <summary>
        /// Raised only for GroupByItemsList; the dependency properties notify through the WPF
        /// property system instead.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary> Notifies subscribers of the property change. </summary>
        /// <param name="propertyName"> Name of the property. </param>
        protected void NotifyPropertyChanged(String propertyName)
        {
            // The handler is read once through the null-conditional call, so having no subscribers
            // does nothing.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        private void TextBlock_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            var editor = sender as TextBlock;
            // The TextBlock's Tag is passed through unchanged as the command parameter.
            SupprHypotheseCommand.Execute(editor.Tag);
        }
        #endregion
    }
}
