/*
 * Shows a selectable tile made of an image button and a text button, and mirrors the selection as
 * "True" or "False" text in the two-way bound Result. IsSelected and Result feed each other: a
 * change to IsSelected runs UpdateTile, which repaints and rewrites Result, while an incoming
 * Result sets IsSelected. A click always goes through UpdateTile with true, so clicking selects
 * the tile and never clears it. Hovering an unselected tile previews the on brush until the mouse
 * leaves.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Welvovo.FontWelvovo;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    public partial class QuestionTile
    {
        /// <summary>
        /// Every real change runs UpdateTile; assigning the value the property already holds raises
        /// nothing, because the dependency property system skips equal values.
        /// </summary>
        public static readonly DependencyProperty IsSelectedProperty =
            DependencyProperty.Register("IsSelected",
                                        typeof(bool),
                                        typeof(QuestionTile),
                                        new PropertyMetadata(false, UpdateTile));

        public QuestionTile()
        {
            InitializeComponent();
        }

        static QuestionTile()
        {
            // Result keeps its empty default but binds two-way by default, so a binding on Result
            // needs no explicit Mode to send the tile's answer back to its source.
            ResultProperty.OverrideMetadata(typeof(QuestionTile),
                                            new FrameworkPropertyMetadata(string.Empty,
                                                                          FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, ResultPropertyChanged));

        }

        /// <summary>
        /// Only the exact text "True" selects the tile; any other non-blank text, such as "true" or
        /// "False", clears it, and null or whitespace leaves the selection as it is. The null that
        /// UpdateTile writes before the real value lands here and is ignored.
        /// </summary>
        private static void ResultPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var question = d as QuestionTile;
            if (question != null)
            {
                if (!string.IsNullOrWhiteSpace(e.NewValue?.ToString()))
                {
                    if (e.NewValue.ToString() == "True")
                    {
                        question.IsSelected = true;
                    }
                    else
                    {
                        question.IsSelected = false;
                    }
                }
            }
        }

        public bool IsSelected
        {
            get { return (bool)GetValue(IsSelectedProperty); }
            set { SetValue(IsSelectedProperty, value); }
        }

        private static void UpdateTile(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var tile = (d as QuestionTile);
            // When UpdateTile is reached from a click on an unselected tile, this assignment
            // changes the property and runs a nested UpdateTile before the rest of this method
            // continues.
            tile.IsSelected = (bool)e.NewValue;
            tile.UpdateColor();
            // Clearing Result first makes the next assignment a real change even when Result
            // already holds the same text, so the callback runs and the binding sees the value
            // again. Example: a selected tile clicked again goes "True", null, "True".
            tile.Result = null;
            tile.Result = tile.IsSelected.ToString();
        }

        public const string TileBtTextPropertyName = "TileBtText";
        public static readonly DependencyProperty TileBtTextProperty =
            DependencyProperty.Register(TileBtTextPropertyName,
                                        typeof(string),
                                        typeof(QuestionTile),
                                         new UIPropertyMetadata(string.Empty));

        public string TileBtText
        {
            get { return (string)GetValue(TileBtTextProperty); }
            set { SetValue(TileBtTextProperty, value); }
        }

        #region TileColorOff

        /// <summary>
        /// There is no change callback, so a new off brush shows only at the next UpdateColor call
        /// or when the mouse leaves an unselected tile.
        /// </summary>
        public const string TileColorOffPropertyName = "TileColorOff";
        public static readonly DependencyProperty TileColorOffProperty =
            DependencyProperty.Register(TileColorOffPropertyName,
                                        typeof(System.Windows.Media.Brush),
                                        typeof(QuestionTile),
                                        new UIPropertyMetadata(System.Windows.Media.Brushes.Black));

        public System.Windows.Media.Brush TileColorOff
        {
            get { return (System.Windows.Media.Brush)GetValue(TileColorOffProperty); }
            set { SetValue(TileColorOffProperty, value); }
        }
        #endregion TileColorOff

        #region TileColorOn

        public const string TileColorOnPropertyName = "TileColorOn";
        public static readonly DependencyProperty TileColorOnProperty =
            DependencyProperty.Register(TileColorOnPropertyName,
                                        typeof(System.Windows.Media.Brush),
                                        typeof(QuestionTile),
                                        new UIPropertyMetadata(System.Windows.Media.Brushes.Black, OnColorChanged));

        public System.Windows.Media.Brush TileColorOn
        {
            get { return (System.Windows.Media.Brush)GetValue(TileColorOnProperty); }
            set { SetValue(TileColorOnProperty, value); }
        }

        /// <summary>
        /// Repaints at once, so a new on brush shows immediately on a selected tile.
        /// </summary>
        private static void OnColorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var question = d as QuestionTile;
            if (question != null)
            {
                question.UpdateColor();
            }
        }

        #endregion TileColorOn

        #region GroupBlocIcon

        public const string GroupBlocIconPropertyName = "GroupBlocIcon";
        public static readonly DependencyProperty GroupBlocIconProperty =
            DependencyProperty.Register(GroupBlocIconPropertyName,
                                        typeof(FontWelvovoIconEnum),
                                        typeof(QuestionTile),
                                        new UIPropertyMetadata());

        #endregion GroupBlocIcon

        #region IconForeground

        public const string IconForegroundPropertyName = "IconForeground";
        public static readonly DependencyProperty IconForegroundProperty =
            DependencyProperty.Register(IconForegroundPropertyName,
                                        typeof(System.Windows.Media.Brush),
                                        typeof(QuestionTile),
                                        new UIPropertyMetadata(System.Windows.Media.Brushes.Black));

        #endregion IconForeground

        public FontWelvovoIconEnum GroupBlocIcon
        {
            get { return (FontWelvovoIconEnum)GetValue(GroupBlocIconProperty); }
            set { SetValue(GroupBlocIconProperty, value); }
        }

        public System.Windows.Media.Brush IconForeground
        {
            get { return (System.Windows.Media.Brush)GetValue(IconForegroundProperty); }
            set { SetValue(IconForegroundProperty, value); }
        }

        /// <summary>
        /// Paints both buttons from the current selection. It runs only from UpdateTile and
        /// OnColorChanged, so the buttons keep their markup colours until one of those runs.
        /// </summary>
        private void UpdateColor()
        {
            if (IsSelected)
            {
                this.btTileImage.BorderBrush = TileColorOn;
                this.btTileText.Background = TileColorOn;
            }
            else
            {
                this.btTileImage.BorderBrush = TileColorOff;
                this.btTileText.Background = TileColorOff;
            }
        }

        /// <summary>
        /// Shared by both buttons' MouseEnter; a selected tile already shows the on brush, so only
        /// an unselected one gets the preview.
        /// </summary>
        private void btTileImage_MouseEnter(object sender, MouseEventArgs e)
        {
            if (!IsSelected)
            {
                this.btTileImage.BorderBrush = TileColorOn;
                this.btTileText.Background = TileColorOn;
            }
        }

        /// <summary>
        /// Shared by both buttons' MouseLeave; undoes the hover preview of an unselected tile.
        /// </summary>
        private void btTileText_MouseLeave(object sender, MouseEventArgs e)
        {
            if (!IsSelected)
            {
                this.btTileImage.BorderBrush = TileColorOff;
                this.btTileText.Background = TileColorOff;
            }
        }

        /// <summary>
        /// The arguments always carry false as old and true as new, so every click selects the
        /// tile; a click on a selected tile still reruns UpdateTile and rewrites Result as "True".
        /// </summary>
        private void btTileImage_Click(object sender, RoutedEventArgs e)
        {
            DependencyPropertyChangedEventArgs arg = new DependencyPropertyChangedEventArgs(QuestionTile.IsSelectedProperty, false, true);

            QuestionTile.UpdateTile(this, arg);
        }
    }
}
