/*
 * Limits a TextBlock to a set number of lines by turning the MaxLines attached value into a
 * MaxHeight, computed only when MaxLines changes.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interactivity;

namespace Welvovo.Controls.Base.Behaviors
{
    public class MaxLinesBehavior : Behavior<TextBlock>
    {
		#region MaxLines Attached Dependency Property

		/// <summary>
		///     The Dependency Property to set the Max Lines of a <seealso cref="TextBlock"/>
		/// </summary>
		public static readonly DependencyProperty MaxLinesProperty =
			DependencyProperty.RegisterAttached("MaxLines", typeof(int), typeof(MaxLinesBehavior),
				new PropertyMetadata(0, OnMaxLinesPropertyChangedCallback));

		public static void SetMaxLines(DependencyObject element, int value)
		{
			element.SetValue(MaxLinesProperty, value);
		}
		public static int GetMaxLines(DependencyObject element)
		{
			return (int)element.GetValue(MaxLinesProperty);
		}

		private static void OnMaxLinesPropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var textBlock = d as TextBlock;
			// Runs only when MaxLines changes, so later font or line-height changes leave
			// MaxHeight as it was. The target must be a TextBlock; for example, a line height of
			// 15 with 3 lines gives a MaxHeight of 45.
			textBlock.MaxHeight = getLineHeight(textBlock) * GetMaxLines(textBlock);
		}

		private static double getLineHeight(TextBlock textBlock)
		{
			var lineHeight = textBlock.LineHeight;

			// LineHeight is NaN when unset, so the height is estimated as FontSize times the font
			// family's LineSpacing, rounded up; 12 times 1.2 gives 14.4, which becomes 15.
			if (double.IsNaN(lineHeight))
			{
				lineHeight = Math.Ceiling(textBlock.FontSize * textBlock.FontFamily.LineSpacing);
			}
			return lineHeight;
		}

		#endregion
	}
}
