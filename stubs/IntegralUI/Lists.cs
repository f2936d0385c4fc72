// Stand-in for IntegralUI's Lists (ListView, ListBox and their items and styles): see Common.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using S = LidorSystems.IntegralUI.Style;
using KS = LidorSystems.IntegralUI.Controls.Style;
using LS = LidorSystems.IntegralUI.Lists.Style;

namespace LidorSystems.IntegralUI.Lists
{
    public enum ColumnContentType { Text, CheckBox }

    /// <summary>The scrolling area of a list, where its rows are drawn.</summary>
    public class ListContentPanel : Panel
    {
        public ListContentPanel()
        {
            DoubleBuffered = true;
            AutoScroll = true;
            ResizeRedraw = true;
        }
    }

    /// <summary>A list drawn row by row into its ContentPanel.</summary>
    public abstract class ListControlBase : Control, ISupportInitialize
    {
        protected readonly ToolTip Tip = new ToolTip();
        private string tipText;

        protected ListControlBase()
        {
            ContentPanel = new ListContentPanel { Dock = DockStyle.Fill, BackColor = Color.White };
            Controls.Add(ContentPanel);
            ContentPanel.Paint += (s, e) => PaintRows(e.Graphics);
            ContentPanel.MouseDown += (s, e) => { ContentPanel.Focus(); RowClicked(RowAt(e.Y), e.Location); };
            ContentPanel.MouseMove += (s, e) => ShowTip(TipAt(RowAt(e.Y)));
            ContentPanel.Scroll += (s, e) => UpdateView();
            ContentPanel.GotFocus += (s, e) => OnGotFocus(e);
            ContentPanel.LostFocus += (s, e) => OnLostFocus(e);
        }

        public ListContentPanel ContentPanel { get; private set; }
        /// <summary>
        /// These three styles are stored but never read. Rows are drawn with the control's own Font
        /// and system colors, whereas IntegralUI renders with its styles.
        /// </summary>
        public KS.ToolTipStyle ToolTipStyle { get; set; }
        public S.ControlFormatStyle FormatStyle { get; set; }
        public LS.ListItemFormatStyle ItemFormatStyle { get; set; }

        public void BeginInit() { }
        public void EndInit() { UpdateView(); }

        protected int RowHeight { get { return Math.Max(Font.Height + 6, 22); } }
        protected abstract int RowCount { get; }
        protected virtual int RowsTop { get { return 0; } }
        protected abstract void DrawRow(Graphics g, int row, Rectangle bounds);
        protected abstract void RowClicked(int row, Point pt);
        protected abstract string TipAt(int row);

        protected int RowAt(int y)
        {
            int row = (y - ContentPanel.AutoScrollPosition.Y - RowsTop) / RowHeight;
            return y - ContentPanel.AutoScrollPosition.Y < RowsTop || row >= RowCount ? -1 : row;
        }

        protected Rectangle RowBounds(int row)
        {
            Point o = ContentPanel.AutoScrollPosition;
            return new Rectangle(o.X, o.Y + RowsTop + row * RowHeight, Math.Max(ContentPanel.ClientSize.Width - o.X, ContentWidth), RowHeight);
        }

        protected virtual int ContentWidth { get { return 0; } }

        protected virtual void PaintRows(Graphics g)
        {
            for (int i = 0; i < RowCount; i++) DrawRow(g, i, RowBounds(i));
        }

        private void ShowTip(string text)
        {
            if (text == tipText) return;
            tipText = text;
            Tip.SetToolTip(ContentPanel, text);
        }

        /// <summary>Sets the scroll size and places embedded controls, then redraws.</summary>
        public virtual void UpdateView()
        {
            ContentPanel.AutoScrollMinSize = new Size(ContentWidth, RowsTop + RowCount * RowHeight);
            ContentPanel.Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Tip.Dispose();
            base.Dispose(disposing);
        }
    }

    // ---- ListView ----

    public class ListBaseColumn
    {
        private string headerText;
        private int width = 100;
        internal ListView Owner;

        public string HeaderText
        {
            get { return headerText; }
            set { headerText = value; if (Owner != null) Owner.UpdateView(); }
        }

        public int Width
        {
            get { return width; }
            set { width = Math.Max(0, value); if (Owner != null) Owner.UpdateView(); }
        }
    }

