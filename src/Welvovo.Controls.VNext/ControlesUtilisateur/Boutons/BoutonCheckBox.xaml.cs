/*
 * Defines a user control whose look and behaviour are set entirely through dependency properties:
 * a checked command, background, foreground and border brushes, a label group, a group name,
 * content text, a checked flag and a hover flag. Hosts set or bind these values, and each one
 * starts from the default given at registration. The control's only logic of its own is the pair
 * of mouse handlers. When the pointer enters they set IsMouseOverButton to true, and when it
 * leaves they set it back to false, so anything reading that property sees the current hover
 * state. InitializeComponent must run in the constructor before the generated members are used.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;

public partial class BoutonCheckBox : UserControl, INotifyPropertyChanged
{
    #region Command

    /// <summary>
    /// Each ...PropertyName constant must hold the same text as the name the property is registered
    /// under; here that name comes from nameof(CheckedCommand), so both change together only if
    /// this string is updated too.
    /// </summary>
    public const string CheckedCommandPropertyName = "CheckedCommand";

    /// <summary>
    /// The default is null, so no command is attached until a host sets or binds one.
    /// </summary>
    public static readonly DependencyProperty CheckedCommandProperty = DependencyProperty.Register(nameof(CheckedCommand), typeof(ICommand), typeof(BoutonCheckBox), new UIPropertyMetadata(null));

    public ICommand CheckedCommand
    {
        get { return (ICommand)GetValue(CheckedCommandProperty); }
        set
        {
            // Keep the wrapper to a bare SetValue. Bindings, styles and markup write the property
            // through the property system without calling this setter, so any extra code placed
            // here would not run for them.
            SetValue(CheckedCommandProperty, value);
        }
    }

    #endregion Command

    #region BackgroundButton

    public const string BackgroundButtonPropertyName = "BackgroundButton";

    /// <summary>
    /// Brushes.Transparent is a frozen shared brush, so one default instance can serve every
    /// control; a new control starts with a transparent background value.
    /// </summary>
    public static readonly DependencyProperty BackgroundButtonProperty = DependencyProperty.Register(BackgroundButtonPropertyName, typeof(Brush), typeof(BoutonCheckBox), new UIPropertyMetadata(Brushes.Transparent));

    public Brush BackgroundButton
    {
        get { return (Brush)GetValue(BackgroundButtonProperty); }
        set
        {
            SetValue(BackgroundButtonProperty, value);
        }
    }

    #endregion BackgroundButton

    #region LabelGroup

    public const string LabelGroupPropertyName = "LabelGroup";

    /// <summary>
    /// The default is an empty string, not null, so readers of LabelGroup get a usable string even
    /// when no host sets it.
    /// </summary>
    public static readonly DependencyProperty LabelGroupProperty = DependencyProperty.Register(LabelGroupPropertyName, typeof(string), typeof(BoutonCheckBox), new UIPropertyMetadata(string.Empty));

    public string LabelGroup
    {
        get { return (string)GetValue(LabelGroupProperty); }
        set
        {
            SetValue(LabelGroupProperty, value);
        }
    }
    #endregion LabelGroup

    #region IsCheckedButton

    public const string IsCheckedButtonPropertyName = "IsCheckedButton";

    /// <summary>
    /// The default is false, so a new control starts unchecked until a host sets or binds the
    /// value.
    /// </summary>
    public static readonly DependencyProperty IsCheckedButtonProperty = DependencyProperty.Register(IsCheckedButtonPropertyName, typeof(bool), typeof(BoutonCheckBox), new UIPropertyMetadata(false));

    public bool IsCheckedButton
    {
        get { return (bool)GetValue(IsCheckedButtonProperty); }
        set
        {
            SetValue(IsCheckedButtonProperty, value);
        }
    }

    #endregion IsCheckedButton

    #region ForegroundButton

    public const string ForegroundButtonPropertyName = "ForegroundButton";

    /// <summary>
    /// The default is the frozen shared Brushes.White instance, used by every control that does not
    /// override it.
    /// </summary>
    public static readonly DependencyProperty ForegroundButtonProperty = DependencyProperty.Register(ForegroundButtonPropertyName, typeof(Brush), typeof(BoutonCheckBox), new UIPropertyMetadata(Brushes.White));

    public Brush ForegroundButton
    {
        get { return (Brush)GetValue(ForegroundButtonProperty); }
        set
        {
            SetValue(ForegroundButtonProperty, value);
        }
    }

    #endregion ForegroundButton

    #region BorderBrushButton

    public const string BorderBrushButtonPropertyName = "BorderBrushButton";

    /// <summary>
    /// The default is Brushes.White as well, the same shared frozen brush as the foreground
    /// default.
    /// </summary>
    public static readonly DependencyProperty BorderBrushButtonProperty = DependencyProperty.Register(BorderBrushButtonPropertyName, typeof(Brush), typeof(BoutonCheckBox), new UIPropertyMetadata(Brushes.White));

    public Brush BorderBrushButton
    {
        get { return (Brush)GetValue(BorderBrushButtonProperty); }
        set
        {
            SetValue(BorderBrushButtonProperty, value);
        }
    }

    #endregion BorderBrushButton

    #region IsMouseOverButton

    public const string IsMouseOverButtonPropertyName = "IsMouseOverButton";

    /// <summary>
    /// Both hosts and the mouse handlers below write this property. Its default is false, so a
    /// control created under a still pointer reports no hover until the first MouseEnter.
    /// </summary>
    public static readonly DependencyProperty IsMouseOverButtonProperty = DependencyProperty.Register(IsMouseOverButtonPropertyName, typeof(bool), typeof(BoutonCheckBox), new UIPropertyMetadata(false));

    public bool IsMouseOverButton
    {
        get { return (bool)GetValue(IsMouseOverButtonProperty); }
        set
        {
            SetValue(IsMouseOverButtonProperty, value);
        }
    }

    #endregion IsMouseOverButton

    #region ContentButton

    public const string ContentButtonPropertyName = "ContentButton";

    public static readonly DependencyProperty ContentButtonProperty = DependencyProperty.Register(ContentButtonPropertyName, typeof(string), typeof(BoutonCheckBox), new UIPropertyMetadata(string.Empty));

    public string ContentButton
    {
        get { return (string)GetValue(ContentButtonProperty); }
        set
        {
            SetValue(ContentButtonProperty, value);
        }
    }

    #endregion ContentButton

    #region GroupNameButton

    public const string GroupNameButtonPropertyName = "GroupNameButton";

    /// <summary>
    /// The default is an empty string. It is a separate value from LabelGroup, and neither is
    /// derived from the other.
    /// </summary>
    public static readonly DependencyProperty GroupNameButtonProperty = DependencyProperty.Register(GroupNameButtonPropertyName, typeof(string), typeof(BoutonCheckBox), new UIPropertyMetadata(string.Empty));

    public string GroupNameButton
    {
        get { return (string)GetValue(GroupNameButtonProperty); }
        set
        {
            SetValue(GroupNameButtonProperty, value);
        }
    }

    #endregion GroupNameButton

    public event PropertyChangedEventHandler PropertyChanged;
    protected void OnPropertyChanged(string propertyName)
    {
        // The null-conditional call raises nothing when no handler is attached.
        PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }

    public BoutonCheckBox()
    {
        InitializeComponent();
    }

    private void RadioButton_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e)
    {
        // Setting a local value here replaces any one-way binding a host placed on
        // IsMouseOverButton; with a two-way binding the value is pushed back to the source
        // instead.
        IsMouseOverButton = true;
    }

    private void RadioButton_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
    {
        // Pairs with the enter handler: the flag stays true between the enter and leave events and
        // returns to false here.
        IsMouseOverButton = false;
    }
}
