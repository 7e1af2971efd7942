/*
 * A plain menu category: a numeric Id with its Lbelle text, without change notification.
 */
namespace TortaTix.Wpf.Model.STATUTREM.EcranSynthese
{
    public class CategorieMenu
    {
        public int Id { get; set; }
        public string Lbelle { get; set; }


    }
}
