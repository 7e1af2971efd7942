/*
 * Defines a user control for a radio-style text button, configured through dependency properties
 * for font size, width, height, text, group name, checked state, an integer corner radius and a
 * checked command. Hosts set or bind these values, and the class itself only runs
 * InitializeComponent in its constructor. Unless overridden, a button has font size 20.0, is 174.0
 * wide and 80.0 high, has empty text and group name, and is unchecked. It also starts with a
 * radius of 0 and no command attached.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;

public partial class BoutonsRadioText : UserControl, INotifyPropertyChanged
{
    #region FontSize

    public const string FontSizeBoutonsRadiosTextPropertyName = "FontSizeBoutonsRadiosText";

    public static readonly DependencyProperty FontSizeBoutonsRadiosTextProperty = DependencyProperty.Register(FontSizeBoutonsRadiosTextPropertyName, typeof(double), typeof(BoutonsRadioText), new UIPropertyMetadata(20.0));

    public double FontSizeBoutonsRadiosText
    {
        // The default is written as 20.0 because Register checks the default against the declared
        // double type, and an int literal 20 would make registration throw.
        get { return (double)GetValue(FontSizeBoutonsRadiosTextProperty); }
        set
        {
            SetValue(FontSizeBoutonsRadiosTextProperty, value);
        }
    }

    #endregion FontSize

    #region Width_Button

    /// <summary>
    /// Largeur du bouton
    /// </summary>
    public const string WidthButtonPropertyName = "WidthButton";

    /// <summary>
    /// Largeur du bouton
    /// </summary>
    public static readonly DependencyProperty WidthButtonProperty = DependencyProperty.Register(WidthButtonPropertyName, typeof(double), typeof(BoutonsRadioText), new UIPropertyMetadata(174.0));

    /// <summary>
    /// Largeur du bouton
    /// </summary>
    public double WidthButton
    {
        // The default width is 174.0; like every default here, it is one boxed value shared by all
        // instances.
        get { return (double)GetValue(WidthButtonProperty); }
        set
        {
            SetValue(WidthButtonProperty, value);
        }
    }

    #endregion

    #region Height_Button

    /// <summary>
    /// Hauteur du bouton
    /// </summary>
    public const string HeightButtonPropertyName = "HeightButton";

    /// <summary>
    /// Hauteur du bouton
    /// </summary>
    public static readonly DependencyProperty HeightButtonProperty = DependencyProperty.Register(HeightButtonPropertyName, typeof(double), typeof(BoutonsRadioText), new UIPropertyMetadata(80.0));

    /// <summary>
    /// Hauteur du bouton
    /// </summary>
    public double HeightButton
    {
        // The default height is 80.0, so a button whose width and height are both left unset is
        // 174.0 by 80.0.
        get { return (double)GetValue(HeightButtonProperty); }
        set
        {
            SetValue(HeightButtonProperty, value);
        }
    }

    #endregion

    #region TextButton

    /// <summary>
    /// Texte du bouton
    /// </summary>
    public const string TextButtonPropertyName = "TextButton";

    /// <summary>
    /// Texte du bouton
    /// </summary>
    public static readonly DependencyProperty TextButtonProperty = DependencyProperty.Register(TextButtonPropertyName, typeof(string), typeof(BoutonsRadioText), new UIPropertyMetadata(string.Empty));

    /// <summary>
    /// Texte du bouton
    /// </summary>
    public string TextButton
    {
        // The default is an empty string, not null.
        get { return (string)GetValue(TextButtonProperty); }
        set
        {
            SetValue(TextButtonProperty, value);
        }
    }

    #endregion

    #region GroupNameButton

    /// <summary>
    /// Le nom du groupe auquel appartient le bouton
    /// </summary>
    public const string GroupNameButtonPropertyName = "GroupNameButton";

    /// <summary>
    /// Le nom du groupe auquel appartient le bouton
    /// </summary>
    public static readonly DependencyProperty GroupNameButtonProperty = DependencyProperty.Register(GroupNameButtonPropertyName, typeof(string), typeof(BoutonsRadioText), new UIPropertyMetadata(string.Empty));

    /// <summary>
    /// Gets or sets the name of the group button.
    /// </summary>
    /// <value>
    /// The name of the group button.
    /// </value>
    public string GroupNameButton
    {
        // The default is an empty string. This class only stores the group name, and how buttons
        // with the same name interact is not handled here.
        get { return (string)GetValue(GroupNameButtonProperty); }
        set
        {
            SetValue(GroupNameButtonProperty, value);
        }
    }

    #endregion

    #region IsCheckedButton

    /// <summary>
    /// Bouton coché
    /// </summary>
    public const string IsCheckedButtonPropertyName = "IsCheckedButton";

    /// <summary>
    /// Bouton coché
    /// </summary>
    public static readonly DependencyProperty IsCheckedButtonProperty = DependencyProperty.Register(IsCheckedButtonPropertyName, typeof(bool), typeof(BoutonsRadioText), new UIPropertyMetadata(false));

    /// <summary>
    /// Bouton coché
    /// </summary>
    public bool IsCheckedButton
    {
        // The default is false. Nothing in this class unchecks other buttons that share the same
        // GroupNameButton; the flag changes only through SetValue, a binding or the property
        // system.
        get { return (bool)GetValue(IsCheckedButtonProperty); }
        set
        {
            SetValue(IsCheckedButtonProperty, value);
        }
    }

    #endregion

    #region CornerRadiusButton

    /// <summary>
    /// CornerRadius du bouton
    /// </summary>
    public const string CornerRadiusButtonPropertyName = "CornerRadiusButton";

    /// <summary>
    /// CornerRadius du bouton
    /// </summary>
    public static readonly DependencyProperty CornerRadiusButtonProperty = DependencyProperty.Register(CornerRadiusButtonPropertyName, typeof(int), typeof(BoutonsRadioText), new UIPropertyMetadata(0));

    /// <summary>
    /// CornerRadius du bouton
    /// </summary>
    public int CornerRadiusButton
    {
        // The property is typed int, not CornerRadius, so it holds whole numbers only; assigning a
        // double or a CornerRadius through SetValue fails the property's type check. The default
        // is 0.
        get { return (int)GetValue(CornerRadiusButtonProperty); }
        set
        {
            SetValue(CornerRadiusButtonProperty, value);
        }
    }

    #endregion

    #region Command

    public const string CheckedCommandPropertyName = "CheckedCommand";

    /// <summary>
    /// The property is registered through nameof(CheckedCommand), so CheckedCommandPropertyName
    /// must keep the same text. The default null means no command is attached.
    /// </summary>
    public static readonly DependencyProperty CheckedCommandProperty = DependencyProperty.Register(nameof(CheckedCommand), typeof(ICommand), typeof(BoutonsRadioText), new UIPropertyMetadata(null));

    public ICommand CheckedCommand
    {
        get { return (ICommand)GetValue(CheckedCommandProperty); }
        set
        {
            SetValue(CheckedCommandProperty, value);
        }
    }

    #endregion Command

    public event PropertyChangedEventHandler PropertyChanged;
    protected void OnPropertyChanged(string propertyName)
    {
        // The null-conditional call raises nothing when no handler is attached.
        PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }

    public BoutonsRadioText()
    {
        // Loads the control's markup; values a host sets on the element are applied after this,
        // over the registered defaults.
        InitializeComponent();
    }
}
