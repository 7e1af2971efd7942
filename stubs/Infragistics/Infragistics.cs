// Stand-in for Infragistics Windows Forms (UltraWinTabControl, UltraWinMaskedEdit, Appearance):
// plain WinForms controls (TabControl, TextBox) with the members Dordabex calls. The tab control raises its tab-change
// events when the user or the code moves from one tab to another, not when its first tab is added.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public enum Alpha { Default, UseAlphaLevel, Opaque, Transparent }
    public enum ImageBackgroundStyle { Default, Centered, Stretched, Tiled }
    public enum UIElementBorderStyle { Default, None, Solid, Inset, Raised }

    public class FontData
    {
        public string BoldAsString { get; set; }
        public float SizeInPoints { get; set; }
    }

    /// <summary>
    /// Appearance values are only stored here and nothing reads them to paint, whereas Infragistics
    /// draws its tabs and editors with them.
    /// </summary>
    public class Appearance
    {
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Color ForeColor { get; set; }
        public Color ForeColorDisabled { get; set; }
        public Color BorderColor { get; set; }
        public Color BorderColor3DBase { get; set; }
        public Alpha BorderAlpha { get; set; }
        public short AlphaLevel { get; set; }
        public Image ImageBackground { get; set; }
        public ImageBackgroundStyle ImageBackgroundStyle { get; set; }
        public FontData FontData { get; } = new FontData();
    }
}

namespace Infragistics.Win.UltraWinTabControl
{
    using Infragistics.Win;

    public enum ViewStyle { Default, Standard, Office2003, VisualStudio2005 }

    /// <summary>The page of one tab.</summary>
    public class UltraTabPageControl : TabPage
    {
        internal UltraTab Tab;
    }

    public class UltraTabSharedControlsPage : Panel { }

    public class UltraTab
    {
        internal UltraTabControl Owner;
        public UltraTab(string key, string text)
        {
            Key = key;
            TabPage = new UltraTabPageControl { Text = text ?? key, Tab = this };
        }
        public string Key { get; set; }
        public object Tag { get; set; }
        public string Text { get => TabPage.Text; set => TabPage.Text = value; }
        public UltraTabPageControl TabPage { get; }
        public int Index => Owner == null ? -1 : Owner.Tabs.IndexOf(this);
        public int FixedWidth { get; set; }
        public Appearance Appearance { get; } = new Appearance();
        public Appearance SelectedAppearance { get; } = new Appearance();
        public Appearance ClientAreaAppearance { get; } = new Appearance();
        public bool Selected
        {
            get => Owner != null && Owner.SelectedTab == this;
            set { if (value && Owner != null) Owner.SelectedIndex = Index; }
        }
    }

    public class UltraTabsCollection : IEnumerable
    {
        private readonly UltraTabControl owner;
        private readonly List<UltraTab> tabs = new List<UltraTab>();
        internal UltraTabsCollection(UltraTabControl owner) { this.owner = owner; }
        public int Count => tabs.Count;
        public UltraTab this[int index] => tabs[index];
        public int IndexOf(UltraTab tab) => tabs.IndexOf(tab);
        public UltraTab Add(string key, string text = null)
        {
            var tab = new UltraTab(key, text) { Owner = owner };
            tabs.Add(tab);
            owner.TabPages.Add(tab.TabPage);
            return tab;
        }
        public IEnumerator GetEnumerator() => tabs.GetEnumerator();
    }

    public class ActiveTabChangedEventArgs : EventArgs
    {
        public ActiveTabChangedEventArgs(UltraTab tab, UltraTab previous) { Tab = tab; PreviousActiveTab = previous; }
        public UltraTab Tab { get; }
        public UltraTab PreviousActiveTab { get; }
    }

    public class SelectedTabChangedEventArgs : EventArgs
    {
        public SelectedTabChangedEventArgs(UltraTab tab, UltraTab previous) { Tab = tab; PreviousSelectedTab = previous; }
        public UltraTab Tab { get; }
        public UltraTab PreviousSelectedTab { get; }
    }

