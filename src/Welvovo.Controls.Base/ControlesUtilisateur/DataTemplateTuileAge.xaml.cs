/*
 * Loads the age-tile markup through InitializeComponent and adds no behaviour of its own.
 */
using System.Windows.Controls;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour DataTemplateTuileAge.xaml
    /// </summary>
    public partial class DataTemplateTuileAge : UserControl
    {
        public DataTemplateTuileAge()
        {
            InitializeComponent();
        }
    }
}
