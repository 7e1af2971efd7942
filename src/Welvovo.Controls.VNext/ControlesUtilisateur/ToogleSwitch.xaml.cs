/*
 * Declares an on/off switch's checked state and its width and height as dependency properties, and
 * makes the control its own DataContext so its markup binds to these properties directly.
 */
using System.Windows;
using System.Windows.Controls;
using System;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour ToogleSwitch.xaml
    /// </summary>
    public partial class ToogleSwitch : UserControl
    {
        public const string WidthSwitchPropertyName = "WidthSwitch";
        public const string HeightSwitchPropertyName = "HeightSwitch";
        public const string IsCheckedPropertyName = "IsChecked";

        public double WidthSwitch
        {
            get { return (double)GetValue(WidthSwitchProperty); }
            set { SetValue(WidthSwitchProperty, value); }
        }

        public double HeightSwitch
        {
            get { return (double)GetValue(HeightSwitchProperty); }
            set { SetValue(HeightSwitchProperty, value); }
        }

        /// <summary>
        /// The defaults 75.0 and 25.0 are double literals because Register rejects a default whose
        /// type differs from the registered double.
        /// </summary>
        public static readonly DependencyProperty WidthSwitchProperty =
          DependencyProperty.Register("WidthSwitch", typeof(double), typeof(ToogleSwitch), new UIPropertyMetadata(75.0));
        public static readonly DependencyProperty HeightSwitchProperty =
            DependencyProperty.Register("HeightSwitch", typeof(double), typeof(ToogleSwitch), new UIPropertyMetadata(25.0));

        public ToogleSwitch()
        {
            // Set before InitializeComponent so bindings created while the markup loads resolve
            // against this control. As a result a parent's DataContext is not inherited, and a
            // binding written on this control's own attributes resolves against the control unless
            // it names another source.
            this.DataContext = this; 
            InitializeComponent();
        }

        /// <summary>
        /// Registered with plain UIPropertyMetadata, so bindings to IsChecked default to OneWay,
        /// and a parent needs Mode=TwoWay to receive toggles.
        /// </summary>
        public static readonly DependencyProperty IsCheckedProperty =
            DependencyProperty.Register("IsChecked",
            typeof(Boolean), typeof(ToogleSwitch),
            new UIPropertyMetadata(false));
        public bool IsChecked
        {
            get { return (bool)GetValue(IsCheckedProperty); }
            set { SetValue(IsCheckedProperty, value); }
        }
    }
}
