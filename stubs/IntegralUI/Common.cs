// Stand-in for the LidorSystems IntegralUI control suite, which no package registry serves.
// Written from the client's own calls (settings, backup and rule forms): only the members they
// use, built on WinForms. The tab control, list view, list box and check box really show and
// hold their pages, items and checks; the style objects keep what the designer sets and are
// otherwise not drawn. TabControl.License(String) checks nothing and unlocks nothing.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace LidorSystems.IntegralUI
{
    public class ObjectEventArgs : EventArgs
    {
        public ObjectEventArgs(object obj) { Object = obj; }
        public object Object { get; private set; }
    }

    public class ObjectCancelEventArgs : CancelEventArgs
    {
        public ObjectCancelEventArgs(object obj) { Object = obj; }
        public object Object { get; private set; }
    }

    public delegate void ObjectEventHandler(object sender, ObjectEventArgs e);
    public delegate void ObjectCancelEventHandler(object sender, ObjectCancelEventArgs e);

    public enum FadingSpeed { Normal, Slow }

    /// <summary>A page of a container: a panel whose Text is shown on its tab.</summary>
    public class PageBase : Panel
    {
        [Browsable(true)]
        public override string Text
        {
            get { return base.Text; }
            set { base.Text = value; }
        }
    }
}

namespace LidorSystems.IntegralUI.Style
{
    using System.Drawing;

    public enum CornerShape { Square, Round1, Concave }
    public enum FillStyle { Solid, Gradient }
    public enum VisualStyle { System, Custom }

    public class BorderCornerShape
    {
        public CornerShape TopLeft { get; set; }
        public CornerShape TopRight { get; set; }
        public CornerShape BottomLeft { get; set; }
        public CornerShape BottomRight { get; set; }
    }

    public class ControlColorStyle
    {
        public Color TextColor { get; set; }
    }

    public class ControlFormatStyle
    {
        public BorderCornerShape BorderCornerShape { get; set; }
        public int BorderCornerRadius { get; set; }
        public Font Font { get; set; }
        public ContentAlignment TextAlign { get; set; }
    }
}
