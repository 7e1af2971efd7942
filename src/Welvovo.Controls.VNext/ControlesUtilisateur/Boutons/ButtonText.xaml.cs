/*
 * A user control that carries a command, its parameter, a label and an enabled flag, and derives a
 * read-only selected state by comparing its parameter with the currently selected mission. When
 * MissionSelectionnee or ButtonTextParameter changes, the static callback recomputes EstSelectionne
 * for that instance; nothing else in the class writes it.
 */
namespace Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Welvovo.Model.Entity;

/// <summary>
/// Logique d'interaction pour ButtonText.xaml
/// </summary>
public partial class ButtonText : UserControl
{
    public const string ClickCommandButtonTextPropertyName = "ClickCommandButtonText";
    public const string ButtonTextParameterPropertyName = "ButtonTextParameter";
    public const string TexteBoutonPropertyName = "TexteBouton";
    public const string IsEnabledButtonTextPropertyName = "IsEnabledButtonText";
    public const string MissionSelectionneePropertyName = "MissionSelectionnee";
    public const string EstSelectionnePropertyName = "EstSelectionne";

    public static readonly DependencyProperty ClickCommandButtonTextProperty =
        DependencyProperty.Register("ClickCommandButtonText",
                                    typeof(ICommand),
                                    typeof(ButtonText),
                                    new UIPropertyMetadata(null));

    /// <summary>
    /// Registered with a null default, so the parameter starts as null. EstSelectionne is
    /// recomputed whenever this value changes.
    /// </summary>
    public static readonly DependencyProperty ButtonTextParameterProperty =
        DependencyProperty.Register("ButtonTextParameter",
                                    typeof(object),
                                    typeof(ButtonText),
                                    new UIPropertyMetadata(null, OnMissionSelectionneeChanged));

    public static readonly DependencyProperty TexteBoutonProperty =
        DependencyProperty.Register("TexteBouton",
                                    typeof(string),
                                    typeof(ButtonText),
                                    new UIPropertyMetadata(String.Empty));

    public static readonly DependencyProperty IsEnabledButtonTextProperty =
        DependencyProperty.Register("IsEnabledButtonText",
                                    typeof(bool),
                                    typeof(ButtonText),
                                    new UIPropertyMetadata(true));

    /// <summary>
    /// The default is cast to EMission because the metadata value is boxed as object and must match
    /// the property type exactly; a plain int 0 would be rejected at type initialization. The
    /// change callback fires only when the new value differs from the old one.
    /// </summary>
    public static readonly DependencyProperty MissionSelectionneeProperty =
        DependencyProperty.Register("MissionSelectionnee",
                                    typeof(EMission),
                                    typeof(ButtonText),
                                    new PropertyMetadata((EMission)0, OnMissionSelectionneeChanged));

    /// <summary>
    /// Its CLR setter is private, and the only writer in this class is
    /// OnMissionSelectionneeChanged.
    /// </summary>
    public static readonly DependencyProperty EstSelectionneProperty =
        DependencyProperty.Register("EstSelectionne",
                                    typeof(bool),
                                    typeof(ButtonText),
                                    new PropertyMetadata(false));

    // constructeur
    public ButtonText()
    {
        this.InitializeComponent();
    }

    // propriétés
    public ICommand ClickCommandButtonText
    {
        get => (ICommand)GetValue(ClickCommandButtonTextProperty);
        set => SetValue(ClickCommandButtonTextProperty, value);
    }

    public object ButtonTextParameter
    {
        get => GetValue(ButtonTextParameterProperty);
        set => SetValue(ButtonTextParameterProperty, value);
    }

    public string TexteBouton
    {
        get => (string)GetValue(TexteBoutonProperty);
        set => SetValue(TexteBoutonProperty, value);
    }

    public bool IsEnabledButtonText
    {
        get => (bool)GetValue(IsEnabledButtonTextProperty);
        set => SetValue(IsEnabledButtonTextProperty, value);
    }

    public EMission MissionSelectionnee
    {
        get => (EMission)GetValue(MissionSelectionneeProperty);
        set => SetValue(MissionSelectionneeProperty, value);
    }

    public bool EstSelectionne
    {
        get => (bool)GetValue(EstSelectionneProperty);
        private set => SetValue(EstSelectionneProperty, value);
    }

    /// <summary>
    /// Ignores any sender that is not a ButtonText. The flag is true only when the parameter is a
    /// boxed EMission equal to the new selection. For example, with parameter A, selecting A gives
    /// true and selecting B gives false. A null or non-EMission parameter always gives false.
    /// </summary>
    private static void OnMissionSelectionneeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        if (d is ButtonText control)
        {
            control.EstSelectionne = control.ButtonTextParameter is EMission item
                                     && control.MissionSelectionnee.Equals(item);
        }
    }
}
