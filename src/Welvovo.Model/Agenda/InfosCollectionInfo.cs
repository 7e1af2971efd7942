/*
 * Holds one entry read from XML and presents it as a list row through IItemForList. XmlSerializer
 * fills the stored members, which are plain auto-properties. Every display member is XmlIgnore, so
 * nothing shown in the list is written back to XML. The place and date subtitles, the icon and the
 * clickable flag are worked out again from the stored members on every read, so they follow later
 * changes with no refresh call.
 */
using System;
using System.Linq;
using System.Text;
using Welvovo.FontWelvovo;
using Welvovo.Model;
using System.Xml.Serialization;
using System.Windows;

namespace Welvovo.Model.Agenda
{
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class InfosCollectionInfo : IItemForList
    {
        /// <summary>
        /// Each date is serialized as its own DateRdv child element and kept as an unparsed string,
        /// so SousTitre2 shows it exactly as written.
        /// </summary>
        [System.Xml.Serialization.XmlArrayItemAttribute("DateRdv", IsNullable = false)]
        public string[] DatesRdv
        {
            get;
            set;
        }

        public string Icone
        {
            get;
            set;
        }

        public string Titre
        {
            get;
            set;
        }

        public string Description
        {
            get;
            set;
        }

        public string Link
        {
            get;
            set;
        }

        /// <summary>
        /// Each place is its own Lieu child element; the array may be null, and SousTitre1 treats
        /// null the same as empty.
        /// </summary>
        [System.Xml.Serialization.XmlArrayItemAttribute("Lieu", IsNullable = false)]
        public string[] Lieux
        {
            get;
            set;
        }

        /// <summary>
        /// Reads straight through to Titre, so the list's main title is the stored title with no
        /// formatting.
        /// </summary>
        [XmlIgnore]
        public string BigTitre
        {
            get => this.Titre;
            set { }
        }

        [XmlIgnore]
        public string SousTitre1
        {
            get
            {
                StringBuilder monBuilder = new StringBuilder();
                // Null or empty Lieux gives an empty string. Otherwise a separator follows each
                // entry whose value differs from the final entry's value, e.g. {"Paris","Lyon"}
                // gives "Paris . Lyon".
                if (this.Lieux != null && this.Lieux.Any())
                {
                    foreach (var d in this.Lieux)
                    {
                        monBuilder.Append(d);
                        if (this.Lieux.Last() != d)
                        {
                            monBuilder.Append(" . ");
                        }
                    }
                }
                return monBuilder.ToString();
            }
            set { }
        }

        [XmlIgnore]
        public string SousTitre2
        {
            get
            {
                StringBuilder monBuilder = new StringBuilder();
                // Same joining as SousTitre1, but over DatesRdv: {"a","b"} gives "a . b", and null
                // or empty gives "".
                if (this.DatesRdv != null && this.DatesRdv.Any())
                {
                    foreach (var d in this.DatesRdv)
                    {
                        monBuilder.Append(d);
                        if (this.DatesRdv.Last() != d)
                        {
                            monBuilder.Append(" . ");
                        }
                    }
                }
                return monBuilder.ToString();
            }
            set { }
        }

        /// <summary>
        /// These row extras are never read from XML: the tooltips and AttachedItem start null and
        /// the icon starts visible until a caller sets them.
        /// </summary>
        [XmlIgnore]
        public string ToolTipSousTitre2
        {
            get;
            set;
        } = null;

        [XmlIgnore]
        public string ToolTipIcone
        {
            get;
            set;
        } = null;

        [XmlIgnore]
        public Visibility VisibilityIcone
        {
            get;
            set;
        } = Visibility.Visible;

        [XmlIgnore]
        public object AttachedItem
        {
            get;
            set;
        } = null;

        [XmlIgnore]
        public FontWelvovoIconEnum FontWelvovoIcon
        {
            get
            {
                // Question_Circled is the result whenever Icone is null or empty; otherwise Icone
                // is parsed case-sensitively as a member name or numeric value of
                // FontWelvovoIconEnum.
                FontWelvovoIconEnum FontWelvovoIcon = FontWelvovoIconEnum.Question_Circled;

                if (!String.IsNullOrEmpty(Icone))
                {
                    Enum.TryParse(Icone, out FontWelvovoIcon);
                }
                return FontWelvovoIcon;
            }
            set { }
        }

        [XmlIgnore]
        public string GroupByProperty { get; set; } = null;

        [XmlIgnore]
        public bool EnableClickableEffect
        {
            get
            {
                // The row is clickable when either Link or Description is non-empty; false only
                // when both are null or empty.
                if (String.IsNullOrEmpty(this.Link) && String.IsNullOrEmpty(this.Description))
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }
            set { }
        }
    }
}