    public class ListViewColumn : ListBaseColumn
    {
        public ColumnContentType ContentType { get; set; }
    }

    public class ListViewColumnCollection : IEnumerable
    {
        private readonly List<ListBaseColumn> list = new List<ListBaseColumn>();
        private readonly ListView owner;
        internal ListViewColumnCollection(ListView owner) { this.owner = owner; }

        public int Count { get { return list.Count; } }
        public ListBaseColumn this[int index] { get { return list[index]; } }

        public void Add(ListBaseColumn column)
        {
            column.Owner = owner;
            list.Add(column);
            owner.UpdateView();
        }

        public void AddRange(object[] columns) { foreach (object c in columns) Add((ListBaseColumn)c); }
        public IEnumerator GetEnumerator() { return list.ToArray().GetEnumerator(); }
    }

    public class ListBaseSubItem
    {
        private string text = "";
        internal ListViewItem Item;

        public string Text
        {
            get { return text; }
            set { text = value ?? ""; Changed(); }
        }

        public object Tag { get; set; }
        public bool StyleFromParent { get; set; } = true;
        /// <summary>
        /// Only the TextColor of these two styles is read, and only when StyleFromParent is false.
        /// IntegralUI also applies the other colors in these styles when drawing a sub-item.
        /// </summary>
        public S.ControlColorStyle NormalStyle { get; } = new S.ControlColorStyle();
        public S.ControlColorStyle SelectedStyle { get; } = new S.ControlColorStyle();

        protected void Changed()
        {
            if (Item != null && Item.Owner != null) Item.Owner.UpdateView();
        }
    }

    public class ListViewSubItem : ListBaseSubItem
    {
        private Control control;
        private Image image;
        private string content;

        /// <summary>A control shown in the cell; a click on it selects the cell.</summary>
        public Control Control
        {
            get { return control; }
            set { control = value; if (Item != null && Item.Owner != null) Item.Owner.Embed(this); }
        }

        public Image Image
        {
            get { return image; }
            set { image = value; Changed(); }
        }

        /// <summary>Markup for the cell: an &lt;img src="..."&gt; shows that picture, other text
        /// shows without its tags.</summary>
        public string Content
        {
            get { return content; }
            set { content = value; Changed(); }
        }
    }

    public class ListViewSubItemCollection : IEnumerable
    {
        private readonly List<ListViewSubItem> list = new List<ListViewSubItem>();
        private readonly ListViewItem item;
        internal ListViewSubItemCollection(ListViewItem item) { this.item = item; }

        public int Count { get { return list.Count; } }
        public ListViewSubItem this[int index] { get { return list[index]; } }

        public int Add(ListViewSubItem subItem)
        {
            subItem.Item = item;
            list.Add(subItem);
            if (item.Owner != null) { item.Owner.Embed(subItem); item.Owner.UpdateView(); }
            return list.Count - 1;
        }

        public IEnumerator GetEnumerator() { return list.ToArray().GetEnumerator(); }
    }

    public class ListViewItem
    {
        private string text = "";
        internal ListView Owner;

        public ListViewItem() { SubItems = new ListViewSubItemCollection(this); }

        public ListViewSubItemCollection SubItems { get; private set; }
        public string ToolTip { get; set; }
        public object Tag { get; set; }

        /// <summary>Shown in the first column while the item has no sub-items.</summary>
        public string Text
        {
            get { return text; }
            set { text = value ?? ""; if (Owner != null) Owner.UpdateView(); }
        }

        public void Remove() { if (Owner != null) Owner.Items.Remove(this); }
    }

    public class ListViewItemCollection : IEnumerable
    {
        private readonly List<ListViewItem> list = new List<ListViewItem>();
        private readonly ListView owner;
        internal ListViewItemCollection(ListView owner) { this.owner = owner; }

        public int Count { get { return list.Count; } }
        public ListViewItem this[int index] { get { return list[index]; } }

        public int Add(ListViewItem item)
        {
            item.Owner = owner;
            list.Add(item);
            foreach (ListViewSubItem s in item.SubItems) owner.Embed(s);
            owner.UpdateView();
            return list.Count - 1;
        }

        public void Remove(ListViewItem item)
        {
            if (!list.Remove(item)) return;
            item.Owner = null;
            foreach (ListViewSubItem s in item.SubItems)
                if (s.Control != null) owner.ContentPanel.Controls.Remove(s.Control);
            owner.ItemRemoved(item);
        }

