/*
 * A grid that exposes a title string and an icon image as dependency properties, which its XAML
 * binds to by using the grid itself as data context.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour HeaderTile.xaml
    /// </summary>
    public partial class HeaderTile : Grid
    {
        public const string TitlePropertyName = "Title";
        public const string IconSourcePropertyName = "IconSource";


        public static readonly DependencyProperty TitleProperty =
          DependencyProperty.Register(TitlePropertyName, typeof(string), typeof(HeaderTile), new UIPropertyMetadata(""));

        public static readonly DependencyProperty IconSourceProperty =
            DependencyProperty.Register(IconSourcePropertyName, typeof(ImageSource), typeof(HeaderTile), new UIPropertyMetadata());

        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }

        public ImageSource IconSource
        {
            get { return (ImageSource)GetValue(IconSourceProperty); }
            set { SetValue(IconSourceProperty, value); }
        }

        public HeaderTile()
        {
            // This is set on the grid itself, so every binding inside it resolves against the
            // tile's Title and IconSource rather than an inherited context. That includes any
            // binding a consumer places on the tile without an explicit source.
            this.DataContext = this;
            this.InitializeComponent();
        }
    }
}
