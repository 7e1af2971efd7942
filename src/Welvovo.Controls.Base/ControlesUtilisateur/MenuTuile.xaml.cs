/*
 * Saves and restores the layout of a DevExpress tile layout, but only for an instance named
 * "MenuAccueil"; every other instance only sets IsLoadedOk on load. The constructor resolves the
 * save file under the user's roaming application data folder and hooks load, unload and tile move;
 * load hooks application exit. On load, each tile is named after its PersistID, the layout
 * control reads its own XML, and then a second pass over the same file restores per-tile settings
 * such as visibility, item count, size and the sort and date filter choices. Saving also takes two
 * steps.
 * The layout control writes the file first, then AddCustomAttibutes reloads it, adds the extra
 * attributes to each Element whose ID matches a tile, and saves it again. Both passes share
 * SaveTileLayoutAccueilPath as their only state.
 */
using DevExpress.Xpf.Core;
using DevExpress.Xpf.LayoutControl;
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Xml;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    public partial class MenuTuile : UserControl
    {
        /// <summary>
        /// Property-name strings that match the nameof names the dependency properties below are
        /// registered with.
        /// </summary>
        public const string IsLoadedOkPropertyName = "IsLoadedOk";
        public const string MenuParametrageTuileVisibilityPropertyName = "MenuParametrageTuileVisibility";
        public const string TuileCollectionPropertyName = "TuileCollection";

        /// <summary>
        /// Holds only the file name at first; the constructor replaces it with the full path, which
        /// it may do because readonly fields can be assigned in a constructor.
        /// </summary>
        private readonly string SaveTileLayoutAccueilPath = "SaveTileLayout.xml";
        public MenuTuile()
        {
            InitializeComponent();

            // Starts with an empty list, so the property is not null after construction unless a
            // binding or caller replaces it.
            TuileCollection = new List<Tuile>();
            // Bindings inside the grid resolve against this control's own properties.
            this.MenuTuileControl.DataContext = this;
            
            // Builds the folder "<roaming AppData>/Welvovo"; Windows accepts the forward slash as
            // a separator.
            string actual = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            actual += @"/Welvovo";
            if (!Directory.Exists(actual))
            {
                // Creating the folder up front means the XmlWriter in SaveTiles does not fail on a
                // missing directory.
                Directory.CreateDirectory(actual);
            }
            // Example: "SaveTileLayout.xml" becomes "<roaming
            // AppData>/Welvovo\SaveTileLayout.xml".
            SaveTileLayoutAccueilPath = System.IO.Path.Combine(actual, SaveTileLayoutAccueilPath);

            MenuTuileLayoutControl.Loaded += MenuTuileLayoutControl_Loaded;
            MenuTuileLayoutControl.ItemPositionChanged += MenuTuileLayoutControl_ItemPositionChanged;
            this.MenuTuileLayoutControl.Unloaded += this.MenuTuileLayoutControl_Unloaded;
        }
        #region Save Tiles
        /// <summary>
        /// Every save trigger checks the same "MenuAccueil" name, so other menus never write the
        /// shared file.
        /// </summary>
        private void MenuTuileLayoutControl_Unloaded(object sender, RoutedEventArgs e)
        {
            System.Windows.Application.Current.Exit -= this.Current_Exit;
            if (this.Name == "MenuAccueil")
            {
                SaveTiles();
            }
        }
        private void Current_Exit(object sender, ExitEventArgs e)
        {
            if (this.Name == "MenuAccueil")
            {
                SaveTiles();
            }
        }
        /// <summary>
        /// Fires when the user drags a tile to a new position, so the new order is saved right
        /// away.
        /// </summary>
        private void MenuTuileLayoutControl_ItemPositionChanged(object sender, ValueChangedEventArgs<int> e)
        {
            if (this.Name == "MenuAccueil")
            {
                SaveTiles();
            }
        }

        private void myMenuItem_Click(object sender, RoutedEventArgs e)
        {
            if (this.Name == "MenuAccueil")
            {
                SaveTiles();
            }
        }

        /// <summary>
        /// Attached to each tile in MenuTuileLayoutControl_Loaded; it saves the size and filter
        /// choices made from a tile's own context menu.
        /// </summary>
        private void Tile_ContextMenuClosing(object sender, ContextMenuEventArgs e)
        {
            if (this.Name == "MenuAccueil")
            {
                SaveTiles();
            }
        }

        /// <summary>
        /// Save in xml the current order of Tiles. When Name is MenuAccueil
        /// </summary>
        private void SaveTiles()
        {
            // XmlWriter.Create overwrites any existing file, so each save starts from the layout
            // control's fresh output.
            XmlWriter writerAccueil = XmlWriter.Create(SaveTileLayoutAccueilPath, new XmlWriterSettings { Indent = true, IndentChars = "\t" });
            MenuTuileLayoutControl.WriteToXML(writerAccueil);
            // The writer must be closed so its content is flushed to disk before
            // AddCustomAttibutes loads the same file.
            writerAccueil.Close();
            AddCustomAttibutes();
        }
        #endregion
        #region MenuLoaded
        /// <summary>
        /// Restore order matters: tiles must be named and registered before ReadFromXML, and the
        /// custom attributes are applied after it so they are set on top of the restored layout.
        /// </summary>
        private void MenuTuileLayoutControl_Loaded(object sender, RoutedEventArgs e)
        {
            // Saving on application exit covers a shutdown in which the control is never unloaded;
            // the handler is held only while the control is loaded.
            System.Windows.Application.Current.Exit -= this.Current_Exit;
            System.Windows.Application.Current.Exit += this.Current_Exit;
            if (this.Name == "MenuAccueil")
            {
                foreach (Tile tile in MenuTuileLayoutControl.Children.OfType<Tile>())
                {
                    // Every Tile child is cast to Tuile, so a plain Tile here would throw
                    // InvalidCastException. The PersistID must be unique and a valid WPF element
                    // name, because RegisterName rejects duplicates.
                    tile.Name = ((Tuile)tile).PersistID;
                    tile.ContextMenuClosing -= Tile_ContextMenuClosing;
                    tile.ContextMenuClosing += Tile_ContextMenuClosing;
                    if (this.FindName(tile.Name) == null)
                    {
                        this.RegisterName(tile.Name, tile);
                    }
                }
                // On first run no file exists, so the tiles keep their declared layout and
                // IsLoadedOk is still set.
                if (File.Exists(SaveTileLayoutAccueilPath))
                {
                    using (XmlReader rd = XmlReader.Create(SaveTileLayoutAccueilPath))
                    {
                        MenuTuileLayoutControl.ReadFromXML(rd);
                        rd.Close();
                    }
                    ReadCustomAttributes();
                }
            }
            // Set for every instance, not only "MenuAccueil", once any restore has finished.
            IsLoadedOk = true;
        }

        /// <summary>
        /// Read custom attributes in Tile.
        /// </summary>
        private void ReadCustomAttributes()
        {
            // Reads the file a second time with XmlDocument, because ReadFromXML ignores the extra
            // attributes that AddCustomAttibutes wrote.
            XmlDocument doc = new XmlDocument();
            doc.Load(SaveTileLayoutAccueilPath);

            // Only Element nodes directly under the TileLayoutControl root are visited. Each one
            // is expected to carry an ID attribute, which is compared with the tiles' PersistID.
            XmlNodeList nodeList = doc.SelectNodes("/TileLayoutControl/Element");
            foreach (XmlNode node in nodeList)
            {
                var attributes = node.Attributes;
                Tuile tuileCorrespondante = this.MenuTuileLayoutControl.Children.OfType<Tuile>().FirstOrDefault(obj => obj.PersistID == attributes["ID"].Value);

                // Elements whose ID matches no current tile, for example a tile that no longer
                // exists, are skipped.
                if(tuileCorrespondante != null)
                {
                    //IsFlowBreak
                    string strIsFlowBreak = attributes["IsFlowBreak"]?.Value;
                    // A missing or empty attribute leaves the tile's current value unchanged.
                    // Convert.ToBoolean accepts "True" or "False" in any case and throws
                    // FormatException on anything else.
                    if (!String.IsNullOrEmpty(strIsFlowBreak))
                    {
                        tuileCorrespondante.FlowBreak = System.Convert.ToBoolean(strIsFlowBreak);
                    }
                    //Visibility
                    string strVisibility = attributes["Visibility"]?.Value;
                    if (!String.IsNullOrEmpty(strVisibility))
                    {
                        // Enum.Parse throws on a name that is not a Visibility member. The saved
                        // values come from Visibility.ToString(), e.g. "Collapsed".
                        Visibility v = (Visibility)Enum.Parse(typeof(Visibility), strVisibility);
                        tuileCorrespondante.Visibility = v;
                    }
                    //NbElementsAffiches
                    string strNbElementsAffiches = attributes["NbElementsAffiches"]?.Value;
                    if (!String.IsNullOrEmpty(strNbElementsAffiches))
                    {
                        int nb = System.Convert.ToInt32(strNbElementsAffiches);
                        tuileCorrespondante.NbElementsAffiches = nb;
                    }
                    //Size
                    VerifyBySize(attributes, tuileCorrespondante);
                    // CheckByDateDepartRetraite
                    VerifyByDateDepartRetraite(attributes, tuileCorrespondante);
                    // Verify checked by tri
                    VerifyTriBy(attributes, tuileCorrespondante);
                }
            }
        }

        /// <summary>
        /// Restores the size and ticks the matching size option: Small sets IsCheckedMoyen, Large
        /// sets IsCheckedLarge and ExtraLarge sets IsCheckedGrand. Any other size sets no flag.
        /// </summary>
        private void VerifyBySize(XmlAttributeCollection attributes, Tuile tuileCorrespondante)
        {
            string strSize = attributes["SizeTile"]?.Value;
            if (!string.IsNullOrEmpty(strSize))
            {
                // The TryParse result is ignored, so an unparsable value still assigns
                // default(TileSize).
                Enum.TryParse<TileSize>(strSize, out TileSize size);
                tuileCorrespondante.SizeTile = size;
                switch (size)
                {
                    case TileSize.Small:
                        tuileCorrespondante.IsCheckedMoyen = true;
                        break;
                    case TileSize.Large:
                        tuileCorrespondante.IsCheckedLarge = true;
                        break;
                    case TileSize.ExtraLarge:
                        tuileCorrespondante.IsCheckedGrand = true;
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// For each of the 6-month, 1-year and 2-year filters, restores the stored flag and, when
        /// it is true, runs the matching command with a null parameter if that command exists. When
        /// several flags are true, all their commands run in that order.
        /// </summary>
        private static void VerifyByDateDepartRetraite(XmlAttributeCollection attributes, Tuile tuileCorrespondante)
        {
            string strIsChecked6Mois = attributes["IsChecked6Mois"]?.Value;
            if (!string.IsNullOrEmpty(strIsChecked6Mois))
            {
                bool b = Convert.ToBoolean(strIsChecked6Mois);
                tuileCorrespondante.IsChecked6mois = b;
                if (b && tuileCorrespondante.Dans6MoisCommand != null)
                {
                    tuileCorrespondante.Dans6MoisCommand.Execute(null);
                }
            }
            string strIsChecked1an = attributes["IsChecked1an"]?.Value;
            if (!string.IsNullOrEmpty(strIsChecked1an))
            {
                bool b = Convert.ToBoolean(strIsChecked1an);
                tuileCorrespondante.IsChecked1an = b;
                if (b && tuileCorrespondante.Dans1AnCommand != null)
                {
                    tuileCorrespondante.Dans1AnCommand.Execute(null);
                }
            }
            string strIsChecked2ans = attributes["IsChecked2ans"]?.Value;
            if (!string.IsNullOrEmpty(strIsChecked2ans))
            {
                bool b = Convert.ToBoolean(strIsChecked2ans);
                tuileCorrespondante.IsChecked2ans = b;
                if (b && tuileCorrespondante.Dans2AnsCommand != null)
                {
                    tuileCorrespondante.Dans2AnsCommand.Execute(null);
                }
            }
        }

        /// <summary>
        /// Same pattern for the sort choices (age, alphabetical order, modification date): assign
        /// the flag, then run the command only when the flag is true and the command is set.
        /// </summary>
        private void VerifyTriBy(XmlAttributeCollection attributes, Tuile tuileCorrespondante)
        {
            string strIsCheckedAge = attributes["IsCheckedAge"]?.Value;
            if (!string.IsNullOrEmpty(strIsCheckedAge))
            {
                bool b = Convert.ToBoolean(strIsCheckedAge);
                tuileCorrespondante.IsCheckedAge = b;
                if (b && tuileCorrespondante.ByAgeCommand != null)
                {
                    tuileCorrespondante.ByAgeCommand.Execute(null);
                }
            }
            string strisCheckedOrdreAlpha = attributes["IsCheckedOrdreAlpha"]?.Value;
            if (!string.IsNullOrEmpty(strisCheckedOrdreAlpha))
            {
                bool b = Convert.ToBoolean(strisCheckedOrdreAlpha);
                tuileCorrespondante.IsCheckedOrdreAlpha = b;
                if (b && tuileCorrespondante.ByOrdreAlphaCommand != null)
                {
                    tuileCorrespondante.ByOrdreAlphaCommand.Execute(null);
                }
            }
            string strIsCheckedDateModif = attributes["IsCheckedDateModif"]?.Value;
            if (!string.IsNullOrEmpty(strIsCheckedDateModif))
            {
                bool b = Convert.ToBoolean(strIsCheckedDateModif);
                tuileCorrespondante.IsCheckedDateModif = b;
                if (b && tuileCorrespondante.ByDateModificationCommand != null)
                {
                    tuileCorrespondante.ByDateModificationCommand.Execute(null);
                }
            }
        }

        enum OS { Vista, _7, _8, _10 };

        /// <summary>
        /// Add custom attributes in xml Element Node of Tile
        /// </summary>
        private void AddCustomAttibutes()
        {
            // Tracks the last non-empty group seen in document order. Example: tiles A(G1), B(G1),
            // C(G2), D(no group), E(G2) give FlowBreak to A and C only. D is skipped because its
            // group is empty, and E matches the remembered G2.
            string strGroupName = String.Empty;
            XmlDocument doc = new XmlDocument();
            doc.Load(SaveTileLayoutAccueilPath);

            // Walks the same Element nodes as ReadCustomAttributes, so an attribute written here
            // is read back there under the same name.
            XmlNodeList nodeList = doc.SelectNodes("/TileLayoutControl/Element");

            foreach (XmlNode node in nodeList)
            {
                var attributes = node.Attributes;
                Tuile tuileCorrespondante = this.MenuTuileLayoutControl.Children.OfType<Tuile>().FirstOrDefault(obj => obj.PersistID == attributes["ID"].Value);

                if (tuileCorrespondante != null)
                {
                    if (strGroupName != tuileCorrespondante.GroupName && !string.IsNullOrEmpty(tuileCorrespondante.GroupName))
                    {
                        strGroupName = tuileCorrespondante.GroupName;
                        tuileCorrespondante.GroupName = strGroupName;
                        tuileCorrespondante.FlowBreak = true;
                    }

                    // Values are written with ToString, so booleans become "True" or "False" and
                    // enums become member names. These are exactly the forms that
                    // Convert.ToBoolean, Enum.Parse and Enum.TryParse read back.
                    XmlAttribute attrVisibility = doc.CreateAttribute("Visibility");
                    attrVisibility.Value = tuileCorrespondante.Visibility.ToString();
                    XmlAttribute attrNbElementsAffiches = doc.CreateAttribute("NbElementsAffiches");
                    attrNbElementsAffiches.Value = tuileCorrespondante.NbElementsAffiches.ToString();
                    XmlAttribute attrIsCheckedAge = doc.CreateAttribute("IsCheckedAge");
                    attrIsCheckedAge.Value = tuileCorrespondante.IsCheckedAge.ToString();
                    XmlAttribute attrIsCheckedOrdreAlpha = doc.CreateAttribute("IsCheckedOrdreAlpha");
                    attrIsCheckedOrdreAlpha.Value = tuileCorrespondante.IsCheckedOrdreAlpha.ToString();
                    XmlAttribute attrIsCheckedDateModif = doc.CreateAttribute("IsCheckedDateModif");
                    attrIsCheckedDateModif.Value = tuileCorrespondante.IsCheckedDateModif.ToString();
                    XmlAttribute attrIsChecked6Mois = doc.CreateAttribute("IsChecked6Mois");
                    attrIsChecked6Mois.Value = tuileCorrespondante.IsChecked6mois.ToString();
                    XmlAttribute attrIsChecked1an = doc.CreateAttribute("IsChecked1an");
                    attrIsChecked1an.Value = tuileCorrespondante.IsChecked1an.ToString();
                    XmlAttribute attrIsChecked2ans = doc.CreateAttribute("IsChecked2ans");
                    attrIsChecked2ans.Value = tuileCorrespondante.IsChecked2ans.ToString();
                    XmlAttribute attrSizeTile = doc.CreateAttribute("SizeTile");
                    attrSizeTile.Value = tuileCorrespondante.Size.ToString();
                    // SetNamedItem replaces an existing attribute of the same name, so saving
                    // repeatedly never duplicates attributes.
                    node.Attributes.SetNamedItem(attrVisibility);
                    node.Attributes.SetNamedItem(attrNbElementsAffiches);
                    node.Attributes.SetNamedItem(attrIsCheckedAge);
                    node.Attributes.SetNamedItem(attrIsCheckedOrdreAlpha);
                    node.Attributes.SetNamedItem(attrIsCheckedDateModif);
                    node.Attributes.SetNamedItem(attrIsChecked6Mois);
                    node.Attributes.SetNamedItem(attrIsChecked1an);
                    node.Attributes.SetNamedItem(attrIsChecked2ans);
                    node.Attributes.SetNamedItem(attrSizeTile);
                }
            }
            // Overwrites the file that SaveTiles just wrote, now with the custom attributes added.
            doc.Save(SaveTileLayoutAccueilPath);
        }
        #endregion

        public class MenuForBase
        {
            public string PersistID { get; set; }
            public List<TuileForBase> ListTuileForBase { get; set; }
            public string Name { get; set; }
            public string OrderXml { get; set; }
        }

        #region DependancyProperty
        /// <summary>
        /// Defaults to false and becomes true at the end of MenuTuileLayoutControl_Loaded, so
        /// bindings can tell when the restore is finished.
        /// </summary>
        public bool IsLoadedOk
        {
            get { return (bool)GetValue(IsLoadedOkProperty); }
            set { SetValue(IsLoadedOkProperty, value); }
        }
        public static readonly DependencyProperty IsLoadedOkProperty =
            DependencyProperty.Register(nameof(IsLoadedOk), typeof(bool), typeof(MenuTuile),
                new UIPropertyMetadata(false));

        public bool MenuParametrageTuileVisibility
        {
            get { return (bool)GetValue(MenuParametrageTuileVisibilityProperty); }
            set { SetValue(MenuParametrageTuileVisibilityProperty, value); }
        }
        public static readonly DependencyProperty MenuParametrageTuileVisibilityProperty =
            DependencyProperty.Register(nameof(MenuParametrageTuileVisibility), typeof(bool), typeof(MenuTuile), new UIPropertyMetadata(false));

        /// <summary>
        /// No default value is given in the metadata, so the list comes from the constructor.
        /// BindsTwoWayByDefault makes bindings push changes back to their source without an
        /// explicit TwoWay mode.
        /// </summary>
        public IList TuileCollection
        {
            get { return (IList)GetValue(TuileCollectionProperty); }
            set { SetValue(TuileCollectionProperty, value); }
        }
        public static readonly DependencyProperty TuileCollectionProperty =
            DependencyProperty.Register(nameof(TuileCollection), typeof(IList), typeof(MenuTuile), new FrameworkPropertyMetadata { BindsTwoWayByDefault = true });

        /// <summary>
        /// Defaults to false.
        /// </summary>
        public bool AllowMoving
        {
            get { return (bool)GetValue(AllowMovingProperty); }
            set { SetValue(AllowMovingProperty, value); }
        }
        public static readonly DependencyProperty AllowMovingProperty =
            DependencyProperty.Register(nameof(AllowMoving), typeof(bool), typeof(MenuTuile), new PropertyMetadata(false));
        #endregion
    }
}