        public void Clear()
        {
            foreach (ListViewItem i in list.ToArray()) Remove(i);
        }

        public int IndexOf(ListViewItem item) { return list.IndexOf(item); }
        public IEnumerator GetEnumerator() { return list.ToArray().GetEnumerator(); }
    }

    /// <summary>A list with column headers; each sub-item fills the column of its index.</summary>
    public class ListView : ListControlBase
    {
        private ListViewItem selectedItem;
        private readonly Dictionary<string, Image> pictures = new Dictionary<string, Image>();
        private ListBaseColumn resizing;
        private int resizeStart, resizeWidth;

        public ListView()
        {
            Columns = new ListViewColumnCollection(this);
            Items = new ListViewItemCollection(this);
            ContentPanel.MouseDown += HeaderMouseDown;
            ContentPanel.MouseMove += HeaderMouseMove;
            ContentPanel.MouseUp += HeaderMouseUp;
        }

        public event ObjectCancelEventHandler BeforeSelect;
        public event ObjectEventHandler AfterSelect;
        public event ObjectEventHandler AfterSubItemSelect;
        public event ObjectEventHandler ItemSelectionChanged;
        public event ObjectEventHandler ColumnResized;

        public ListViewColumnCollection Columns { get; private set; }
        public ListViewItemCollection Items { get; private set; }
        public ListViewSubItem SelectedSubItem { get; set; }

        public ListViewItem SelectedItem
        {
            get { return selectedItem; }
            set { Select(value); }
        }

        /// <summary>
        /// These style objects are only stored, and the header and selection are painted with
        /// system brushes and the control Font. IntegralUI draws its columns, header and groups
        /// with these styles.
        /// </summary>
        public LS.ListViewColorStyle ColorStyle { get; set; }
        public LS.ListColumnFormatStyle ColumnFormatStyle { get; set; }
        public LS.ListColumnColorStyle NormalColumnStyle { get; set; }
        public LS.ListColumnColorStyle SelectedColumnStyle { get; set; }
        public LS.ListViewGroupFormatStyle GroupFormatStyle { get; set; }
        public LS.ListItemFormatStyle SubItemFormatStyle { get; set; }
        public bool Footer { get; set; }

        public void UpdateCurrentView() { UpdateView(); }

        protected override int RowCount { get { return Items.Count; } }
        protected override int RowsTop { get { return RowHeight; } }

        protected override int ContentWidth
        {
            get { int w = 0; foreach (ListBaseColumn c in Columns) w += c.Width; return w; }
        }

        private bool Select(ListViewItem item)
        {
            if (item == selectedItem) return true;
            var before = new ObjectCancelEventArgs(item);
            if (BeforeSelect != null) BeforeSelect(this, before);
            if (before.Cancel) return false;
            selectedItem = item;
            SelectedSubItem = null;
            ContentPanel.Invalidate();
            if (AfterSelect != null) AfterSelect(this, new ObjectEventArgs(item));
            if (ItemSelectionChanged != null) ItemSelectionChanged(this, new ObjectEventArgs(item));
            return true;
        }

        private void SelectSubItem(ListViewItem item, ListViewSubItem sub)
        {
            if (!Select(item) || sub == null) return;
            SelectedSubItem = sub;
            if (AfterSubItemSelect != null) AfterSubItemSelect(this, new ObjectEventArgs(sub));
        }

        internal void ItemRemoved(ListViewItem item)
        {
            if (item == selectedItem)
            {
                selectedItem = null;
                SelectedSubItem = null;
                if (ItemSelectionChanged != null) ItemSelectionChanged(this, new ObjectEventArgs(null));
            }
            UpdateView();
        }

        internal void Embed(ListViewSubItem sub)
        {
            Control c = sub.Control;
            if (c == null || ContentPanel.Controls.Contains(c)) { UpdateView(); return; }
            ContentPanel.Controls.Add(c);
            c.Click += (s, e) => { if (sub.Item != null && sub.Item.Owner == this) SelectSubItem(sub.Item, sub); };
            UpdateView();
        }

        private Rectangle CellBounds(int row, int column)
        {
            Rectangle r = RowBounds(row);
            int x = r.X;
            for (int i = 0; i < column; i++) x += Columns[i].Width;
            return new Rectangle(x, r.Y, Columns[column].Width, r.Height);
        }

