// Stand-in for the ACVsWin control library, which no package registry serves: the uTextBox that
// the sign-in form uses, a TextBox that shows a tip (cue text) while it is empty and unfocused.
// Written from the form's calls; built on WinForms.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ACVsWin
{
    public class uTextBox : TextBox
    {
        private readonly Label tip = new Label();
        private Color tipColor = Color.Gray;
        private Font tipFont;

        public uTextBox()
        {
            tip.AutoSize = false;
            tip.Dock = DockStyle.Fill;
            tip.TextAlign = ContentAlignment.MiddleLeft;
            tip.Cursor = Cursors.IBeam;
            tip.ForeColor = tipColor;
            tip.MouseDown += (s, e) => Focus();
            Controls.Add(tip);
            UpdateTip();
        }

        /// <summary>The text shown while the box is empty and unfocused.</summary>
        public string TipText
        {
            get { return tip.Text; }
            set { tip.Text = value; UpdateTip(); }
        }

        public Color TipColor
        {
            get { return tipColor; }
            set { tipColor = value; tip.ForeColor = value; }
        }

        public Font TipFont
        {
            get { return tipFont ?? Font; }
            set { tipFont = value; UpdateTip(); }
        }

        private void UpdateTip()
        {
            tip.Font = TipFont;
            tip.BackColor = BackColor;
            tip.Visible = TextLength == 0 && !Focused && !string.IsNullOrEmpty(tip.Text);
        }

        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); UpdateTip(); }
        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); UpdateTip(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); UpdateTip(); }
        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); UpdateTip(); }
        protected override void OnBackColorChanged(EventArgs e) { base.OnBackColorChanged(e); UpdateTip(); }
    }
}
