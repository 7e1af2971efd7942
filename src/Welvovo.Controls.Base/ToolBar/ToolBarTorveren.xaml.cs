/*
 * Shows a row of toolbar actions and moves those past a visible limit into an Extras list, which
 * is reached through a toggle button. Each time the Actions binding refreshes the items, the
 * handler collapses the bar. If the count differs from ActionsVisibility, it splits Actions into a
 * visible part and Extras, then assigns the visible part back to Actions. That assignment
 * refreshes the binding again. On the second pass the counts match, so the bar is shown, and the
 * extras button is shown when Extras is not empty.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Runtime.CompilerServices;

namespace Welvovo.Controls.Base.ToolBar
{
    /// <summary>
    /// Logique d'interaction pour ToolBarTorveren.xaml
    /// </summary>
    public partial class ToolBarTorveren : UserControl
    {
        private const int DEFAULT_NOMBRE_ACTIONS_VISIBLE = 4;


        public ToolBarTorveren()
        {
            InitializeComponent();
            Extras.Clear();
        }


        /// <summary>
        /// After a split this control assigns a new list to Actions, replacing the caller's list
        /// with one that holds only the visible items.
        /// </summary>
        public static readonly DependencyProperty ActionsProperty = DependencyProperty.Register("Actions", typeof(System.Collections.IList), typeof(ToolBarTorveren), new UIPropertyMetadata(new System.Collections.Generic.List<object>()));
        public IList Actions { get { return (IList)GetValue(ActionsProperty); } set { SetValue(ActionsProperty, value); } }

        public const string ActionsPropertyName = "Actions";


        public const string ExtrasPropertyName = "Extras";
        private static readonly DependencyProperty ExtrasProperty = DependencyProperty.Register("Extras", typeof(System.Collections.IList), typeof(ToolBarTorveren), new UIPropertyMetadata(new System.Collections.Generic.List<ActionBaseType>()));
        /// <summary>
        /// The setter is private, and Extras is rebuilt only by FillExtras, which clears the
        /// current list before assigning a new one.
        /// </summary>
        public IList Extras { get { return (IList)GetValue(ExtrasProperty); } private set { SetValue(ExtrasProperty, value); } }

        public const string IsExtrasCheckedPropertyName = "IsExtrasChecked";
        public static readonly DependencyProperty IsExtrasCheckedProperty = DependencyProperty.Register(IsExtrasCheckedPropertyName, typeof(bool), typeof(ToolBarTorveren), new UIPropertyMetadata(false));
        public bool IsExtrasChecked { get { return (bool)GetValue(IsExtrasCheckedProperty); } set { SetValue(IsExtrasCheckedProperty, value); } }

        public const string ActionsVisibilityPropertyName = "ActionsVisibility";
        public static readonly DependencyProperty ActionsVisibilityProperty = DependencyProperty.Register(ActionsVisibilityPropertyName, typeof(int), typeof(ToolBarTorveren), new UIPropertyMetadata(0));
        /// <summary>
        /// Number of actions to keep on the bar; 0 or any value above 4 is reset to 4 before a
        /// split.
        /// </summary>
        public int ActionsVisibility { get { return (int)GetValue(ActionsVisibilityProperty); } set { SetValue(ActionsVisibilityProperty, value); } }


        public const string ToolBarFontSizePropertyName = "ToolBarFontSize";
        public static readonly DependencyProperty ToolBarFontSizeProperty = DependencyProperty.Register(ToolBarFontSizePropertyName, typeof(double), typeof(ToolBarTorveren), new UIPropertyMetadata(Convert.ToDouble(20)));
        public double ToolBarFontSize { get { return (double)GetValue(ToolBarFontSizeProperty); } set { SetValue(ToolBarFontSizeProperty, value); } }


        public const string ToolBarBrushPropertyName = "ToolBarBrush";
        public static readonly DependencyProperty ToolBarBrushProperty = DependencyProperty.Register(ToolBarBrushPropertyName, typeof(Brush), typeof(ToolBarTorveren), new UIPropertyMetadata(Brushes.Black));
        public Brush ToolBarBrush { get { return (Brush)GetValue(ToolBarBrushProperty); } set { SetValue(ToolBarBrushProperty, value); } }

        public const string ToolBarFontSizeIconPropertyName = "ToolBarFontSizeIcon";
        public static readonly DependencyProperty ToolBarFontSizeIconProperty = DependencyProperty.Register(ToolBarFontSizeIconPropertyName, typeof(Double), typeof(ToolBarTorveren), new UIPropertyMetadata(Convert.ToDouble(20)));
        public double ToolBarFontSizeIcon { get { return (Double)GetValue(ToolBarFontSizeIconProperty); } set { SetValue(ToolBarFontSizeIconProperty, value); } }


        private void ItemsControl_TargetUpdated(object sender, DataTransferEventArgs e)
        {
            // Collapsing first keeps the bar hidden for a null or empty Actions list, and until a
            // pass finds the counts in agreement or nothing to move.
            this.Visibility = Visibility.Collapsed;

            if (Actions == null || Actions.Count == 0)
            {
                return;
            }


            if (Actions.Count > 0 || Actions.Count < 5)
            {
                // True on the pass that follows a split, when Actions holds only the visible
                // items; the extras button is shown only if something was moved.
                if (ActionsVisibility == Actions.Count)
                {
                    this.Visibility = Visibility.Visible;
                    if (Extras.Count > 0)
                    {
                        btExtras.Visibility = Visibility.Visible;
                    }
                    else
                    {
                        btExtras.Visibility = Visibility.Collapsed;
                    }
                    return;
                }
            }

            if (ActionsVisibility == 0 || ActionsVisibility > 4)
            {
                ActionsVisibility = DEFAULT_NOMBRE_ACTIONS_VISIBLE;
            }

            // Example: with 6 actions and a limit of 4, the items at indexes 4 and 5 go to Extras
            // and the returned list holds the first 4.
            var list = FillExtras();

            // Reassigning only when the count changed is what ends the refresh loop. If nothing
            // was moved, Actions keeps its list and the bar is shown on this pass.
            if (Actions.Count != list.Count)
            {
                Actions = list;
            }
            else
            {
                this.Visibility = Visibility.Visible;
                btExtras.Visibility = Visibility.Collapsed;
            }


        }


        /// <summary>
        /// Builds the visible list as a copy of Actions without the items at or after index
        /// ActionsVisibility, and sets Extras to those removed items in their original order. Only
        /// ActionButtonType and EmbeddedActionButtonType may overflow; any other type past the
        /// limit throws ArgumentException. An item anywhere in Actions that is not an
        /// ActionBaseType makes the Cast throw InvalidCastException.
        /// </summary>
        private System.Collections.Generic.List<ActionBaseType> FillExtras()
        {
            // If the loop below throws, Extras is left empty.
            Extras.Clear();

            System.Collections.Generic.List<ActionBaseType> NewAction = new System.Collections.Generic.List<ActionBaseType>(Actions.Cast<ActionBaseType>().ToList<ActionBaseType>());
            System.Collections.Generic.List<ActionBaseType> NewExtras = new System.Collections.Generic.List<ActionBaseType>();

            for (int i = ActionsVisibility; i < Actions.Count; i++)
            {
                if (Actions[i] is ActionButtonType)
                {
                    var actionBT = Actions[i] as ActionButtonType;
                    NewExtras.Add(actionBT);
                    NewAction.Remove(actionBT);
                }
                else if (Actions[i] is EmbeddedActionButtonType)
                {
                    var actionEBT = Actions[i] as EmbeddedActionButtonType;
                    NewExtras.Add(actionEBT);
                    NewAction.Remove(actionEBT);
                }
                else
                {
                    throw new ArgumentException("Les actions en extra doivent être des ActionButtonType ou EmbeddedActionButtonType.");
                }
            }

            Extras = NewExtras;

            return NewAction;
        }



        /// <summary>
        /// This handler and the Unchecked one below together keep IsExtrasChecked equal to the
        /// toggle button's state.
        /// </summary>
        private void BtExtras_Checked(object sender, RoutedEventArgs e)
        {
            IsExtrasChecked = true;
        }
        private void BtExtras_Unchecked(object sender, RoutedEventArgs e)
        {
            IsExtrasChecked = false;
        }

      

    }

}