        public override void UpdateView()
        {
            base.UpdateView();
            for (int row = 0; row < Items.Count; row++)
            {
                ListViewSubItemCollection subs = Items[row].SubItems;
                for (int col = 0; col < subs.Count; col++)
                {
                    Control c = subs[col].Control;
                    if (c == null) continue;
                    c.Visible = col < Columns.Count;
                    if (!c.Visible) continue;
                    Rectangle cell = CellBounds(row, col);
                    c.Location = new Point(cell.X + (cell.Width - c.Width) / 2, cell.Y + (cell.Height - c.Height) / 2);
                }
            }
        }

        protected override void PaintRows(Graphics g)
        {
            Point o = ContentPanel.AutoScrollPosition;
            int x = o.X;
            foreach (ListBaseColumn c in Columns)
            {
                var r = new Rectangle(x, 0, c.Width, RowHeight);
                g.FillRectangle(SystemBrushes.Control, r);
                g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
                TextRenderer.DrawText(g, c.HeaderText, Font, Rectangle.Inflate(r, -4, 0), SystemColors.ControlText, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);
                x += c.Width;
            }
            g.SetClip(new Rectangle(0, RowHeight, ContentPanel.ClientSize.Width, ContentPanel.ClientSize.Height));
            base.PaintRows(g);
        }

        protected override void DrawRow(Graphics g, int row, Rectangle bounds)
        {
            ListViewItem item = Items[row];
            bool sel = item == selectedItem;
            if (sel) g.FillRectangle(SystemBrushes.Highlight, bounds);
            for (int col = 0; col < Columns.Count; col++)
            {
                Rectangle cell = CellBounds(row, col);
                ListViewSubItem sub = col < item.SubItems.Count ? item.SubItems[col] : null;
                string text = sub != null ? sub.Text : col == 0 ? item.Text : "";
                Color color = sel ? SystemColors.HighlightText : ForeColor;
                if (sub != null && !sub.StyleFromParent)
                {
                    Color own = sel ? sub.SelectedStyle.TextColor : sub.NormalStyle.TextColor;
                    if (!own.IsEmpty) color = own;
                }
                Image pic = sub == null ? null : sub.Image ?? Picture(sub.Content);
                if (pic != null)
                {
                    int h = Math.Min(pic.Height, cell.Height - 2);
                    int w = pic.Height == 0 ? 0 : pic.Width * h / pic.Height;
                    g.DrawImage(pic, new Rectangle(cell.X + 2, cell.Y + (cell.Height - h) / 2, w, h));
                    cell = new Rectangle(cell.X + w + 4, cell.Y, Math.Max(0, cell.Width - w - 4), cell.Height);
                }
                if (sub != null && string.IsNullOrEmpty(text) && sub.Content != null)
                    text = Regex.Replace(sub.Content, "<[^>]*>", "");
                TextRenderer.DrawText(g, text, Font, Rectangle.Inflate(cell, -3, 0), color, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);
            }
        }

        private Image Picture(string content)
        {
            if (string.IsNullOrEmpty(content)) return null;
            Match m = Regex.Match(content, "<img[^>]*src\\s*=\\s*\"([^\"]*)\"", RegexOptions.IgnoreCase);
            if (!m.Success) return null;
            string path = m.Groups[1].Value;
            Image pic;
            if (pictures.TryGetValue(path, out pic)) return pic;
            string local = File.Exists(path) ? path : path.Replace('\\', Path.DirectorySeparatorChar);
            try { pic = File.Exists(local) ? Image.FromFile(local) : null; }
            catch (Exception) { pic = null; }
            pictures[path] = pic;
            return pic;
        }

        protected override void RowClicked(int row, Point pt)
        {
            if (row < 0 || resizing != null) return;
            ListViewItem item = Items[row];
            int x = ContentPanel.AutoScrollPosition.X;
            ListViewSubItem sub = null;
            for (int col = 0; col < Columns.Count; col++)
            {
                if (pt.X >= x && pt.X < x + Columns[col].Width && col < item.SubItems.Count) sub = item.SubItems[col];
                x += Columns[col].Width;
            }
            SelectSubItem(item, sub);
        }

