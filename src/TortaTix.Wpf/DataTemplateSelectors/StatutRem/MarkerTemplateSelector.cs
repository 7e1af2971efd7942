/*
 * Holds circle, star and empty marker templates as settable properties; it does not override
 * SelectTemplate, so the selection comes from the base class.
 */
namespace TortaTix.Wpf.DataTemplateSelectors.StatutRem
{
    using System.Windows;
    using System.Windows.Controls;

    public class MarkerTemplateSelector : DataTemplateSelector
    {
        public DataTemplate CircleTemplate { get; set; }

        public DataTemplate StarTemplate { get; set; }

        public DataTemplate EmptyTemplate { get; set; }
    }
}
