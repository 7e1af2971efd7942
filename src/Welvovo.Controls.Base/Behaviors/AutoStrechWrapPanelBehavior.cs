/*
 * Sets a WrapPanel's ItemWidth on every layout pass so that its items share the parent's width
 * evenly. It estimates how many columns the children fill by stacking their heights against the
 * panel height. It then caps that count at MaxColumn and divides the parent's width, minus the
 * panel's left and right margins, by the result.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interactivity;
using System.Windows.Threading;

namespace Welvovo.Controls.Base.Behaviors
{
    public class AutoStrechWrapPanelBehavior : Behavior<WrapPanel>
    {
        public const string MaxColumnPropertyName = "MaxColumn";

        /// <summary>
        /// Registered as an ordinary dependency property with a default of 1, but accessed through
        /// static accessors; GetItemWidth reads the value from the behavior itself.
        /// </summary>
        public static readonly DependencyProperty MaxColumnProperty =
            DependencyProperty.Register(MaxColumnPropertyName, typeof(int), typeof(AutoStrechWrapPanelBehavior),
                new UIPropertyMetadata(1));

        #region Overrides of Behavior

        protected override void OnAttached()
        {
            // LayoutUpdated fires after every layout pass, so the width is recomputed whenever
            // sizes change.
            AssociatedObject.LayoutUpdated += AssociatedObject_LayoutUpdated;
            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            AssociatedObject.LayoutUpdated -= AssociatedObject_LayoutUpdated;
            base.OnDetaching();
        }

        #endregion

        public static int GetMaxColumn(DependencyObject obj)
        {
            return (int)obj.GetValue(MaxColumnProperty);
        }

        public static void SetMaxColumn(DependencyObject obj, int value)
        {
            obj.SetValue(MaxColumnProperty, value);
        }

        void AssociatedObject_LayoutUpdated(object sender, EventArgs e)
        {
            AssociatedObject.ItemWidth = GetItemWidth();
        }

        private double GetItemWidth()
        {
            // The panel's Parent must be a FrameworkElement, or this cast throws.
            var availableWidth = ((FrameworkElement)AssociatedObject.Parent).ActualWidth - AssociatedObject.Margin.Left -
                    AssociatedObject.Margin.Right;
            var nbrOfColumns = NumberOfColumns();
            var col = GetMaxColumn(this);
            // Takes the smaller of the counted columns and MaxColumn. For example, 2 counted
            // columns with MaxColumn 3 gives 2, so a parent 600 wide yields an ItemWidth of 300.
            var nbrOfColumnsForCalculation = col >= nbrOfColumns ? nbrOfColumns : col;
            if (nbrOfColumnsForCalculation > 0 && availableWidth > 0)
            {
                return availableWidth / nbrOfColumnsForCalculation;
            }

            // A column count of zero or less, possible only through MaxColumn, falls back to the
            // full width; no width at all gives 0.
            if (availableWidth > 0)
            {
                return availableWidth;
            }

            return 0;
        }

        private int NumberOfColumns()
        {
            // Starts at one column and opens a new one whenever the next child would overflow the
            // panel height. Children 40, 40 and 40 high in a panel 100 high give sums of 40 and
            // 80; the third would make 120, which is more than 100, so there are 2 columns.
            var col = 1;
            var sum = 0d;
            foreach (var child in AssociatedObject.Children.Cast<FrameworkElement>())
            {
                if (sum > 0d && sum + child.ActualHeight > AssociatedObject.ActualHeight)
                {
                    sum = 0d;
                    col++;
                }
                sum += child.ActualHeight;
            }

            return col;
        }
    }
}