        protected override string TipAt(int row) { return row < 0 ? null : Items[row].ToolTip; }

        private ListBaseColumn BorderAt(Point pt)
        {
            if (pt.Y >= RowHeight) return null;
            int x = ContentPanel.AutoScrollPosition.X;
            foreach (ListBaseColumn c in Columns)
            {
                x += c.Width;
                if (Math.Abs(pt.X - x) <= 3) return c;
            }
            return null;
        }

        private void HeaderMouseDown(object sender, MouseEventArgs e)
        {
            resizing = BorderAt(e.Location);
            resizeStart = e.X;
            if (resizing != null) resizeWidth = resizing.Width;
        }

        private void HeaderMouseMove(object sender, MouseEventArgs e)
        {
            if (resizing != null) resizing.Width = resizeWidth + e.X - resizeStart;
            ContentPanel.Cursor = resizing != null || BorderAt(e.Location) != null ? Cursors.VSplit : Cursors.Default;
        }

        private void HeaderMouseUp(object sender, MouseEventArgs e)
        {
            ListBaseColumn done = resizing;
            resizing = null;
            if (done != null && ColumnResized != null) ColumnResized(this, new ObjectEventArgs(done));
        }
    }

    // ---- ListBox ----

    public class ListBoxItem
    {
        private string text = "";
        private bool isChecked;
        internal ListBox Owner;

        public ListBoxItem() { }
        public ListBoxItem(string text) { this.text = text ?? ""; }

        public object Tag { get; set; }

        public string Text
        {
            get { return text; }
            set { text = value ?? ""; if (Owner != null) Owner.UpdateView(); }
        }

        public bool Checked
        {
            get { return isChecked; }
            set
            {
                if (isChecked == value) return;
                isChecked = value;
                if (Owner != null) Owner.ItemChecked(this);
            }
        }

        public CheckState CheckState
        {
            get { return isChecked ? CheckState.Checked : CheckState.Unchecked; }
            set { Checked = value != CheckState.Unchecked; }
        }

        /// <summary>Set by the designer on the item that starts selected.</summary>
        public bool Selected
        {
            get { return Owner != null && Owner.SelectedItem == this; }
            set { if (value && Owner != null) Owner.SelectedItem = this; else pendingSelect = value; }
        }

        internal bool pendingSelect;

        public void Remove() { if (Owner != null) Owner.Items.Remove(this); }
    }

    public class ListBoxItemCollection : IEnumerable
    {
        private readonly List<ListBoxItem> list = new List<ListBoxItem>();
        private readonly ListBox owner;
        internal ListBoxItemCollection(ListBox owner) { this.owner = owner; }

        public int Count { get { return list.Count; } }
        public ListBoxItem this[int index] { get { return list[index]; } }

        public int Add(ListBoxItem item)
        {
            item.Owner = owner;
            list.Add(item);
            if (item.pendingSelect) owner.SelectedItem = item;
            owner.UpdateView();
            return list.Count - 1;
        }

        public void AddRange(object[] items) { foreach (object o in items) Add((ListBoxItem)o); }

        public void Remove(ListBoxItem item)
        {
            if (!list.Remove(item)) return;
            item.Owner = null;
            if (owner.SelectedItem == item) owner.SelectedItem = null;
            owner.UpdateView();
        }

        public void Clear() { foreach (ListBoxItem i in list.ToArray()) Remove(i); }
        public IEnumerator GetEnumerator() { return list.ToArray().GetEnumerator(); }
    }

    /// <summary>The checked items of a list box; Clear unchecks them.</summary>
    public class CheckedListBoxItemCollection : IEnumerable
    {
        private readonly ListBox owner;
        internal CheckedListBoxItemCollection(ListBox owner) { this.owner = owner; }

        private List<ListBoxItem> Checked()
        {
            var l = new List<ListBoxItem>();
            foreach (ListBoxItem i in owner.Items) if (i.Checked) l.Add(i);
            return l;
        }

        public int Count { get { return Checked().Count; } }
        public void Clear() { foreach (ListBoxItem i in Checked()) i.Checked = false; }
        public IEnumerator GetEnumerator() { return Checked().GetEnumerator(); }
    }

    /// <summary>A list of text items, with a check box on each when CheckBoxes is set.</summary>
    public class ListBox : ListControlBase
    {
        private ListBoxItem selectedItem;