    /// <summary>Tab control: a TabControl whose pages are the tabs of <see cref="Tabs"/>.</summary>
    public class UltraTabControl : TabControl, ISupportInitialize
    {
        private UltraTab previous;
        public UltraTabControl() { Tabs = new UltraTabsCollection(this); }
        public UltraTabsCollection Tabs { get; }
        public new UltraTab SelectedTab => (base.SelectedTab as UltraTabPageControl)?.Tab;
        public UltraTab ActiveTab => SelectedTab;
        public Appearance ActiveTabAppearance { get; set; }
        public new Appearance Appearance { get; set; }
        public UltraTabSharedControlsPage SharedControlsPage { get; set; }
        /// <summary>
        /// TabSize and ViewStyle, like a tab's FixedWidth, are only stored and change nothing on
        /// screen, unlike the real control.
        /// </summary>
        public Size TabSize { get; set; }
        public ViewStyle ViewStyle { get; set; }
        public event EventHandler<ActiveTabChangedEventArgs> ActiveTabChanged;
        public event EventHandler<SelectedTabChangedEventArgs> SelectedTabChanged;

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            var tab = SelectedTab;
            // The first tab added becomes the active one without an event, as with the real control: Dordabex adds a
            // tab, then gives it its Tag and page, and its handlers read the tab left.
            if (previous == null) { previous = tab; return; }
            ActiveTabChanged?.Invoke(this, new ActiveTabChangedEventArgs(tab, previous));
            SelectedTabChanged?.Invoke(this, new SelectedTabChangedEventArgs(tab, previous));
            previous = tab;
        }

        // The designer adds the shared controls page (a Panel); a TabControl only takes TabPages.
        protected override Control.ControlCollection CreateControlsInstance() => new TabControlCollection(this);

        /// <summary>
        /// Controls that are not TabPages, such as the shared controls page, are dropped without
        /// error and never shown, while the real control shows the shared page's controls on every
        /// tab.
        /// </summary>
        private class TabControlCollection : TabControl.ControlCollection
        {
            public TabControlCollection(UltraTabControl owner) : base(owner) { }
            public override void Add(Control value)
            {
                if (value is TabPage) base.Add(value);
            }
        }

        public void BeginInit() { }
        public void EndInit() { previous = SelectedTab; }
    }
}

namespace Infragistics.Win.UltraWinMaskedEdit
{
    using Infragistics.Win;

    public enum EditAsType { UseSpecifiedMask, Date, Time, DateTime, TimeSpan, Double, Integer, String }

    /// <summary>Masked edit: a TextBox whose Value is the date (or text) typed in.</summary>
    public class UltraMaskedEdit : TextBox
    {
        private static readonly CultureInfo Fr = CultureInfo.GetCultureInfo("fr-FR");
        public EditAsType EditAs { get; set; }
        public new Appearance Appearance { get; set; }
        /// <summary>
        /// This BorderStyle hides TextBox.BorderStyle and is only stored, so the drawn border stays
        /// the TextBox one, unlike the real editor.
        /// </summary>
        public new UIElementBorderStyle BorderStyle { get; set; }

        /// <summary>
        /// Dates are read and written with the fr-FR culture as dd/MM/yyyy whatever the mask, while
        /// the real editor formats them by its InputMask.
        /// </summary>
        public object Value
        {
            get
            {
                if (EditAs == EditAsType.Date || EditAs == EditAsType.DateTime)
                    return DateTime.TryParse(Text, Fr, DateTimeStyles.None, out var d) ? (object)d : DBNull.Value;
                return string.IsNullOrEmpty(Text) ? (object)DBNull.Value : Text;
            }
            set
            {
                if (value == null || value is DBNull) Text = "";
                else if (value is DateTime d) Text = d.ToString("dd/MM/yyyy", Fr);
                else Text = Convert.ToString(value, Fr);
            }
        }
    }
}
