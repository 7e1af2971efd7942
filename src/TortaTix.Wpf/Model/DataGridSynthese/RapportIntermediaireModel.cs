/*
 * Pairs a command with the parameter a bound control passes to it.
 */
using System.Windows.Input;

namespace TortaTix.Wpf.Model.DataGridSynthese
{
    public class RapportIntermediaireModel
    {
        public ICommand Command { get; set; }

        public object CommandParameter { get; set; }
    }
}
