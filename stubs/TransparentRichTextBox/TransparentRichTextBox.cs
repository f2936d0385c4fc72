// Stand-in for the TransparentRichTextBox control, which no package registry serves: the
// mobile-app guide shows its read-only text in it. Here it is a plain WinForms RichTextBox that
// takes its parent's background colour, since a see-through text box is not drawn under Mono.
using System;
using System.Windows.Forms;

namespace TransparentRichTextBox
{
    public class TransparentRichTextBox : RichTextBox
    {
        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            if (Parent != null && Parent.BackColor.A == 255) BackColor = Parent.BackColor;
        }
    }
}
