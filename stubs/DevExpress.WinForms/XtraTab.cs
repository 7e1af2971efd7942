// Stand-in for DevExpress XtraTab (WinForms): a plain TabControl with the members Dordabex calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.XtraTab
{
    /// <summary>
    /// Mirrors the DevExpress tab control on a WinForms TabControl. The control's own TabPages list
    /// holds every page, and ShowPages copies the pages with PageVisible set onto the base
    /// TabPages, keeping the selection if that page is still shown. Unlike DevExpress, the
    /// Appearance colours here are only stored and never painted.
    /// </summary>
    public class AppearanceOptions { public bool UseBackColor { get; set; } }

    public class AppearanceObject
    {
        public Color BackColor { get; set; }
        public AppearanceOptions Options { get; } = new AppearanceOptions();
    }

    public class PageAppearance
    {
        public AppearanceObject PageClient { get; } = new AppearanceObject();
    }

    public class XtraTabPage : TabPage
    {
        internal XtraTabControl Owner;
        private bool pageVisible = true;
        public PageAppearance Appearance { get; } = new PageAppearance();
        public XtraTabControl TabControl => Owner;
        /// <summary>Whether the page shows among the tabs; a hidden page stays in TabPages.</summary>
        public bool PageVisible
        {
            get => pageVisible;
            set { pageVisible = value; Owner?.ShowPages(); }
        }
    }

    /// <summary>All the pages of the control, shown or hidden.</summary>
    public class XtraTabPageCollection : IEnumerable<XtraTabPage>
    {
        private readonly XtraTabControl owner;
        internal readonly List<XtraTabPage> Pages = new List<XtraTabPage>();
        internal XtraTabPageCollection(XtraTabControl owner) { this.owner = owner; }
        public int Count => Pages.Count;
        public XtraTabPage this[int index] => Pages[index];
        public void Add(XtraTabPage page) { page.Owner = owner; Pages.Add(page); owner.ShowPages(); }
        public void AddRange(XtraTabPage[] pages) { foreach (var p in pages) { p.Owner = owner; Pages.Add(p); } owner.ShowPages(); }
        public int IndexOf(XtraTabPage page) => Pages.IndexOf(page);
        public IEnumerator<XtraTabPage> GetEnumerator() => Pages.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => Pages.GetEnumerator();
    }

    public class TabPageChangedEventArgs : EventArgs
    {
        public TabPageChangedEventArgs(XtraTabPage prevPage, XtraTabPage page) { PrevPage = prevPage; Page = page; }
        public XtraTabPage PrevPage { get; }
        public XtraTabPage Page { get; }
    }

    public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);

    public class XtraTabControl : TabControl, System.ComponentModel.ISupportInitialize
    {
        private XtraTabPage previous;
        public XtraTabControl() { TabPages = new XtraTabPageCollection(this); }
        public new XtraTabPageCollection TabPages { get; }
        public new AppearanceObject Appearance { get; } = new AppearanceObject();
        public XtraTabPage SelectedTabPage
        {
            get => SelectedTab as XtraTabPage;
            set => SelectedTab = value;
        }
        /// <summary>Index of the selected page among all the pages.</summary>
        public int SelectedTabPageIndex
        {
            get => TabPages.IndexOf(SelectedTabPage);
            set { if (value >= 0 && value < TabPages.Count && TabPages[value].PageVisible) SelectedTab = TabPages[value]; }
        }

        /// <summary>Puts the visible pages, in order, on the underlying TabControl.</summary>
        internal void ShowPages()
        {
            var visible = TabPages.Pages.Where(p => p.PageVisible).ToList();
            var shown = base.TabPages.Cast<TabPage>().ToList();
            if (shown.SequenceEqual(visible)) return;
            var selected = SelectedTab;
            base.TabPages.Clear();
            foreach (var p in visible) base.TabPages.Add(p);
            if (selected != null && visible.Contains(selected)) SelectedTab = selected;
        }

        public event TabPageChangedEventHandler SelectedPageChanged;

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(previous, SelectedTabPage));
            previous = SelectedTabPage;
        }

        public void BeginInit() { }
        public void EndInit() { previous = SelectedTabPage; }
    }
}
