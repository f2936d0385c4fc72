// Stand-in for the Flash Player ActiveX control (AxShockwaveFlashObjects.AxShockwaveFlash), which
// cannot be had here: ActiveX does not run under Mono and Flash has reached its end of life.
// A plain WinForms control with only the members the panel calls, written from those calls. It
// loads and plays no movie and raises nothing by itself. It lists the calls the host makes to the
// movie (CallFunction), and a person can type a request in the movie's own form,
// <invoke name="..."><arguments><string>...</string></arguments></invoke>, into its bottom box:
// Enter raises FlashCall with it, the way the movie would.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AxShockwaveFlashObjects
{
    public delegate void _IShockwaveFlashEvents_FlashCallEventHandler(object sender, _IShockwaveFlashEvents_FlashCallEvent e);

    public class _IShockwaveFlashEvents_FlashCallEvent
    {
        public string request;

        public _IShockwaveFlashEvents_FlashCallEvent(string request)
        {
            this.request = request;
        }
    }

    public class AxShockwaveFlash : Control, ISupportInitialize
    {
        private readonly TextBox calls = new TextBox();
        private readonly TextBox input = new TextBox();

        public event _IShockwaveFlashEvents_FlashCallEventHandler FlashCall;

        public AxShockwaveFlash()
        {
            calls.Multiline = true;
            calls.ReadOnly = true;
            calls.ScrollBars = ScrollBars.Vertical;
            input.Dock = DockStyle.Bottom;
            input.KeyDown += new KeyEventHandler(input_KeyDown);
            Controls.Add(calls);
            Controls.Add(input);
        }

        /// <summary>The list fills what the input box leaves (docking leaves Mono's multiline box one line high).</summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            calls.SetBounds(0, 0, ClientSize.Width, Math.Max(0, ClientSize.Height - input.Height));
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        /// <summary>Names the movie in the list; nothing is loaded.</summary>
        public void LoadMovie(int layer, string url)
        {
            calls.AppendText("LoadMovie " + layer + " " + url + Environment.NewLine);
        }

        public void Play()
        {
        }

        public void Stop()
        {
        }

        /// <summary>Lists the host's call; there is no movie to answer it.</summary>
        public string CallFunction(string request)
        {
            calls.AppendText(request + Environment.NewLine);
            return "";
        }

        private void input_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter && input.Text != "")
            {
                string request = input.Text;
                input.Text = "";
                e.Handled = true;
                if (FlashCall != null)
                {
                    FlashCall(this, new _IShockwaveFlashEvents_FlashCallEvent(request));
                }
            }
        }
    }
}
