/*
 * Runs the panel form in-process against a fake service. FixedServer answers HTTP on a free
 * loopback port from a test-supplied function, records each request and mirrors the encryption of
 * POST bodies. PanelUnderTest builds the form, feeds it movie requests through its private
 * FlashCall handler, reads back what it sent, and auto-answers modal dialogs with a timer. Prepare
 * resets the registry settings and the panel's static fields between tests. OnSta runs every panel
 * body on one shared STA thread. Completions the form posts wait in PumpContext until WaitFor
 * pumps them.
 */
extern alias elberix;

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Text;
using System.Threading;
using System.Web;
using System.Windows.Forms;
using Microsoft.Win32;
using PanelForm;

namespace CsTests.Panel
{
    /// <summary>A local HTTP listener that answers each call with the reply its test gives.</summary>
    sealed class FixedServer : IDisposable
    {
        private readonly HttpListener listener = new HttpListener();
        private readonly Func<string, string, string> reply;
        public readonly int Port;
        /// <summary>
        /// Entries are "path xml". The serving thread adds them under a lock on the list.
        /// </summary>
        public readonly List<string> Requests = new List<string>();

        /// <param name="reply">path and request XML (the ?xml= query, or the decrypted POST body) to reply XML</param>
        public FixedServer(Func<string, string, string> reply)
        {
            this.reply = reply;
            // Binding port 0 lets the OS choose a free port. The probe is stopped so HttpListener
            // can take that port.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            Port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            listener.Prefixes.Add("http://127.0.0.1:" + Port + "/");
            listener.Start();
            // The thread is a background thread, so an undisposed server does not keep the test
            // process alive.
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public string Host { get { return "127.0.0.1:" + Port; } }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext ctx;
                // Dispose closes the listener, which makes GetContext throw and ends this loop.
                try { ctx = listener.GetContext(); }
                catch { return; }
                string path = ctx.Request.Url.AbsolutePath;
                // POST requests carry an encrypted body. Other requests carry the XML in the xml
                // query parameter.
                bool encrypted = ctx.Request.HttpMethod == "POST";
                string xml = ctx.Request.QueryString["xml"];
                if (encrypted)
                {
                    using (StreamReader sr = new StreamReader(ctx.Request.InputStream))
                    {
                        xml = elberix::Obsaza.Utility.SimpleEncrypt.StringDecrypt(sr.ReadToEnd());
                    }
                }
                lock (Requests) { Requests.Add(path + " " + xml); }
                // A request with no xml parameter reaches the reply function as an empty string,
                // not null.
                string answer = reply(path, xml ?? "");
                // Only POST replies are encrypted, matching how the request came in. Requests are
                // served one at a time on this thread.
                byte[] body = Encoding.UTF8.GetBytes(encrypted ? elberix::Obsaza.Utility.SimpleEncrypt.StringEncrypt(answer) : answer);
                ctx.Response.OutputStream.Write(body, 0, body.Length);
                ctx.Response.Close();
            }
        }

