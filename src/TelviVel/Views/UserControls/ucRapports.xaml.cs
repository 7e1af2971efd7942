using System.Windows;
using System.Windows.Controls;
using TelviVel.Model;

namespace TelviVel.Views.UserControls
{
    public partial class ucRapports : UserControl
    {
        /// <summary>
        /// Initializes a new instance of the ucRapports class.
        /// </summary>
        public ucRapports()
        {
            // Required to initialize variables
            InitializeComponent();
        }
    }
}
