/*
 * Popup list entry that pairs a label and a content object with the content's data context.
 */
namespace Welvovo.Controls.VNext.ControlesUtilisateur.Models
{
    public class ListPopupVNextItem
    {
        public string ContentToDisplayLabel { get; set; }
        public object ContentToDisplay { get; set; }
        public object DataContextForContent { get; set; }
    }
}