        public void Dispose()
        {
            listener.Close();
        }
    }

    /// <summary>
    /// Takes the panel's posted completions and runs them when the test's thread pumps. Mono's
    /// WindowsFormsSynchronizationContext posts to the thread that first made a control, which in
    /// a shared test process may be another test's thread.
    /// </summary>
    sealed class PumpContext : SynchronizationContext
    {
        /// <summary>
        /// The queue is concurrent because Post may be called from any thread.
        /// </summary>
        private readonly System.Collections.Concurrent.ConcurrentQueue<KeyValuePair<SendOrPostCallback, object>> posted = new System.Collections.Concurrent.ConcurrentQueue<KeyValuePair<SendOrPostCallback, object>>();

        /// <summary>
        /// Post only queues. The base Send is not overridden and runs the callback directly on the
        /// caller.
        /// </summary>
        public override void Post(SendOrPostCallback d, object state)
        {
            posted.Enqueue(new KeyValuePair<SendOrPostCallback, object>(d, state));
        }

        public void RunPosted()
        {
            KeyValuePair<SendOrPostCallback, object> item;
            // The loop also drains callbacks queued by the callbacks it runs.
            while (posted.TryDequeue(out item))
            {
                // The pump is reinstalled before each callback, so continuations the callback
                // posts come back to this queue even if earlier code replaced the thread's
                // context.
                SetSynchronizationContext(this);
                item.Key(item.Value);
            }
        }
    }

    /// <summary>The panel form driven the way the movie would drive it, on an STA thread with a message loop.</summary>
    sealed class PanelUnderTest : IDisposable
    {
        public const string Root = @"Software\OBSAZA\OmniStore\YoStore";
        public readonly BriveriaWebStorage Form;
        /// <summary>
        /// This is static because all panels run on the one shared STA thread and post to the same
        /// queue.
        /// </summary>
        private static readonly PumpContext pump = new PumpContext();
        /// <summary>
        /// Type names of the modal dialogs the timer has closed, in order.
        /// </summary>
        public readonly List<string> Dialogs = new List<string>();
        public DialogResult Answer = DialogResult.OK;
        private readonly System.Windows.Forms.Timer closer = new System.Windows.Forms.Timer();

        /// <summary>
        /// A Windows Forms timer ticks through the message loop of the creating thread. It
        /// therefore also fires inside a modal dialog's loop, letting CloseDialogs end ShowDialog.
        /// </summary>
        public PanelUnderTest()
        {
            Form = new BriveriaWebStorage(new string[0]);
            closer.Interval = 100;
            closer.Tick += delegate { CloseDialogs(); };
            closer.Start();
        }

        public static string Get(string name)
        {
            // CreateSubKey opens or creates the key, so a missing key or value reads as "".
            RegistryKey key = Registry.CurrentUser.CreateSubKey(Root);
            return Convert.ToString(key.GetValue(name, ""));
        }

        public static void Set(string name, string value)
        {
            Registry.CurrentUser.CreateSubKey(Root).SetValue(name, value);
        }

        /// <summary>Settings for a start without stored credentials, pointed at the listener.</summary>
        public static void Prepare(FixedServer server)
        {
            // A null server leaves the portal URL empty, for tests that make no network calls.
            Set("servicePortalURL", server == null ? "" : "http://" + server.Host);
            Set("UseProxy", "N");
            Set("needLogin", "Y");
            Set("USERID", "");
            Set("USERPASSWORD", "");
            Set("LTINFO", "");
            Set("CurrentUser", "");
            // One panel runs per process; the statics it keeps start anew for each test.
            Assembly panel = typeof(BriveriaWebStorage).Assembly;
            foreach (string field in new[] { "_userid", "_pwd", "_OTP", "_tokenEncode" })
            {
                panel.GetType("PanelForm.Com.Obsaza.Webstorage.Model.PanelConfig").GetField(field, BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, "");
            }
            foreach (string field in new[] { "regUid", "regPwd" })
            {
                panel.GetType("PanelForm.Com.Obsaza.Webstorage.Helper.CheckAccount").GetField(field, BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, "");
            }
            PanelForm.Com.Obsaza.CloudAPI.ApiConfig.Token = "";
        }

        /// <summary>Raises the panel's FlashCall handler with a request in the movie's form.</summary>
        public void Movie(string name, params string[] args)
        {
            // The invoke name is inserted as is. Arguments are HTML-encoded, so XML passed as an
            // argument arrives as text, e.g. "<setup>" becomes "&lt;setup&gt;".
            StringBuilder sb = new StringBuilder("<invoke name=\"" + name + "\" returntype=\"xml\"><arguments>");
            foreach (string a in args)
            {
                sb.Append("<string>" + HttpUtility.HtmlEncode(a) + "</string>");
            }
            sb.Append("</arguments></invoke>");
            // The pump is installed before the handler runs, so work it continues asynchronously
            // is queued for WaitFor.
            SynchronizationContext.SetSynchronizationContext(pump);
            Call("player_FlashCall", Flash, new AxShockwaveFlashObjects._IShockwaveFlashEvents_FlashCallEvent(sb.ToString()));
        }

        public void Call(string method, params object[] args)
        {
            SynchronizationContext.SetSynchronizationContext(pump);
            // Reflection wraps exceptions thrown by the method in TargetInvocationException.
            typeof(BriveriaWebStorage).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(Form, args);
        }

        private AxShockwaveFlashObjects.AxShockwaveFlash Flash
        {
            get { return (AxShockwaveFlashObjects.AxShockwaveFlash)Field("swfPanel"); }
        }

        private object Field(string name)
        {
            return typeof(BriveriaWebStorage).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(Form);
        }

        /// <summary>What the panel has sent to the movie so far.</summary>
        public string MovieCalls
        {
            // This reads the accumulated text of the flash control's first child control.
            get { return Flash.Controls[0].Text; }
        }

        /// <summary>
        /// Polls about every 20 ms, pumping window messages and then posted completions, for up to
        /// ms milliseconds (20000 by default). The final check counts a condition that became true
        /// on the last pass.
        /// </summary>
        public bool WaitFor(Func<bool> done, int ms = 20000)
        {
            Stopwatch sw = Stopwatch.StartNew();
            while (!done() && sw.ElapsedMilliseconds < ms)
            {
                Application.DoEvents();
                pump.RunPosted();
                Thread.Sleep(20);
            }
            return done();
        }

        /// <summary>
        /// At most one dialog is closed per tick, so nested dialogs close over successive ticks.
        /// Setting DialogResult on a modal form ends its ShowDialog with that value.
        /// </summary>
        private void CloseDialogs()
        {
            foreach (Form f in Application.OpenForms)
            {
                if (f != Form && f.Modal && f.Visible)
                {
                    Dialogs.Add(f.GetType().Name);
                    f.DialogResult = Answer;
                    return;
                }
            }
        }

        public void Dispose()
        {
            // Stopping the closer first keeps it from acting during teardown. The form's timers
            // are then stopped so they do not tick on the shared thread after the form is gone.
            closer.Stop();
            ((NotifyIcon)Field("trayIcon")).Dispose();
            foreach (string t in new[] { "balloonTimer", "statusTimer", "updateTimer", "checkTimer" })
            {
                ((System.Windows.Forms.Timer)Field(t)).Stop();
            }
            Form.Dispose();
        }

        /// <summary>
        /// Queue of test bodies for the shared STA thread. Bodies run strictly in the order they
        /// are added.
        /// </summary>
        private static readonly System.Collections.Concurrent.BlockingCollection<Action> work = new System.Collections.Concurrent.BlockingCollection<Action>();
        private static Thread sta;

        /// <summary>Runs a test body on the one STA thread that all panel tests share.</summary>
        public static void OnSta(Action body)
        {
            // The lock makes sure the STA thread is created only once, even when callers arrive
            // together.
            lock (work)
            {
                if (sta == null)
                {
                    sta = new Thread(() =>
                    {
                        // GetConsumingEnumerable blocks forever, so the thread never ends. Being a
                        // background thread, it does not keep the process alive.
                        foreach (Action a in work.GetConsumingEnumerable())
                        {
                            a();
                        }
                    });
                    sta.IsBackground = true;
                    sta.SetApartmentState(ApartmentState.STA);
                    sta.Start();
                }
            }
            Exception error = null;
            ManualResetEvent done = new ManualResetEvent(false);
            // Exceptions are captured inside the work item, so the thread keeps serving later
            // bodies and the failure is rethrown on the caller.
            work.Add(() =>
            {
                // A modal dialog's loop would otherwise put Mono's context in place of the pump.
                bool autoInstall = WindowsFormsSynchronizationContext.AutoInstall;
                WindowsFormsSynchronizationContext.AutoInstall = false;
                try
                {
                    body();
                }
                catch (Exception e)
                {
                    error = e;
                }
                // AutoInstall is restored after the body whether or not it threw, because the
                // catch swallows the exception first.
                WindowsFormsSynchronizationContext.AutoInstall = autoInstall;
                done.Set();
            });
            // The calling test thread blocks until the STA thread has run this body.
            done.WaitOne();
            if (error != null)
            {
                // ExceptionDispatchInfo rethrows with the original stack trace, so assertion
                // failures inside the body fail the test normally.
                ExceptionDispatchInfo.Capture(error).Throw();
            }
        }
    }
}
