/*
 * Code-behind of a user control that only loads its XAML layout in the constructor and adds no
 * logic of its own.
 */
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Graphiques
{
    /// <summary>
    /// Logique d'interaction pour TuileEvolutionPensionsRetraite.xaml
    /// </summary>
    public partial class TuileEvolutionPensionsRetraite : UserControl
    {
        public TuileEvolutionPensionsRetraite()
        {
            InitializeComponent();
        }
    }
}
