/*
 * Result tile data. Titre and Libelle are plain properties that raise no PropertyChanged.
 * ForegroundLibelle and Background go through SetProperty, which stores the value and notifies
 * bindings only when it differs from the current one, so only the colors update live.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.Models
{
    public class TuileResultat : ObservableObject
    {
        public string Titre { get; set; }

        public string Libelle { get; set; }

        private Brush foregroundLibelle;
        public Brush ForegroundLibelle
        {
            get { return foregroundLibelle; }
            set
            {
                SetProperty(ref foregroundLibelle, value, nameof(ForegroundLibelle));
            }
        }

        private Brush background;
        public Brush Background
        {
            get { return background; }
            set
            {
                SetProperty(ref background, value, nameof(Background));
            }
        }



    }
}
