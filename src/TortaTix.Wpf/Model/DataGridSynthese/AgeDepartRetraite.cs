/*
 * Holds a departure age and its months as text, without change notification.
 */
namespace TortaTix.Wpf.Model.DataGridSynthese
{
    public class AgeDepartRetraite
    {
        public string AgeDepart { get; set; }

        public string AgeMoisDepart { get; set; }
    }
}
