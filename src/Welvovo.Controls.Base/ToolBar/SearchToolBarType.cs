/*
 * Describes a search action for a toolbar as dependency properties: the current search text, the
 * hint shown in an empty box and a width in whole units. SearchToolBar reads TextWaterMark from
 * this object when it loads. The string name constants let callers refer to each property without
 * spelling out its name.
 */
using System.Windows;
using System.Windows.Controls;
using System.ComponentModel;

namespace Welvovo.Controls.Base.ToolBar
{
    public class SearchToolBarType : ActionBaseType
    {

        public static readonly DependencyProperty SearchTextProperty = DependencyProperty.Register("SearchText", typeof(string), typeof(SearchToolBarType),new UIPropertyMetadata { DefaultValue="test"});
        public const string SearchTextPropertyName = "SearchText";
        public string SearchText
        {
            get { return (string)GetValue(SearchTextProperty); }
            set { SetValue(SearchTextProperty, value); }
        }


        public static readonly DependencyProperty TextWaterMarkProperty = DependencyProperty.Register("TextWaterMark", typeof(string), typeof(SearchToolBarType), new UIPropertyMetadata { DefaultValue = "éléments à rechercher..." });
        public const string TextWaterMarkPropertyName = "TextWaterMark";
        public string TextWaterMark
        {
            get { return (string)GetValue(TextWaterMarkProperty); }
            set { SetValue(TextWaterMarkProperty, value); }
        }

        /// <summary>
        /// Width is held as an int with a default of 150, so fractional widths cannot be stored
        /// here.
        /// </summary>
        public static readonly DependencyProperty WidthProperty = DependencyProperty.Register("Width", typeof(int), typeof(SearchToolBarType), new UIPropertyMetadata {DefaultValue=150 });
        public const string WidthPropertyName= "Width";
        public int Width
        {
            get { return (int)GetValue(WidthProperty); }
            set { SetValue(WidthProperty, value); }
        }




    }


}
