/*
 * A plain item whose image link, title, type, link and date are all strings, serialised as an XML
 * root element named Focus with no namespace.
 */
using System.Xml.Serialization;

namespace Welvovo.Model.Focus
{
    [XmlRoot("Focus", Namespace = "", IsNullable = false)]
    public class Focus
    {
        public string ImageLink { get; set; }
        public string Titre { get; set; }
        public string Type { get; set; }
        public string Link { get; set; }
        /// <summary>
        /// The date is kept as text; nothing here parses or checks it.
        /// </summary>
        public string Date { get; set; }
    }
}
