// Stand-in for IntegralUI's Containers (TabControl, TabPage): see Common.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using S = LidorSystems.IntegralUI.Style;
using CS = LidorSystems.IntegralUI.Containers.Style;
using KS = LidorSystems.IntegralUI.Controls.Style;

namespace LidorSystems.IntegralUI.Containers
{
    public enum TabShape { Square, Round1 }
    public enum TabCornerShape { Square, Round1 }

    /// <summary>A tab page. Visible tells whether its tab shows in the strip; the pages whose tabs
    /// show stay shown, one over the other, with the selected one in front, so that controls on
    /// the other pages still count as visible when the form lays them out.</summary>
    public class TabPage : PageBase
    {
        private bool tabVisible = true;
        internal TabControl Owner;

        public string ToolTip { get; set; }
        public RectangleF TextBounds { get; set; }
        public SizeF TextSize { get; set; }
        public CS.TabPageFormatStyle FormatStyle { get; set; }

        public new bool Visible
        {
            get { return tabVisible; }
            set
            {
                if (tabVisible == value) return;
                tabVisible = value;
                if (Owner != null) Owner.PageChanged(this);
            }
        }

        internal void ShowContent(bool show) { base.Visible = show; }
    }

    public class TabPageCollection : IEnumerable
    {
        private readonly List<TabPage> pages = new List<TabPage>();
        private readonly TabControl owner;

        internal TabPageCollection(TabControl owner) { this.owner = owner; }

        public int Count { get { return pages.Count; } }
        public TabPage this[int index] { get { return pages[index]; } }

        public void Add(TabPage page)
        {
            if (pages.Contains(page)) return;
            pages.Add(page);
            owner.PageAdded(page);
        }

        public void AddRange(object[] items)
        {
            foreach (object o in items) Add((TabPage)o);
        }

        public void Remove(TabPage page)
        {
            if (pages.Remove(page)) owner.PageRemoved(page);
        }

        public int IndexOf(TabPage page) { return pages.IndexOf(page); }
        public bool Contains(TabPage page) { return pages.Contains(page); }
        public IEnumerator GetEnumerator() { return pages.ToArray().GetEnumerator(); }
    }

    /// <summary>A tab strip across the top and the selected page below it.</summary>
    public class TabControl : Control, ISupportInitialize
    {
        private TabPage selected;
        private readonly ToolTip tip = new ToolTip();
        private TabPage tipPage;

        public TabControl()
        {
            Pages = new TabPageCollection(this);
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
            ShowToolTips = true;
        }

        /// <summary>The suite's licence call. Here it checks nothing and unlocks nothing.</summary>
        public static void License(string key) { }

        public event ObjectEventHandler SelectedPageChanged;

        public TabPageCollection Pages { get; private set; }

        public TabPage SelectedPage
        {
            get { return selected; }
            set
            {
                if (selected == value) return;
                selected = value;
                LayoutPages();
                Invalidate();
                if (SelectedPageChanged != null) SelectedPageChanged(this, new ObjectEventArgs(value));
            }
        }

        public CS.TabPageColorStyle DisabledPageStyle { get; set; }
        public CS.TabPageColorStyle HoverPageStyle { get; set; }
        public CS.TabPageColorStyle NormalPageStyle { get; set; }
        public CS.TabPageColorStyle SelectedPageStyle { get; set; }
        public CS.TabPageFormatStyle PageFormatStyle { get; set; }
        public CS.TabStripStyle TabStripStyle { get; set; }
        public S.ControlFormatStyle FormatStyle { get; set; }
        public KS.CommandButtonFormatStyle TabStripButtonFormatStyle { get; set; }
        public KS.ToolTipStyle ToolTipStyle { get; set; }
        public S.VisualStyle VisualStyle { get; set; }
        public FadingSpeed FadingSpeed { get; set; }
        /// <summary>
        /// TabShape and TabCornerShape have no effect in this stub, which always draws plain
        /// rectangular tabs, unlike IntegralUI, which draws its tabs in the chosen shape.
        /// </summary>
        public TabShape TabShape { get; set; }
        public TabCornerShape TabCornerShape { get; set; }
        public int TabSpacing { get; set; }
        public Point ScrollPos { get; set; }
        public bool ShowDropMarker { get; set; }
        public bool ShowToolBar { get; set; }
        public bool ShowToolTips { get; set; }

        public void BeginInit() { }
        public void EndInit() { LayoutPages(); }

        private int StripHeight { get { return Font.Height + 10; } }

        internal void PageAdded(TabPage page)
        {
            page.Owner = this;
            if (!Controls.Contains(page)) Controls.Add(page);
            page.TextChanged += delegate { Invalidate(); };
            page.EnabledChanged += delegate { Invalidate(); };
            if (selected == null && page.Visible) selected = page;
            LayoutPages();
        }

