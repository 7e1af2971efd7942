/*
 * Hands mouse-wheel scrolling on to outer containers once an inner ScrollViewer has reached its
 * top or bottom. It watches the tunnelling preview event on the associated element and finds the
 * first ScrollViewer beneath it. When no further scrolling is possible in the wheel's direction,
 * it cancels the event and raises a new MouseWheel event that bubbles up from the associated
 * element.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interactivity;
using System.Windows.Media;

namespace Welvovo.Controls.Base.Behaviors
{
    public class ScrollParentWhenAtMax : Behavior<FrameworkElement>
    {
	    #region Methods
		protected override void OnAttached()
		{
			base.OnAttached();

			AssociatedObject.PreviewMouseWheel += PreviewMouseWheel;
		}

		protected override void OnDetaching()
		{
			AssociatedObject.PreviewMouseWheel -= PreviewMouseWheel;

			base.OnDetaching();
		}

		void PreviewMouseWheel(object sender, MouseWheelEventArgs e)
		{
			// search for the child scroll viewer
			var scrollViewer = GetVisualChild<ScrollViewer>(AssociatedObject);

			// Requires a ScrollViewer somewhere below the associated element, since its offset is
			// read here.
			var scrollViewerVOffset = scrollViewer.ContentVerticalOffset;

			// check if we are at the end of the scrollviewer
			if ((scrollViewerVOffset == scrollViewer.ScrollableHeight && e.Delta < 0)
			    || (scrollViewerVOffset == 0 && e.Delta > 0))
			{
				// Marking the preview handled stops the inner ScrollViewer from consuming the
				// wheel.
				e.Handled = true;

				// redirect the event to the parent scrollviewer
				var eventArg = new MouseWheelEventArgs(e.MouseDevice, e.Timestamp, e.Delta);
				// The new event starts at the associated element, so it bubbles to the ancestors
				// and never reaches the inner ScrollViewer.
				eventArg.RoutedEvent = UIElement.MouseWheelEvent;
				AssociatedObject.RaiseEvent(eventArg);
			}
		}

		// get the visual childs of specific element
		private static T GetVisualChild<T>(DependencyObject parent) where T : Visual
		{
			// Depth-first search that checks each child before its descendants and returns the
			// first T found, or null when there is none.
			T child = default(T);

			int numVisuals = VisualTreeHelper.GetChildrenCount(parent);
			for (int i = 0; i < numVisuals; i++)
			{
				Visual v = (Visual)VisualTreeHelper.GetChild(parent, i);
				child = v as T;
				if (child == null)
				{
					child = GetVisualChild<T>(v);
				}
				if (child != null)
				{
					break;
				}
			}
			return child;
		}
		#endregion
	}
}
