/*
 * Code-behind for the per-site licence screen; it only builds the XAML-defined layout and adds no
 * behaviour of its own.
 */
using System.Windows;
using System.Windows.Controls;
using TelviVel.ViewModels;
using Microsoft.VisualBasic;
using GalaSoft.MvvmLight.Messaging;
using System.Windows.Threading;

namespace TelviVel.Views.UserControls
{
    public partial class LicencesParSiteUC : UserControl
    {


        #region ----------Methods----------


        public LicencesParSiteUC()
        {
            InitializeComponent();
        }


        #endregion





    }
}