        public ListBox()
        {
            Items = new ListBoxItemCollection(this);
            CheckedItems = new CheckedListBoxItemCollection(this);
            ColorStyle = new LS.ListBoxColorStyle();
        }

        public event ObjectEventHandler AfterCheck;

        public ListBoxItemCollection Items { get; private set; }
        public CheckedListBoxItemCollection CheckedItems { get; private set; }
        public bool CheckBoxes { get; set; }
        public bool Scrollable { get; set; }
        /// <summary>
        /// ColorStyle contributes only BackColor and TextColor, and CheckBoxStyle contributes only
        /// the height of ButtonSize. SelectedItemStyle is stored but never read, so the selected
        /// row always uses the system highlight colors, whereas IntegralUI paints it with that
        /// style.
        /// </summary>
        public LS.ListBoxColorStyle ColorStyle { get; set; }
        public KS.CheckBoxButtonStyle CheckBoxStyle { get; set; }
        public LS.ListItemColorStyle SelectedItemStyle { get; set; }

        public ListBoxItem SelectedItem
        {
            get { return selectedItem; }
            set { selectedItem = value; ContentPanel.Invalidate(); }
        }

        internal void ItemChecked(ListBoxItem item)
        {
            ContentPanel.Invalidate();
            if (AfterCheck != null) AfterCheck(this, new ObjectEventArgs(item));
        }

        protected override int RowCount { get { return Items.Count; } }

        private int BoxSize
        {
            get { return CheckBoxStyle != null && CheckBoxStyle.ButtonSize.Height > 0 ? CheckBoxStyle.ButtonSize.Height : 14; }
        }

        protected override void PaintRows(Graphics g)
        {
            Color back = ColorStyle != null && !ColorStyle.BackColor.IsEmpty && ColorStyle.BackColor.A > 0 ? ColorStyle.BackColor : ContentPanel.BackColor;
            using (var b = new SolidBrush(back)) g.FillRectangle(b, ContentPanel.ClientRectangle);
            base.PaintRows(g);
        }

        protected override void DrawRow(Graphics g, int row, Rectangle bounds)
        {
            ListBoxItem item = Items[row];
            bool sel = item == selectedItem;
            if (sel) g.FillRectangle(SystemBrushes.Highlight, bounds);
            int x = bounds.X + 3;
            if (CheckBoxes)
            {
                int s = BoxSize;
                ControlPaint.DrawCheckBox(g, x, bounds.Y + (bounds.Height - s) / 2, s, s, item.Checked ? ButtonState.Checked : ButtonState.Normal);
                x += s + 4;
            }
            Color text = sel ? SystemColors.HighlightText : ColorStyle != null && !ColorStyle.TextColor.IsEmpty ? ColorStyle.TextColor : ForeColor;
            TextRenderer.DrawText(g, item.Text, Font, new Rectangle(x, bounds.Y, Math.Max(0, bounds.Right - x), bounds.Height), text, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);
        }

        protected override void RowClicked(int row, Point pt)
        {
            if (row < 0) return;
            ListBoxItem item = Items[row];
            SelectedItem = item;
            if (CheckBoxes && pt.X < RowBounds(row).X + BoxSize + 7) item.Checked = !item.Checked;
        }

        protected override string TipAt(int row) { return null; }
    }
}

namespace LidorSystems.IntegralUI.Lists.Style
{
    public class ListItemColorStyle
    {
        public Color BackColor { get; set; }
        public Color BackFadeColor { get; set; }
        public Color BorderColor { get; set; }
    }

    public class ListItemFormatStyle
    {
        public Font Font { get; set; }
    }

    public class ListBoxColorStyle
    {
        public Color BackColor { get; set; }
        public Color TextColor { get; set; }
    }

    public class ListColumnColorStyle
    {
        public Color HeaderColor { get; set; }
        public Color HeaderFadeColor { get; set; }
        public Color HeaderTextColor { get; set; }
    }

    public class ListColumnFormatStyle
    {
        public Font FooterFont { get; set; }
        public Font HeaderFont { get; set; }
    }

    public class ListViewColorStyle
    {
        public Color BorderColor { get; set; }
        public Color FixedBorderColor { get; set; }
    }

    public class ListViewGroupFormatStyle
    {
        public Font HeaderFont { get; set; }
    }
}
