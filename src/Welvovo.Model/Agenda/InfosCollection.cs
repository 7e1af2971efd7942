/*
 * XML root for XmlSerializer: an element named InfosCollection in no namespace, holding an Infos
 * element whose Info children fill the array.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace Welvovo.Model.Agenda

{
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace = "", IsNullable = false)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class InfosCollection
    {

        [System.Xml.Serialization.XmlArrayItemAttribute("Info", IsNullable = false)]
        public InfosCollectionInfo[] Infos
        {
            get;
            set;
        }
    }
}
