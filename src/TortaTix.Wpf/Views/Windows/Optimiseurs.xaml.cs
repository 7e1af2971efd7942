/*
 * The optimisers (OptimiseursViewModel): each tile runs one of the commands given to Init; a tile raises TuileOptimiseur.CommandExecutedEvent, which closes the window.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.Windows
{
    public partial class Optimiseurs : Window
    {
        public Optimiseurs()
        {
            InitializeComponent();
        }
    }
}
