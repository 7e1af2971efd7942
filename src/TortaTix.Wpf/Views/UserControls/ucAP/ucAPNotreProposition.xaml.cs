/*
 * Provides a user control whose markup holds only an empty grid. The constructor loads it and does
 * nothing more.
 */
using System.Windows;
using System.Windows.Controls;


namespace TortaTix.Wpf.Views.UserControls.ucAP
{
    /// <summary>
    /// Logique d'interaction pour ucAPNotreProposition.xaml
    /// </summary>
    public partial class ucAPNotreProposition : UserControl
    {
        public ucAPNotreProposition()
        {
            InitializeComponent();
        }
    }
}
