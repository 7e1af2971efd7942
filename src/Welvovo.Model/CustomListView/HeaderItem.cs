/*
 * Two text lines shown as the header of a list group.
 */
namespace Welvovo.Model.CustomListView
{
    public class HeaderItem
    {
        public string Text1 { get; set; }
        public string Text2 { get; set; }
    }
}