        internal void PageRemoved(TabPage page)
        {
            page.Owner = null;
            Controls.Remove(page);
            if (selected == page) SelectedPage = FirstVisible();
            LayoutPages();
        }

        internal void PageChanged(TabPage page)
        {
            if (selected == page && !page.Visible) SelectedPage = FirstVisible();
            LayoutPages();
            Invalidate();
        }

        private TabPage FirstVisible()
        {
            foreach (TabPage p in Pages) if (p.Visible) return p;
            return null;
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            LayoutPages();
        }

        private void LayoutPages()
        {
            Rectangle content = new Rectangle(1, StripHeight, Math.Max(0, Width - 2), Math.Max(0, Height - StripHeight - 1));
            foreach (TabPage p in Pages)
            {
                p.Bounds = content;
                p.ShowContent(p.Visible);
            }
            if (selected != null) selected.BringToFront();
        }

        private List<KeyValuePair<TabPage, Rectangle>> TabRects(Graphics g)
        {
            var list = new List<KeyValuePair<TabPage, Rectangle>>();
            int x = 2;
            foreach (TabPage p in Pages)
            {
                if (!p.Visible) continue;
                int w = (int)g.MeasureString(p.Text ?? "", Font).Width + 20;
                list.Add(new KeyValuePair<TabPage, Rectangle>(p, new Rectangle(x, 2, w, StripHeight - 2)));
                x += w + TabSpacing;
            }
            return list;
        }

        private static Color Pick(CS.TabPageColorStyle style, Func<CS.TabPageColorStyle, Color> get, Color fallback)
        {
            if (style == null) return fallback;
            Color c = get(style);
            return c.IsEmpty ? fallback : c;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            Color strip = TabStripStyle != null && !TabStripStyle.BackColor.IsEmpty ? TabStripStyle.BackColor : SystemColors.Control;
            using (var b = new SolidBrush(strip)) g.FillRectangle(b, 0, 0, Width, StripHeight);
            g.DrawRectangle(SystemPens.ControlDark, 0, StripHeight - 1, Width - 1, Height - StripHeight);
            foreach (var t in TabRects(g))
            {
                TabPage p = t.Key;
                Rectangle r = t.Value;
                bool sel = p == selected;
                CS.TabPageColorStyle style = !p.Enabled ? DisabledPageStyle : sel ? SelectedPageStyle : NormalPageStyle;
                Color back = Pick(style, s => s.BackColor, sel ? Color.White : SystemColors.Control);
                Color text = p.Enabled ? Pick(style, s => s.TextColor, ForeColor) : SystemColors.GrayText;
                using (var b = new SolidBrush(back)) g.FillRectangle(b, r);
                g.DrawRectangle(SystemPens.ControlDark, r);
                if (sel) using (var b = new SolidBrush(back)) g.FillRectangle(b, r.Left + 1, r.Bottom - 1, r.Width - 1, 2);
                TextRenderer.DrawText(g, p.Text, Font, r, text, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
            }
        }

        private TabPage TabAt(Point pt)
        {
            using (Graphics g = CreateGraphics())
                foreach (var t in TabRects(g)) if (t.Value.Contains(pt)) return t.Key;
            return null;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            TabPage p = TabAt(e.Location);
            if (p != null && p.Enabled) SelectedPage = p;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            TabPage p = ShowToolTips ? TabAt(e.Location) : null;
            if (p == tipPage) return;
            tipPage = p;
            tip.SetToolTip(this, p != null ? p.ToolTip : null);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) tip.Dispose();
            base.Dispose(disposing);
        }
    }
}

namespace LidorSystems.IntegralUI.Containers.Style
{
    using S = LidorSystems.IntegralUI.Style;

    /// <summary>
    /// This stub paints only with BackColor and TextColor from these styles, and an empty color
    /// falls back to the system one. BorderColor, BackFadeColor and FillStyle are kept as set but
    /// never drawn, whereas IntegralUI draws tab borders and gradient fills from them.
    /// </summary>
    public class TabPageColorStyle
    {
        public Color BackColor { get; set; }
        public Color BackFadeColor { get; set; }
        public Color BorderColor { get; set; }
        public Color TextColor { get; set; }
        public S.FillStyle FillStyle { get; set; }
    }

    public class TabPageFormatStyle
    {
        public int ContentSpacing { get; set; }
        public Font Font { get; set; }
        public Padding Padding { get; set; }
    }

    public class TabStripStyle
    {
        public Color BackColor { get; set; }
        public Color BackFadeColor { get; set; }
        public S.FillStyle FillStyle { get; set; }
        public Padding Padding { get; set; }
    }
}
