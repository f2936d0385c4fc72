/*
 * Hosts a Shockwave Flash ActiveX panel inside a Windows Forms window and system-tray icon, and
 * drives a cloud-storage account login and status cycle around it. The constructor reads start-up
 * flags from the registry and command line, builds the form, loads the panel movie, and then sets
 * up helper processes, language strings, the tray menu and timers. The panel talks back through
 * FlashCall XML requests, and its "isReady" call fills the panel and starts the polling timers.
 * The host talks to the panel through CallFunction strings built by EncodeInvoke. Account checks
 * run as a chain of completion callbacks: gateway, token, account info, user state. Every failure
 * in that chain ends in checkLoginState, and a shared counter (checkTime) limits retries. Flags
 * such as isShowLogin, isShowOTP, isSupport and isFirst are shared by the timers, callbacks and
 * panel handlers, and decide what each of them does next.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Web;
using System.Diagnostics;
using System.Threading;
using System.IO;
using System.Text;
using System.Xml;
using System.ComponentModel;

using Obsaza.Utility;
using PanelForm.Com.Obsaza.Webstorage.Helper;
using PanelForm.Com.Obsaza.Webstorage.Model;
using PanelForm.Com.Obsaza.Webstorage.Controller;
using PanelForm.Com.Obsaza.CloudAPI.Service;
using PanelForm.Com.Obsaza.CloudAPI.Events;
using PanelForm.Com.Obsaza.CloudAPI.Request;
using PanelForm.Com.Obsaza.CloudAPI.Response;
using PanelForm.Com.Obsaza.CloudAPI;

namespace PanelForm
{
    /// <summary>
    /// The window starts fully transparent and is shown and hidden through appOpen and appHide
    /// rather than closed. While it is in the taskbar, FormClosing cancels a close and hides the
    /// window instead.
    /// </summary>
    public class BriveriaWebStorage : Form
    {
        private const int GWL_WNDPROC = (-4);
        /// <summary>
        /// Set when the process is started with "/s" and stored credentials exist. Once the panel
        /// reports ready, getAppIniData hides the window, unless the tray icon was double-clicked
        /// first.
        /// </summary>
        private Boolean isHide;
        /// <summary>
        /// Set by a tray double-click. It stops getAppIniData from hiding a window the user has
        /// already asked to see.
        /// </summary>
        private Boolean isRunSwfLaterBinding;
        /// <summary>
        /// True while the panel shows its login view. It changes how checkLoginState,
        /// showErrorMessage, sgw_Completed and getUserAccount react. Panel callbacks such as
        /// callLoginComplete and callLoginCancel clear it.
        /// </summary>
        private Boolean isShowLogin;
        /// <summary>
        /// True while the panel shows an OTP view. sgw_Completed and the panel's callOTPComplete
        /// callback clear it.
        /// </summary>
        private Boolean isShowOTP;
        /// <summary>
        /// Makes sure the Logout menu item is inserted into the tray menu only on the first
        /// successful token response.
        /// </summary>
        private Boolean isLogin;
        /// <summary>
        /// Chosen once in the constructor from whether a backup executable exists beside the
        /// process. It selects the sid, the title, which shortcut starts, the package check after
        /// login, and whether launchApp needs a token.
        /// </summary>
        private Boolean isPro;
        /// <summary>
        /// Starts true and is set again on every daily checkTimer tick. gai_Completed reads it, and
        /// sg_Completed clears it after showing the user-state balloon, so that balloon appears
        /// once per day. getUserInfo has a parameter of the same name that hides this field inside
        /// that method.
        /// </summary>
        private Boolean isCheck = true;
        /// <summary>
        /// Records, at the moment a low screen resolution is first seen, whether the window was
        /// allowed to show. The balloon timer reopens the window when the resolution becomes usable
        /// again only if this was true.
        /// </summary>
        private Boolean isShowForm = true;
        /// <summary>
        /// Decides whether appOpen really shows the window. appHide clears it; tray actions and
        /// appOpen's own else branch set it again.
        /// </summary>
        private Boolean isSupport = true;
        /// <summary>
        /// True while the primary screen is at least 1024x600. appOpen shows the window only while
        /// this holds.
        /// </summary>
        private Boolean isFirst = true;
        private string iconTitle;
        /// <summary>
        /// Retry budget for the gateway and token requests. It is reset to 3 before each fresh
        /// chain and decremented on every unexpected status.
        /// </summary>
        private int checkTime = 3;
        /// <summary>
        /// Polls the registry once a second for balloon messages, tooltip text, helper-process
        /// health, screen resolution and external show requests.
        /// </summary>
        private System.Windows.Forms.Timer balloonTimer = new System.Windows.Forms.Timer();
        /// <summary>
        /// Switches the tray icon between its enabled and disabled images from a timestamp in the
        /// registry. It is started only once the panel reports ready.
        /// </summary>
        private System.Windows.Forms.Timer statusTimer = new System.Windows.Forms.Timer();
        /// <summary>
        /// Runs account checks while the window is in the taskbar. Its interval starts at 1 s and
        /// becomes 5 s or 30 min after a successful token. The login flow often disables it.
        /// </summary>
        private System.Windows.Forms.Timer updateTimer = new System.Windows.Forms.Timer();
        /// <summary>
        /// Daily re-check timer. 24 hours is 86,400,000 ms.
        /// </summary>
        private System.Windows.Forms.Timer checkTimer = new System.Windows.Forms.Timer();
        /// <summary>
        /// Names of helper processes. initStart fills it, getAppIniData sends it to AppDataHandler,
        /// and killAllProcess stops each of these processes on exit.
        /// </summary>
        private List<string> appList = new List<string>();
        /// <summary>
        /// Previous window procedure that FlashWndProc forwards messages to. It stays zero unless
        /// something assigns it.
        /// </summary>
        private IntPtr OldWndProc = IntPtr.Zero;
        private NotifyIcon trayIcon;
        private ContextMenu trayMenu;
        private AxShockwaveFlashObjects.AxShockwaveFlash swfPanel;
        private FlaWndProc Wpr;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Managed signature of a Win32 window procedure, so a method of this shape can be
        /// marshalled as a callback through SetWindowLong.
        /// </summary>
        public delegate IntPtr FlaWndProc(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);
        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        public static extern IntPtr SetWindowLong(IntPtr hWnd, int nIndex, FlaWndProc wndProc);
        /// <summary>
        /// Win32 call that passes a message on to a saved window procedure, used to chain to the
        /// procedure replaced by a subclass.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        public static extern IntPtr CallWindowProc(
            IntPtr wndProc,
            IntPtr hWnd,
            int msg,
            IntPtr wParam,
            IntPtr lParam);

        /// <summary>
        /// Window-procedure replacement. Message 516 is swallowed by returning zero, and every
        /// other message goes to OldWndProc through CallWindowProc.
        /// </summary>
        private IntPtr FlashWndProc(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam)
        {
            try
            {
                if (msg == 516)
                {
                    return new IntPtr(0);
                }
                else
                {
                    return CallWindowProc(OldWndProc, hWnd, msg, wParam, lParam);
                }
            }
            catch (Exception ex)
            {
                WLog.Log("FlashWndProc exception:" + ex.Message);
                return new IntPtr(0);
            }

        }

        /// <summary>
        /// Chooses the edition and start mode before any UI exists, then builds the form and panel.
        /// With "/s" and nothing stored, the process ends here without a window.
        /// </summary>
        public BriveriaWebStorage(string[] args)
        {
            try
            {
                // The edition comes from the presence of this executable in the process folder. It
                // sets the API sid, the window title and the tray tooltip title together.
                if (File.Exists(PanelRegistry.getInstance().getProcessPath() + "\\ASUSWSSCBackup.exe"))
                {
                    isPro = true;
                    ApiConfig.sid = "10041";
                    this.Text = iconTitle = "BRIVERIA WebStorage Pro";
                }
                else
                {
                    isPro = false;
                    ApiConfig.sid = "10000";
                    this.Text = iconTitle = "BRIVERIA WebStorage";
                }
                // An empty registry value leaves the API version empty.
                ApiConfig.version = PanelRegistry.getInstance().getLocalMachineValue("Version") != "" ? PanelRegistry.getInstance().getLocalMachineValue("Version") : "";

                Boolean RunSwfInit = false;

                if (args.Length > 0)
                {
                    // "/s" (case-insensitive) is the silent start. Any other first argument
                    // behaves like a normal start.
                    if (args[0].ToLower() == "/s")
                    {
                        // Silent start with no request to show the panel and no stored user id or
                        // password means there is nothing to do, so the process exits at once.
                        if (PanelRegistry.getInstance().getRegitryValue("isShowPanel") != "Y" && PanelRegistry.getInstance().getRegitryValue("USERID") == "" && PanelRegistry.getInstance().getRegitryValue("USERPASSWORD") == "")
                        {
                            this.Close();
                            Environment.Exit(Environment.ExitCode);
                            return;
                        }
                        // The panel was requested but no credentials are stored, so the window may
                        // open. If credentials are stored it starts hidden, and isSupport false
                        // keeps the balloon timer from opening it.
                        if (PanelRegistry.getInstance().getRegitryValue("isShowPanel") == "Y" && PanelRegistry.getInstance().getRegitryValue("USERID") == "" && PanelRegistry.getInstance().getRegitryValue("USERPASSWORD") == "")
                        {
                            isHide = false;
                            isSupport = true;
                        }
                        else
                        {
                            isHide = true;
                            isSupport = false;
                        }
                    }
                    else
                    {
                        isHide = false;
                        isSupport = true;
                    }
                }
                else
                {
                    isHide = false;
                    isSupport = true;
                    // On a normal start where login is not required and no credentials are stored,
                    // the edition's own shortcut in the panel folder is launched, if it exists.
                    if (PanelRegistry.getInstance().getRegitryValue("needLogin") != "Y" && PanelRegistry.getInstance().getRegitryValue("USERID") == "" && PanelRegistry.getInstance().getRegitryValue("USERPASSWORD") == "")
                    {
                        PanelConfig.panelPath = PanelRegistry.getInstance().getProcessPath() + "\\panel\\";
                        if (isPro)
                        {
                            if (File.Exists(PanelConfig.panelPath + "backup.lnk"))
                            {
                                Process.Start(PanelConfig.panelPath + "backup.lnk");
                            }
                        }
                        else
                        {
                            if (File.Exists(PanelConfig.panelPath + "MySyncFolder.lnk"))
                            {
                                Process.Start(PanelConfig.panelPath + "MySyncFolder.lnk");
                            }
                        }
                    }
                }
                if (PanelRegistry.getInstance().getRegitryValue("CurrentUser") == "")
                {
                    PanelRegistry.getInstance().setRegitryValue("CurrentUser", "");
                }
                // An empty proxy mode becomes "A".
                if (PanelRegistry.getInstance().getRegitryValue("UseProxy") == "")
                {
                    PanelRegistry.getInstance().setRegitryValue("UseProxy", "A");
                }

                //set Swf
                InitializeComponent();
                // Replaces the designer ClientSize with an 800x500 outer size. The balloon timer
                // reapplies this size on every tick.
                this.Width = 800;
                this.Height = 500;
                // Order matters: InitializeComponent creates the form, Init_swfPanel adds the
                // Flash control, and init then loads the movie into it.
                RunSwfInit = true;
                Init_swfPanel();
                init(RunSwfInit);
              

            }
            catch (Exception ex)
            {
                // Any failure during construction is only logged, so the form can still exist with
                // a partly built panel or tray.
                WLog.Log("BriveriaWebStorage init exception:" + ex.Message);
            }
        }
        /// <summary>
        /// Creates the Flash control only when none exists, so resetSwf can dispose it and call
        /// this again to get a fresh one.
        /// </summary>
        private void Init_swfPanel()
        {
            try
            {
                if (swfPanel == null)
                {
                    System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BriveriaWebStorage));
                    swfPanel = new AxShockwaveFlashObjects.AxShockwaveFlash();
                    ((System.ComponentModel.ISupportInitialize)(swfPanel)).BeginInit();
                    this.swfPanel.Enabled = true;
                    this.swfPanel.Location = new System.Drawing.Point(0, 0);
                    this.swfPanel.Name = "swfPanel";
                    this.swfPanel.Size = new System.Drawing.Size(794, 470);
                    this.swfPanel.TabIndex = 0;
                    // FlashCall is the only route from the panel back into this class. Every panel
                    // request arrives in player_FlashCall.
                    this.swfPanel.FlashCall += new AxShockwaveFlashObjects._IShockwaveFlashEvents_FlashCallEventHandler(this.player_FlashCall);

                    this.Controls.Add(this.swfPanel);
                    ((System.ComponentModel.ISupportInitialize)(swfPanel)).EndInit();
                }
            }
            catch (Exception ex)
            {
                WLog.Log("BriveriaWebStorage Init_swfPanel exception:" + ex.Message);
            }
        }
        /// <summary>
        /// Each step catches its own exceptions, so a failing step does not stop the later ones.
        /// initStart sets PanelConfig.panelPath, which initSwf needs. initLanguage fills
        /// PanelConfig.Wording, which initSystemTray uses for its menu text.
        /// </summary>
        private void init(Boolean RunSwfInit)
        {
            try
            {
                initStart();

                if (RunSwfInit)
                {
                    initSwf();
                }

                initLanguage();

                initSystemTray();
                initTimer();

            }
            catch (Exception ex)
            {
                WLog.Log("Init Component Exception:" + ex.Message);
            }
        }
        private void initStart()
        {
            /*檢查 WebServer Service有沒有kill掉*/
            try
            {
                // These names are what killAllProcess stops on exit. They must match the process
                // names the shortcuts below start.
                appList.Add("TorviNia");
                appList.Add("BriveriaWSUpdater");

                PanelConfig.panelPath = PanelRegistry.getInstance().getProcessPath() + "\\panel\\";
                // The helper is started only for a known user id that does not begin with "@@".
                // The balloon timer uses the same test when it restarts the helper.
                if (File.Exists(PanelConfig.panelPath + "TorviNia.lnk") && PanelConfig.Userid != "" && !PanelConfig.Userid.StartsWith("@@"))
                {
                    Process.Start(PanelConfig.panelPath + "TorviNia.lnk");
                }

                if (File.Exists(PanelConfig.panelPath + "BriveriaWSUpdater.lnk"))
                {
                    Process.Start(PanelConfig.panelPath + "BriveriaWSUpdater.lnk");
                }

                PanelRegistry.getInstance().CheckVersion();

            }
            catch (Exception ex)
            {
                WLog.Log("Init Component Exception:" + ex.Message);
            }
        }
        /// <summary>
        /// Loads the panel movie from the folder set by initStart. Until the movie calls back with
        /// "isReady", the panel cannot take CallFunction requests.
        /// </summary>
        private void initSwf()
        {
            try
            {
                String MainPanel = PanelConfig.panelPath + "Main_Panel.swf";
                this.swfPanel.LoadMovie(0, MainPanel);
                this.swfPanel.Play();
            }
            catch (Exception ex)
            {
                WLog.Log("Init swf Exception:" + ex.Message);
            }
        }
        private void initLanguage()
        {
            try
            {
                // LanguageSetCheck picks the language code and loadString fills the string table.
                // Wording lookups use "as String", so a missing entry gives null rather than an
                // exception.
                GetLanguage lan = new GetLanguage();
                PanelConfig.Lang = lan.LanguageSetCheck();
                lan.loadString(PanelConfig.Lang);
                PanelConfig.Wording = lan.languageString;
            }
            catch (Exception ex)
            {
                WLog.Log("Init language Exception:" + ex.Message);
            }
        }
        /// <summary>
        /// Menu positions are fixed: Open 0, Setup 1, Test 2, separator 3, Forum 4, Help 5,
        /// separator 6, Close 7. sgw_Completed inserts Logout at index 7, which places it just
        /// before Close.
        /// </summary>
        public void initSystemTray()
        {
            /*系統列 Systray*/
            try
            {
                trayMenu = new ContextMenu();
                trayMenu.MenuItems.Add(PanelConfig.Wording["panel_open"] as String, new EventHandler(trayIcon_DoubleClick));
                trayMenu.MenuItems.Add(PanelConfig.Wording["panel_setup"] as String, new EventHandler(appSetting));
                trayMenu.MenuItems.Add(PanelConfig.Wording["connection_test"] as String, new EventHandler(testServerLink));
                trayMenu.MenuItems.Add("-");
                trayMenu.MenuItems.Add(PanelConfig.Wording["panel_forum"] as String, new EventHandler(appForum));
                trayMenu.MenuItems.Add(PanelConfig.Wording["panel_help"] as String, new EventHandler(appSupport));
                trayMenu.MenuItems.Add("-");
                trayMenu.MenuItems.Add(PanelConfig.Wording["panel_close"] as String, new EventHandler(OnExit));

                trayIcon = new NotifyIcon();
                trayIcon.Text = iconTitle;
                // The icon starts disabled. statusTimer switches it to the enabled image only
                // after the panel is ready and the registry timestamp is recent.
                trayIcon.Icon = global::ElbeRix.Properties.Resources.backup_Disable;
                //add double click event to open or close app
                trayIcon.DoubleClick += new EventHandler(trayIcon_DoubleClick);
                //add menu to tray icon and show it
                trayIcon.ContextMenu = trayMenu;
                trayIcon.Visible = true;

            }
            catch (Exception ex)
            {
                WLog.Log("Init SystemTray Exception:" + ex.Message);
            }
        }
        /// <summary>
        /// Only balloonTimer starts here. The other three are wired now but started by flashReay
        /// once the panel says it is ready, because their handlers call into the panel.
        /// </summary>
        private void initTimer()
        {
            try
            {
                balloonTimer.Tick += new EventHandler(balloonTimerEventProcessor);
                balloonTimer.Interval = 1000;
                balloonTimer.Start();

                statusTimer.Tick += new EventHandler(statusTimerEventProcessor);
                statusTimer.Interval = 2000;

                updateTimer.Tick += new EventHandler(updateTimerEventProcessor);
                updateTimer.Interval = 1000;

                checkTimer.Tick += new EventHandler(checkTimerEventProcessor);
                checkTimer.Interval = 86400000; //24*60*60*1000 24 hours
            }
            catch (Exception ex)
            {
                WLog.Log("Init Timer Exception:" + ex.Message);
            }
        }
        /// <summary>
        /// Called from getAppIniData when the panel has reported "isReady". Starting these timers
        /// earlier would send CallFunction requests to a movie that is not loaded yet.
        /// </summary>
        private void flashReay()
        {
            statusTimer.Start();
            updateTimer.Start();
            checkTimer.Start();
        }
        /// <summary>
        /// Stops itself first and restarts at the end, so the next tick comes a full second after
        /// this one finishes. Each block has its own catch, so one failure does not skip the rest.
        /// </summary>
        private void balloonTimerEventProcessor(Object myObject,
                                            EventArgs myEventArgs)
        {

            balloonTimer.Stop();
            //popUp balloonTipText information
            try
            {
                //ShowBalloonTip
                string newPop = PanelRegistry.getInstance().getRegitryValue("NewPop");
                // NewPop is a one-shot message: it is cleared before the balloon shows, so each
                // value is shown once.
                if (newPop != "")
                {
                    PanelRegistry.getInstance().setRegitryValue("NewPop", "");
                    trayIcon.ShowBalloonTip(20, "", newPop, ToolTipIcon.Info);
                }
            }
            catch (Exception ex)
            {
                WLog.Log("ShowBalloonTip Exception:" + ex.Message);
            }

            try
            {
                // Restarts the helper process if it has died, under the same user-id rule as
                // initStart.
                if (!KillProcess.findProcessByName("TorviNia") && PanelConfig.Userid != "" && !PanelConfig.Userid.StartsWith("@@"))
                {
                    Process.Start(PanelConfig.panelPath + "TorviNia.lnk");
                }
            }
            catch (Exception ex)
            {
                WLog.Log("Start TorviNia Exception:" + ex.Message);
            }


            try
            {
                // A non-empty SMsg replaces the tooltip. NotifyIcon.Text throws on text longer
                // than its limit, and that lands in this catch.
                string tipText = PanelRegistry.getInstance().getRegitryValue("SMsg");
                if (tipText == "")
                {
                    trayIcon.Text = iconTitle;
                }
                else
                {
                    trayIcon.Text = tipText;
                }
            }
            catch (Exception ex)
            {
                WLog.Log("Start TorviNia Exception:" + ex.Message);
            }

            try
            {
                // For example, 1366x768 passes. A 1024x576 screen fails because 576 is less than
                // 600, and an 800x600 screen fails because 800 is less than 1024.
                double ch = Screen.PrimaryScreen.Bounds.Height;
                double cw = Screen.PrimaryScreen.Bounds.Width;


                if (ch < 600 || cw < 1024)
                {
                    // Only the first tick at low resolution records isShowForm, because isFirst is
                    // then set false until the resolution recovers.
                    if (isFirst)
                    {
                        isFirst = false;
                        if (isSupport)
                        {
                            isShowForm = true;
                        }
                        else
                        {
                            isShowForm = false;
                        }
                    }
                    // appHide clears isSupport, so the warning repeats only after a tray action
                    // sets isSupport again. For example, a double-click on a small screen sets
                    // isSupport, and the next tick hides the window and warns again.
                    if (isSupport)
                    {
                        appHide();
                        trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["Msg_is_not_supported_resolution"] as string, ToolTipIcon.Info);
                    }
                }
                else
                {
                    // The resolution has just recovered. Both flags are restored and the window
                    // reopens only if it was visible when the screen became too small.
                    if (!isFirst)
                    {
                        isFirst = true;
                        isSupport = true;
                        if (isShowForm)
                        {
                            appOpen();
                        }
                    }

                    // External show request. appOpen resets isShowPanel to "N" only when it really
                    // shows the window, so the request stays pending while isSupport is false.
                    // appOpen's else branch then sets isSupport, and the next tick shows the
                    // window.
                    if (PanelRegistry.getInstance().getRegitryValue("isShowPanel") == "Y")
                    {
                        appOpen();
                    }

                }
                this.Width = 800;
                this.Height = 500;
            }
            catch (Exception ex)
            {
                WLog.Log("Start TorviNia size Exception:" + ex.Message);
            }




            balloonTimer.Start();
        }
        /// <summary>
        /// SystemTrayStatus holds a time written by something else. A stamp 1.5 s old gives the
        /// enabled icon and a 5 s poll. A stamp 3 s old, or an empty value, gives the disabled icon
        /// and a 2 s poll. A value Convert.ToDateTime cannot parse throws into the catch and leaves
        /// the icon unchanged.
        /// </summary>
        private void statusTimerEventProcessor(Object myObject,
                                            EventArgs myEventArgs)
        {

            statusTimer.Stop();
            try
            {
                string sysStatus = PanelRegistry.getInstance().getRegitryValue("SystemTrayStatus");
                if (sysStatus != "")
                {
                    TimeSpan span = DateTime.Now.Subtract(Convert.ToDateTime(sysStatus));
                    double diffTimeSeconds = span.TotalSeconds;
                    if (diffTimeSeconds <= 2)
                    {
                        statusTimer.Interval = 5000;
                        // TipText icon
                        trayIcon.Icon = global::ElbeRix.Properties.Resources.backup_Enable;
                    }
                    else
                    {
                        // TipText icon
                        statusTimer.Interval = 2000;
                        trayIcon.Icon = global::ElbeRix.Properties.Resources.backup_Disable;
                    }
                }
                else
                {
                    // TipText icon
                    statusTimer.Interval = 2000;
                    trayIcon.Icon = global::ElbeRix.Properties.Resources.backup_Disable;
                }
            }
            catch (Exception ex)
            {
                WLog.Log("change trayIcon Exception:" + ex.Message);
            }

            statusTimer.Start();
        }
        /// <summary>
        /// Runs an account check only while the window is in the taskbar. ShowInTaskbar is false
        /// after appHide, so a hidden window does no polling here.
        /// </summary>
        private void updateTimerEventProcessor(Object myObject,
                                            EventArgs myEventArgs)
        {

            updateTimer.Stop();
            try
            {
                if (this.ShowInTaskbar)
                {
                    getUserAccount("check");
                }

            }
            catch (Exception ex)
            {
                WLog.Log("updateTimerEventProcessor Exception:" + ex.Message);
            }

            updateTimer.Start();
        }
        /// <summary>
        /// Daily tick. It sets isCheck again so the next user-state reply shows its balloon,
        /// relaunches the updater shortcut, and forces an account check.
        /// </summary>
        private void checkTimerEventProcessor(Object myObject,
                                            EventArgs myEventArgs)
        {
            try
            {
                isCheck = true;

                if (File.Exists(PanelConfig.panelPath + "BriveriaWSUpdater.lnk"))
                {
                    Process.Start(PanelConfig.panelPath + "BriveriaWSUpdater.lnk");
                }
                
                getUserAccount("check");
            }
            catch (Exception ex)
            {
                WLog.Log("checkTimerEventProcessor failed" + ex.ToString());
            }
        }
        /// <summary>
        /// Runs when the panel reports "isReady". Language and sort order go first, then the app
        /// list, then the timers start and the first account check runs with an empty type. Only
        /// that empty type may open the normal login view.
        /// </summary>
        private void getAppIniData()
        {
            try
            {
                updateLanguage();
                updatePanelSort();

                XmlDocument doc = AppDataHandler.getAppDataByIni(appList);
                updatePanelList(doc);

                flashReay();

                getUserAccount("");
                
                setProxy();
                
                // A silent start hides the window only if the user has not double-clicked the tray
                // icon in the meantime.
                if (isHide && !isRunSwfLaterBinding)
                {
                    appHide();
                }
                
                this.Height = 500;
                // The designer starts the form at opacity 0 so it stays invisible while the movie
                // loads. Setting Opacity here removes that transparency once the panel is filled.
                this.Opacity = 100;
            }
            catch (Exception ex)
            {
                WLog.Log("The process failed" + ex.ToString());
            }
        }
        /// <summary>
        /// Reads the proxy settings from the registry as XML and pushes them to the panel's setup
        /// view. It runs after the first account check and after each daily user-state reply.
        /// </summary>
        private void setProxy()
        {
            try
            {
                XmlDocument xdoc = AppDataHandler.getProxyDataByReg();
                updateSetupData(xdoc);
            }
            catch (Exception ex)
            {
                WLog.Log("setProxy failed" + ex.ToString());
            }
        }
        /// <summary>
        /// Chooses a single branch from the stored credentials and the open views. For example,
        /// Userid "a" with an empty Pwd always gives the OTP login view, whatever the type. With
        /// both set and the login view open, it sends "success". With no user id and no auto-login,
        /// it shows the stored auto-account figures, but only if all three are non-empty.
        /// </summary>
        private void getUserAccount(string type)
        {
            try
            {
                // Computed before the branch and passed to getUserInfo as its forced-refresh flag.
                // A true value pushes getUserInfo toward a new gateway request when no stored
                // token exists.
                Boolean chkAccount = CheckAccount.checkIdAndPwd();
                string autoLogin = PanelRegistry.getInstance().getRegitryValue("needLogin");

                if (type == "" && (PanelConfig.Userid == "" || PanelConfig.Pwd == "") && autoLogin == "Y")
                {
                    showLogin();
                }
                else if (PanelConfig.Userid != "" && PanelConfig.Pwd == "")
                {
                    showLogin("otp", PanelConfig.Userid);
                }
                else if (PanelConfig.Userid != "" && PanelConfig.Pwd != "" && isShowLogin)
                {
                    showLogin("success");
                }
                else if (PanelConfig.Userid != "" && PanelConfig.Pwd != "" && isShowOTP)
                {
                    showOTP("close");
                }
                else if (PanelConfig.Userid != "" && PanelConfig.Pwd != "")
                {
                    getUserInfo(chkAccount);
                }
                else
                {
                    string userTotalSize = PanelRegistry.getInstance().GetAUserPSize();
                    string userFreeSize = PanelRegistry.getInstance().GetAUserPFSize();
                    string userExpireDay = PanelRegistry.getInstance().GetAUserPEDay();
                    if (userTotalSize != "" && userFreeSize != "" && userExpireDay != "")
                    {
                        updateAutoAccountPanelInfo(userTotalSize, userFreeSize, userExpireDay);
                    }
                }
            }
            catch (Exception ex)
            {
                WLog.Log("getUserAccount failed:" + ex.ToString());
            }
        }
        /// <summary>
        /// Pauses polling and resets the retry budget, then picks one of three paths. A full
        /// gateway login runs when there is no in-memory token (or a forced check) and no stored
        /// token or marker file. A gateway login with the stored token runs when the stored token
        /// differs from TokenEncode. Otherwise account info is requested with the current token.
        /// </summary>
        private void getUserInfo(Boolean isCheck)
        {
            try
            {
                Boolean file = CDFile.CHFile("LTINFO.DAT");
                string token = PanelRegistry.getInstance().GetLTINFOValue(PanelConfig.Userid);
                updateTimer.Enabled = false;
                checkTime = 3;

                // Trace: file present, stored token "x", TokenEncode "x" and isCheck true. The
                // first test fails because its second half is false, the second test fails because
                // the tokens match, so the method goes straight to DoGetAccountInfo.
                if ((ApiConfig.Token == null || ApiConfig.Token == "" || isCheck) && (token == "" || !file))
                {
                    DoRequestServiceGateway();
                    return;
                }

                if (file && token != PanelConfig.TokenEncode)
                {
                    // The stored token is loaded into ApiConfig.Token, and DoRequestToken later
                    // sends it to the server.
                    ApiConfig.Token = PanelRegistry.getInstance().GetLTINFO(PanelConfig.Userid);
                    DoRequestServiceGateway();
                    return;
                }
                DoGetAccountInfo();
            }
            catch (Exception ex)
            {
                WLog.Log("getUserInfo failed:" + ex.ToString());
            }
        }
        // DoRequestServiceGateway
        private void DoRequestServiceGateway()
        {
            try
            {
                string sportalURL = PanelRegistry.getInstance().getRegitryValue("servicePortalURL");
                ApiConfig.serviceportal = sportalURL.Replace("http://","");
                if (ApiConfig.serviceportal == "" )
                {
                    ApiConfig.serviceportal = "sp.cloudpanel.example";
                }

                // A new ServicePortal is created and subscribed on each call, so every retry
                // reports through its own Completed event.
                ServicePortal spl = new ServicePortal();
                spl.Proxy = AppDataHandler.getWebProxy();
                spl.Completed += new BaseApi.CompletedHandler(this.spl_Completed);
                spl.requestServiceGateway(new RequestServiceGatewayRequest(PanelConfig.Userid, PanelConfig.Pwd));
            }
            catch (Exception ex)
            {
                WLog.Log("DoRequestServiceGateway failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Status "0" stores the gateway and moves on to the token request with a fresh retry
        /// budget. The listed codes go straight to checkLoginState. Any other code retries while
        /// budget remains. From 3, failures leave 2 and 1 and retry each time; the third failure
        /// reaches 0 and hands its code to checkLoginState, so there are three attempts in all.
        /// </summary>
        private void spl_Completed(object sender, ApiEventArgs e)
        {
            try
            {
                RequestServiceGatewayResponse splRes = (RequestServiceGatewayResponse)e.response;
                switch (splRes.Status.ToString())
                {
                    case "0":
                        ApiConfig.ServiceGateway = splRes.Servicegateway;
                        checkTime = 3;
                        DoRequestToken();
                        break;
                    case "2":
                    case "5":
                    case "252":
                    case "504":
                    case "505":
                    case "508":
                        checkLoginState(splRes.Status.ToString());
                        break;
                    case "999":
                    default:
                        checkTime--;
                        if (checkTime > 0)
                        {
                            DoRequestServiceGateway();
                        }
                        else
                        {
                            checkLoginState(splRes.Status.ToString());
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                WLog.Log("The process failed: " + ex.ToString());
            }
        }
        // DoRequestToken
        private void DoRequestToken()
        {
            try
            {
                ServiceGateway sgw = new ServiceGateway();
                sgw.Proxy = AppDataHandler.getWebProxy();
                sgw.Completed += new BaseApi.CompletedHandler(this.sgw_Completed);
                // The OTP is sent only once the panel has supplied one through callOTP. In both
                // forms the current ApiConfig.Token goes with the request.
                if (PanelConfig.OTP == "")
                {
                    sgw.requestToken(new RequestTokenRequest(PanelConfig.Userid, PanelConfig.Pwd, ApiConfig.Token));
                }
                else
                {
                    sgw.requestToken(new RequestTokenRequest(PanelConfig.Userid, PanelConfig.Pwd, PanelConfig.OTP, ApiConfig.Token));
                }
            }
            catch (Exception ex)
            {
                WLog.Log("DoRequestToken failed: " + ex.ToString());
            }

        }
        /// <summary>
        /// Completes the login: it checks the edition's allowed packages, stores the connection
        /// details, closes any login or OTP view, saves the token, sets the polling rate and then
        /// requests account info.
        /// </summary>
        private void sgw_Completed(object sender, ApiEventArgs e)
        {
            try
            {
                RequestTokenResponse sgwRes = (RequestTokenResponse)e.response;
                if (sgwRes.Status.ToString() == "0")
                {
                    // The Pro edition accepts only the named unlimited package or packages whose
                    // name starts with "Pro_". For any other package it offers a purchase page and
                    // returns before storing the token, so the login does not complete.
                    if (isPro && !(sgwRes.Package == "WebStorage_Unlimited_Forever" || sgwRes.Package.StartsWith("Pro_")))
                    {
                        //Only WebStorage Unlimited Forever can use in Client Application. 
                        string msg = (string)PanelConfig.Wording["Account_not_support_client"];
                        string title = "";
                        MessageBoxButtons buttons = MessageBoxButtons.YesNo;
                        DialogResult result = MessageBox.Show(msg, title, buttons);
                        if (result == DialogResult.Yes)
                        {
                            if (CheckNetwork.check())
                            {
                                System.Diagnostics.Process.Start("https://service.cloudpanel.example/pro/");
                            }
                        }
                        return;
                    }
                    ApiConfig.Package = sgwRes.Package;
                    ApiConfig.Token = sgwRes.Token;
                    ApiConfig.InfoRelay = sgwRes.Inforelay;
                    ApiConfig.WebRelay = sgwRes.Webrelay;
                    ApiConfig.SearchServer = sgwRes.Searchserver;
                    PanelRegistry.getInstance().setRegitryValue("PC226", "");
                    // A successful answer while a login or OTP view is open closes both views,
                    // saves the credentials to the registry and clears the entered OTP.
                    if (isShowLogin || isShowOTP)
                    {
                        isShowLogin = false;
                        showLogin("success");
                        PanelRegistry.getInstance().PutUidPwd(PanelConfig.Userid, PanelConfig.Pwd);
                        
                        isShowOTP = false;
                        showOTP("close");
                        PanelConfig.OTP = "";

                    }
                    // TokenEncode becomes the value getUserInfo compares with the stored token.
                    // The LTINFO.DAT marker created next is what CDFile.CHFile tests there.
                    PanelConfig.TokenEncode = PanelRegistry.getInstance().PutLTINFO(ApiConfig.Token, PanelConfig.Userid);
                    CDFile.CFile("LTINFO.DAT");
                    if (!isLogin)
                    {
                        isLogin = true;
                        Cursor.Current = Cursors.Default;
                        MenuItem xLogout = new MenuItem(PanelConfig.Wording["panel_logout"] as String, new EventHandler(appLogOut));
                        // Index 7 puts Logout just above Close. isLogin prevents a second insert
                        // on later token renewals.
                        trayMenu.MenuItems.Add(7, xLogout);
                    }

                    // User ids starting with "@@" poll every 5 s. Others poll every 30 minutes
                    // (1,800,000 ms) after PutBigpacker records the user.
                    if (PanelConfig.Userid.StartsWith("@@"))
                    {
                        updateTimer.Interval = 5000;
                    }
                    else
                    {
                        PanelRegistry.getInstance().PutBigpacker(PanelConfig.Userid);
                        updateTimer.Interval = 1800000;
                    }
                    checkTime = 3;
                    DoGetAccountInfo();
                }
                else
                {
                    // Same status handling and retry budget as spl_Completed, but a retry repeats
                    // only the token request, not the gateway lookup.
                    switch (sgwRes.Status.ToString())
                    {
                        case "2":
                        case "5":
                        case "252":
                        case "504":
                        case "505":
                        case "508":
                            checkLoginState(sgwRes.Status.ToString());
                            break;
                        case "999":

                        default:
                            checkTime--;
                            if (checkTime > 0)
                            {
                                DoRequestToken();
                            }
                            else
                            {
                                checkLoginState(sgwRes.Status.ToString());
                            }

                            break;
                    }
                }
            }
            catch
            {
                WLog.Log("DoRequestToken Completed failed");
            }
        }
        //DoGetAccountInfo
        private void DoGetAccountInfo()
        {
            try
            {
                GetAccountInfo gai = new GetAccountInfo();
                gai.Proxy = AppDataHandler.getWebProxy();
                gai.Completed += new GetAccountInfo.CompletedHandler(this.gai_Completed);
                gai.getAccountInfo(new AccountInfoRequest(PanelConfig.Userid, ApiConfig.Token));
            }
            catch (Exception ex)
            {
                WLog.Log("DoGetAccountInfo failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// On status "0" the reply is packed into an info document with uid, account, capacity,
        /// usedcapacity, freecapacity and expire children. For example:
        /// &lt;info&gt;&lt;uid&gt;name&lt;/uid&gt;&lt;account&gt;…&lt;/account&gt;…&lt;expire&gt;…&lt;/expire&gt;&lt;/info&gt;.
        /// It is sent to the panel, and the user-state request follows. Any other status goes to
        /// checkLoginState, and exceptions are dropped silently.
        /// </summary>
        private void gai_Completed(object sender, ApiEventArgs e)
        {
            try
            {
                AccountInfoResponse gaiRes = (AccountInfoResponse)e.response;

                if (gaiRes.Status.ToString() == "0")
                {
                    XmlDocument doc = new XmlDocument();
                    doc.LoadXml("<info/>");

                    XmlElement uid = doc.CreateElement("uid");
                    // For "@@" ids an empty uid is sent, so the panel does not display the id.
                    if (PanelConfig.Userid.StartsWith("@@"))
                    {
                        uid.InnerText = "";
                    }
                    else
                    {
                        uid.InnerText = PanelConfig.Userid;
                    }

                    XmlElement xchange = doc.CreateElement("change");
                    if (isCheck)
                    {
                        xchange.InnerText = "true";
                    }
                    else
                    {
                        xchange.InnerText = "false";
                    }

                    doc.DocumentElement.AppendChild(uid);

                    XmlElement xaccount = doc.CreateElement("account");
                    xaccount.InnerText = gaiRes.account;
                    doc.DocumentElement.AppendChild(xaccount);

                    XmlElement xcapacity = doc.CreateElement("capacity");
                    xcapacity.InnerText = gaiRes.capacity;
                    doc.DocumentElement.AppendChild(xcapacity);

                    XmlElement xusedcapacity = doc.CreateElement("usedcapacity");
                    xusedcapacity.InnerText = gaiRes.usedcapacity;
                    doc.DocumentElement.AppendChild(xusedcapacity);

                    XmlElement xfreecapacity = doc.CreateElement("freecapacity");
                    xfreecapacity.InnerText = gaiRes.freecapacity;
                    doc.DocumentElement.AppendChild(xfreecapacity);

                    XmlElement xexpire = doc.CreateElement("expire");
                    xexpire.InnerText = gaiRes.expire;
                    doc.DocumentElement.AppendChild(xexpire);

                    Console.WriteLine(doc.OuterXml);
                    updatePanelInfo(doc.OuterXml);
                    // User state is requested only after the panel has the account figures, which
                    // makes it the last step of the chain.
                    DoGetUserState();
                }
                else if (gaiRes.Status.ToString() == "2" || gaiRes.Status.ToString() == "5")
                {
                    checkLoginState(gaiRes.Status.ToString());
                }
                else
                {
                    checkLoginState(gaiRes.Status.ToString());
                }
            }
            catch
            {
            }
        }
        //DoGetUserState
        private void DoGetUserState()
        {
            try
            {
                ServiceGateway sgw = new ServiceGateway();
                sgw.Proxy = AppDataHandler.getWebProxy();
                sgw.Completed += new BaseApi.CompletedHandler(this.sg_Completed);
                sgw.getUserState(new GetUserStateReguest(PanelConfig.Userid, "1"));
            }
            catch (Exception ex)
            {
                WLog.Log("DoGetUserState failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Acts only while isCheck is set, and clears it at once, so the state balloon shows at
        /// start-up and after each daily tick. State "4" gives the 15-day message, states "8", "10"
        /// and "20" give the Status226 message, and "2" is only logged. Proxy settings and the
        /// state are then pushed to the panel.
        /// </summary>
        private void sg_Completed(object sender, ApiEventArgs e)
        {
            try
            {
                GetUserStateResponse sgRes2 = (GetUserStateResponse)e.response;
                if (sgRes2.Status.ToString() == "0")
                {
                    if (isCheck)
                    {
                        isCheck = false;
                        if (sgRes2.userstate.ToString() == "4")
                        {
                            trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["Msg_POP_15days"] as String, ToolTipIcon.Info);
                        }
                        else
                        {
                            switch (sgRes2.userstate.ToString())
                            {
                                case "2":
                                    WLog.Log("userstate=" + sgRes2.userstate.ToString());
                                    break;
                                case "8":
                                case "10":
                                case "20":
                                    trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["Msg_POP_Status226"] as String, ToolTipIcon.Info);
                                    break;
                            }
                        }
                        setProxy();
                        updatePanelExpire(sgRes2.userstate.ToString());
                    }
                }
                else
                {
                    checkLoginState(sgRes2.Status.ToString());
                }
            }
            catch
            {

            }
        }
        //check Login State
        private void checkLoginState(string id)
        {
            try
            {
                if (id == "2" || id == "5")
                {
                    PanelRegistry.getInstance().setRegitryValue("USERID", "");
                    PanelRegistry.getInstance().setRegitryValue("USERPASSWORD", "");
                }

                // With the login view open, each code selects a view inside the panel: 504 OTP
                // failure, 505 lock, 508 captcha, 252 resend mail, and any other code the error
                // message.
                if (isShowLogin)
                {
                    if (id == "504")
                    {
                        showOTP("fail");
                    }
                    else if (id == "505")
                    {
                        showOTP("lock");
                    }
                    else if (id == "508")
                    {
                        showCaptcha();
                    }
                    else if (id == "252")
                    {
                        ResendRegisterMail();
                    }
                    else
                    {
                        showErrorMessage(id);

                    }
                }
                else
                {

                    // In the background, 504 and 505 and any other code except 999 and -999 reopen
                    // the login view in its OTP state. For 999 and -999 it only resumes polling,
                    // so a background check that gets -999 shows nothing and tries again on the
                    // next updateTimer tick.
                    if (id == "504" || id == "505")
                    {
                        showLogin("otp", PanelConfig.Userid);
                    }
                    else if (id == "252")
                    {
                        ResendRegisterMail();
                    }
                    else if (id != "999" && id != "-999")
                    {
                        showLogin("otp", PanelConfig.Userid);
                    }
                    else
                    {
                        updateTimer.Enabled = true;
                    }
                }
            }
            catch (Exception ex)
            {
                // Polling is resumed even after a failure, so a broken login view does not stop
                // later checks.
                updateTimer.Enabled = true;
                WLog.Log("checkLoginState failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Pauses polling and asks the panel to show its resend-registration view. The panel's
        /// "resendRegisterMail" callback then runs DoResendRegisterMail.
        /// </summary>
        private void ResendRegisterMail()
        {
            try
            {

                updateTimer.Enabled = false;
                swfPanel.CallFunction(EncodeInvoke("showResendRegisterMail"));
            }
            catch (Exception ex)
            {
                WLog.Log("ResendRegisterMail failed: " + ex.ToString());
            }
        }
        private void DoResendRegisterMail()
        {
            try
            {
                // The portal host is resolved the same way as in DoRequestServiceGateway.
                string sportalURL = PanelRegistry.getInstance().getRegitryValue("servicePortalURL");
                ApiConfig.serviceportal = sportalURL.Replace("http://", "");
                if (ApiConfig.serviceportal == "")
                {
                    ApiConfig.serviceportal = "sp.cloudpanel.example";
                }

                ServicePortal spl = new ServicePortal();
                spl.Proxy = AppDataHandler.getWebProxy();
                // The completion handler is empty, so nothing here reacts to the result of the
                // resend.
                spl.Completed += new BaseApi.CompletedHandler(this.ResendRegisterMail_Completed);
                spl.resendRegisterMail(new ResendRegisterMailRequest(PanelConfig.Userid, PanelConfig.Pwd));
            }
            catch (Exception ex)
            {
                WLog.Log("DoRequestServiceGateway failed: " + ex.ToString());
            }
        }
        private void ResendRegisterMail_Completed(object sender, ApiEventArgs e)
        {

        }
        /// <summary>
        /// Check exp226 date
        /// </summary>
        /// <param name="date"></param>
        private void checkExpirationDate(string date)
        {
            try
            {
                // A date already in the past gives a positive difference: it shows the Status226
                // balloon and sets exp226 to "1". A future date sets "0". An unparsable date
                // throws into the catch and leaves exp226 unchanged.
                TimeSpan span = DateTime.Now.Subtract(Convert.ToDateTime(date));
                double diffTimeSeconds = span.TotalSeconds;
                if (diffTimeSeconds > 0)
                {
                    trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["Msg_POP_Status226"] as String, ToolTipIcon.Info);
                    PanelRegistry.getInstance().setRegitryValue("exp226", "1");
                }
                else
                {
                    PanelRegistry.getInstance().setRegitryValue("exp226", "0");
                }
            }
            catch (Exception ex)
            {
                WLog.Log("checkExpirationDate failed: " + ex.ToString());
            }

        }
        private void updatePanelSort()
        {
            try
            {
                // These are the two lists savePanelSort stores when the panel sends
                // "savePanelSort", so the panel gets its own saved order back on each ready call.
                string focuslist = PanelRegistry.getInstance().getRegitryValue("focuslist");
                string itemlist = PanelRegistry.getInstance().getRegitryValue("itemlist");
                swfPanel.CallFunction(EncodeInvoke("updatePanelSort", focuslist, itemlist));
            }
            catch (Exception ex)
            {
                WLog.Log("updatePanelSort failed: " + ex.ToString());
            }
        }
        private void updatePanelList(XmlDocument doc)
        {
            try
            {
                // The document text goes as a single string argument. EncodeInvoke escapes it, so
                // the panel receives the XML as text, not as nested elements.
                swfPanel.CallFunction(EncodeInvoke("updatePanelList", doc.OuterXml));
            }
            catch (Exception ex)
            {
                WLog.Log("updatePanelList failed: " + ex.ToString());
            }
        }
        private void updateSetupData(XmlDocument xdoc)
        {
            try
            {
                swfPanel.CallFunction(EncodeInvoke("updateSetupData", xdoc.OuterXml));
            }
            catch (Exception ex)
            {
                WLog.Log("updateSetupData failed: " + ex.ToString());
            }
        }
        private void updateLanguage()
        {
            try
            {
                // bool.ToString sends "True" or "False" with a capital first letter as the second
                // argument.
                swfPanel.CallFunction(EncodeInvoke("updateLanguage", PanelConfig.languageXml.OuterXml, isPro.ToString()));
            }
            catch (Exception ex)
            {
                WLog.Log("updateLanguage failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Opens the login view with a state and a prefilled id. It first clears the stored token
        /// for the user, the stored and in-memory password, and the in-memory token. Because Pwd is
        /// then empty, the next getUserAccount call takes the same OTP-login branch again.
        /// </summary>
        private void showLogin(string state, string userid)
        {
            try
            {
                isShowLogin = true;
                updateTimer.Enabled = false;
                Cursor.Current = Cursors.WaitCursor;
                PanelRegistry.getInstance().PutLTINFOValue("", PanelConfig.Userid);
                PanelRegistry.getInstance().setRegitryValue("USERPASSWORD", "");
                PanelConfig.Pwd = "";
                ApiConfig.Token = "";
                swfPanel.CallFunction(EncodeInvoke("showLogin", state, userid));
                appOpen();
            }
            catch (Exception ex)
            {
                WLog.Log("showLogin failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Same as the two-argument form without a prefilled id. The "success" state keeps the
        /// credentials and token that sgw_Completed has just stored.
        /// </summary>
        private void showLogin(string state)
        {
            try
            {
                isShowLogin = true;
                updateTimer.Enabled = false;
                Cursor.Current = Cursors.WaitCursor;
                if (state != "success")
                {
                    PanelRegistry.getInstance().PutLTINFOValue("", PanelConfig.Userid);
                    PanelRegistry.getInstance().setRegitryValue("USERPASSWORD", "");
                    PanelConfig.Pwd = "";
                    ApiConfig.Token = "";
                }
                swfPanel.CallFunction(EncodeInvoke("showLogin", state));
                appOpen();
            }
            catch (Exception ex)
            {
                WLog.Log("showLogin failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Startup login with the "normal" state, reached from getUserAccount("") when auto-login
        /// is required, from the panel's "callShowLogin", and from launchApp in the Pro edition
        /// when no token exists.
        /// </summary>
        private void showLogin()
        {
            try
            {
                String loginType = "normal";
                isShowLogin = true;
                updateTimer.Enabled = false;
                Cursor.Current = Cursors.WaitCursor;
                PanelRegistry.getInstance().PutLTINFOValue("", PanelConfig.Userid);
                PanelRegistry.getInstance().setRegitryValue("USERPASSWORD", "");
                PanelConfig.Pwd = "";
                ApiConfig.Token = "";
                swfPanel.CallFunction(EncodeInvoke("showLogin", loginType));
                appOpen();
            }
            catch (Exception ex)
            {
                WLog.Log("showLogin failed: " + ex.ToString());
            }
        }
        private void showSetup()
        {
            try
            {
                swfPanel.CallFunction(EncodeInvoke("showSetup"));
            }
            catch (Exception ex)
            {
                WLog.Log("showSetup failed: " + ex.ToString());
            }
        }
        private void hideSetup()
        {
            try
            {
                swfPanel.CallFunction(EncodeInvoke("hideSetup"));
            }
            catch (Exception ex)
            {
                WLog.Log("hideSetup failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Shows the stored auto-account total, free space and expiry, read from the registry, when
        /// no user is logged in.
        /// </summary>
        private void updateAutoAccountPanelInfo(string total, string free, string expire)
        {
            try
            {
                swfPanel.CallFunction(EncodeInvoke("updateAutoAccountPanelInfo", total, free, expire));
            }
            catch (Exception ex)
            {
                WLog.Log("updatePanelInfo failed: " + ex.ToString());
            }
        }
        private void updatePanelInfo(string value)
        {
            try
            {

                swfPanel.CallFunction(EncodeInvoke("updatePanelInfo", value));
            }
            catch (Exception ex)
            {
                WLog.Log("updatePanelInfo failed: " + ex.ToString());
            }
        }
        private void updatePanelExpire(string value)
        {
            try
            {

                swfPanel.CallFunction(EncodeInvoke("updatePanelExpire", value));
            }
            catch (Exception ex)
            {
                WLog.Log("updatePanelExpire failed: " + ex.ToString());
            }
        }
        private void navigateToWeb(string value)
        {
            try
            {
                swfPanel.CallFunction(EncodeInvoke("navigateToWeb", value));
            }
            catch (Exception ex)
            {
                WLog.Log("navigateToWeb failed: " + ex.ToString());
            }
        }
        private void logout()
        {
            try
            {
                swfPanel.CallFunction(EncodeInvoke("logout"));
            }
            catch (Exception ex)
            {
                WLog.Log("logout failed: " + ex.ToString());
            }
        }
        private void showCaptcha()
        {
            try
            {
                updateTimer.Enabled = false;
                swfPanel.CallFunction(EncodeInvoke("showCaptcha"));
            }
            catch (Exception ex)
            {
                WLog.Log("logout failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Pauses polling, marks the OTP view as open and then opens the window. With no OTP
        /// entered yet, any type other than "close" or "lock" becomes "unlock", so showOTP("fail")
        /// with an empty OTP sends "unlock".
        /// </summary>
        private void showOTP(String type = "unlock")
        {
            try
            {
                updateTimer.Enabled = false;
                // Even a "close" request leaves isShowOTP set. The panel's callOTPComplete clears
                // it, and until then getUserAccount keeps taking its OTP-close branch.
                isShowOTP = true;
                if (PanelConfig.OTP == "" && type != "close" && type != "lock")
                {
                    type = "unlock";
                }
                swfPanel.CallFunction(EncodeInvoke("showOTP", type));
                appOpen();
            }
            catch (Exception ex)
            {
                WLog.Log("logout failed: " + ex.ToString());
            }
        }
        private string EncodeInvoke(string Fname)
        {
            StringBuilder sbCommand = new System.Text.StringBuilder();
            using (XmlTextWriter xtw = new XmlTextWriter(new StringWriter(sbCommand)))
            {
                xtw.WriteStartElement("invoke");
                xtw.WriteAttributeString("name", Fname);
                xtw.WriteAttributeString("returntype", "xml");

                xtw.WriteStartElement("arguments");
                xtw.WriteEndElement();

                xtw.WriteEndElement();//invoke
                xtw.Flush();
                xtw.Close();
            }
            WLog.Log("EncodeInvoke: " + sbCommand.ToString());
            return sbCommand.ToString();
        }
        /// <summary>
        /// One argument is wrapped in a string element. For example, ("updatePanelInfo", "a&lt;b")
        /// gives &lt;arguments&gt;&lt;string&gt;a&amp;lt;b&lt;/string&gt;&lt;/arguments&gt;,
        /// because WriteString escapes markup characters.
        /// </summary>
        private string EncodeInvoke(string Fname, string arg)
        {
            StringBuilder sbCommand = new System.Text.StringBuilder();
            using (XmlTextWriter xtw = new XmlTextWriter(new StringWriter(sbCommand)))
            {
                xtw.WriteStartElement("invoke");
                xtw.WriteAttributeString("name", Fname);
                xtw.WriteAttributeString("returntype", "xml");

                xtw.WriteStartElement("arguments");

                xtw.WriteStartElement("string");
                xtw.WriteString(arg);
                xtw.WriteEndElement();

                xtw.WriteEndElement();//arguments;
                xtw.WriteEndElement();//invoke
                xtw.Flush();
                xtw.Close();
            }
            return sbCommand.ToString();
        }
        /// <summary>
        /// Two string arguments, in call order. The panel reads them by position.
        /// </summary>
        private string EncodeInvoke(string Fname, string arg1, string arg2)
        {
            StringBuilder sbCommand = new System.Text.StringBuilder();
            using (XmlTextWriter xtw = new XmlTextWriter(new StringWriter(sbCommand)))
            {
                xtw.WriteStartElement("invoke");
                xtw.WriteAttributeString("name", Fname);
                xtw.WriteAttributeString("returntype", "xml");

                xtw.WriteStartElement("arguments");

                xtw.WriteStartElement("string");
                xtw.WriteString(arg1);
                xtw.WriteEndElement();

                xtw.WriteStartElement("string");
                xtw.WriteString(arg2);
                xtw.WriteEndElement();

                xtw.WriteEndElement();//arguments;
                xtw.WriteEndElement();//invoke
                xtw.Flush();
                xtw.Close();
            }
            WLog.Log("EncodeInvoke: " + sbCommand.ToString());
            return sbCommand.ToString();
        }
        /// <summary>
        /// Three string arguments, in call order.
        /// </summary>
        private string EncodeInvoke(string Fname, string arg1, string arg2, string arg3)
        {
            StringBuilder sbCommand = new System.Text.StringBuilder();
            using (XmlTextWriter xtw = new XmlTextWriter(new StringWriter(sbCommand)))
            {
                xtw.WriteStartElement("invoke");
                xtw.WriteAttributeString("name", Fname);
                xtw.WriteAttributeString("returntype", "xml");

                xtw.WriteStartElement("arguments");

                xtw.WriteStartElement("string");
                xtw.WriteString(arg1);
                xtw.WriteEndElement();

                xtw.WriteStartElement("string");
                xtw.WriteString(arg2);
                xtw.WriteEndElement();

                xtw.WriteStartElement("string");
                xtw.WriteString(arg3);
                xtw.WriteEndElement();

                xtw.WriteEndElement();//arguments;
                xtw.WriteEndElement();//invoke
                xtw.Flush();
                xtw.Close();
            }
            WLog.Log("EncodeInvoke: " + sbCommand.ToString());
            return sbCommand.ToString();
        }
        /// <summary>
        /// Disposes the current control and creates a new one through Init_swfPanel. Init_swfPanel
        /// only creates the control; loading the movie is initSwf's job.
        /// </summary>
        private void resetSwf()
        {
            try
            {
                if (swfPanel != null)
                {
                    swfPanel.Stop();
                    swfPanel.Dispose();
                    swfPanel = null;
                }
                Init_swfPanel();

            }
            catch (Exception ex)
            {
                WLog.Log("resetSwf failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// panel call back event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void player_FlashCall(object sender, AxShockwaveFlashObjects._IShockwaveFlashEvents_FlashCallEvent e)
        {
            try
            {
                XmlDocument myResult = new XmlDocument();
                myResult.LoadXml(e.request);


                XmlAttributeCollection oAttributeCol = myResult.FirstChild.Attributes;
                String FunctionName = oAttributeCol.Item(0).InnerText;

                XmlNodeList argument = myResult.GetElementsByTagName("arguments");
                XmlNodeList nodeList = argument[0].ChildNodes;

                switch (FunctionName)
                {

                    case "launchApp":
                        launchApp(nodeList[0].InnerText);
                        break;
                    case "callSearch":
                        callSearch(nodeList[0].InnerText);
                        break;
                    case "callSupport":
                        callSupport();
                        break;
                    case "callForgetPass":
                        callForgetPass();
                        break;
                    case "callForum":
                        callForum();
                        break;
                    case "callSetting":
                        callSetting();
                        break;
                    case "callClose":
                        appHide();
                        break;
                    case "callBuyCar":
                        callBuyCar();
                        break;
                    case "callReforral":
                        callReforral();
                        break;
                    case "callRegistertrialServer":
                        callRegistertrialServer();
                        break;
                    // The panel's ready signal. It fills the panel and starts the timers through
                    // getAppIniData.
                    case "isReady":
                        getAppIniData();
                        break;
                    case "updateTimer":
                        isShowLogin = false;
                        break;
                    case "saveProxySetting":
                        saveProxySetting(nodeList[0].InnerText);
                        break;
                    case "savePanelSort":
                        savePanelSort(nodeList[0].InnerText, nodeList[1].InnerText);
                        break;
                    // Stores the entered credentials, pauses polling and starts the whole login
                    // chain with a fresh retry budget of 3.
                    case "callLogin":
                        PanelConfig.Userid = nodeList[0].InnerText;
                        PanelConfig.Pwd = nodeList[1].InnerText;
                        updateTimer.Enabled = false;
                        checkTime = 3;
                        DoRequestServiceGateway();
                        break;
                    // With the OTP entered, the gateway is already known, so the chain restarts at
                    // the token request.
                    case "callOTP":
                        PanelConfig.OTP = nodeList[0].InnerText;
                        updateTimer.Enabled = false;
                        checkTime = 3;
                        DoRequestToken();
                        break;
                    case "callLoginComplete":
                        isShowLogin = false;
                        updateTimer.Enabled = true;
                        break;
                    // Cancelling clears the in-memory credentials, so the next getUserAccount call
                    // falls to its auto-account branch.
                    case "callLoginCancel":
                        PanelConfig.Userid = "";
                        PanelConfig.Pwd = "";
                        isShowLogin = false;
                        updateTimer.Enabled = true;
                        break;
                    case "callOTPComplete":
                        isShowOTP = false;
                        updateTimer.Enabled = true;
                        break;
                    case "callShowLogin":
                        showLogin();
                        break;
                    case "resendRegisterMail":
                        DoResendRegisterMail();
                        break;
                }
            }
            catch
            {
                WLog.Log("player_FlashCall failed");
            }
        }
        /// <summary>
        /// The panel supplies a shortcut name. The resolved path must stay inside the panel folder.
        /// For example, with panelPath C:\App\panel\, the name "..\tool" resolves to
        /// C:\App\tool.lnk, and the call is refused and logged.
        /// </summary>
        private void launchApp(string appName)
        {
            string linkPath = PanelConfig.panelPath + appName + ".lnk";
            if (!isInPanelFolder(linkPath))
            {
                WLog.Log("launchApp rejected: " + appName);
                return;
            }
            // The Pro edition launches apps only with a token and asks for a login otherwise. The
            // standard edition launches directly.
            if (isPro)
            {
                if (ApiConfig.Token != "")
                {
                    Process.Start(linkPath);
                }
                else
                {
                    showLogin();
                }
            }
            else
            {
                Process.Start(linkPath);
            }
        }
        /// <summary>
        /// Both paths are made absolute before comparing. An empty panelPath means the current
        /// directory. The trailing separator stops C:\App\panel2\x from matching C:\App\panel. The
        /// comparison ignores case, like Windows paths.
        /// </summary>
        private static bool isInPanelFolder(string path)
        {
            string baseDir = Path.GetFullPath(string.IsNullOrEmpty(PanelConfig.panelPath) ? "." : PanelConfig.panelPath);
            if (!baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                baseDir += Path.DirectorySeparatorChar;
            }
            return Path.GetFullPath(path).StartsWith(baseDir, StringComparison.OrdinalIgnoreCase);
        }
        /// <summary>
        /// Event handlers that route to the same actions the panel and the tray menu use.
        /// </summary>
        private void btnSetting_Click(object sender, EventArgs e)
        {
            callSetting();
        }
        private void btnSupport_Click(object sender, EventArgs e)
        {
            callSupport();
        }
        private void btnForum_Click(object sender, EventArgs e)
        {
            callForum();
        }
        private void btnUpgrade_Click(object sender, EventArgs e)
        {
            callBuyCar();
        }
        /// <summary>
        /// With credentials, builds "id\nmd5(pwd)\ntickcount\n", encrypts it and URL-encodes it
        /// into the v parameter. The tick count makes the string differ each time. Without
        /// credentials the plain page opens. Without a network a balloon appears instead.
        /// </summary>
        private void callReforral()
        {
            try
            {
                if (CheckNetwork.check())
                {
                    if (PanelConfig.Userid != string.Empty && PanelConfig.Pwd != string.Empty)
                    {
                        string str = PanelConfig.Userid + "\n" + MD5Core.GetHashString(PanelConfig.Pwd).ToLower() + "\n" + Environment.TickCount.ToString() + "\n";
                        string encstr = SimpleEncrypt.StringEncrypt(str);
                        string v = HttpUtility.UrlEncode(encstr);
                        Process.Start(PanelConfig.referral + "?v=" + v);
                    }
                    else
                    {
                        System.Diagnostics.Process.Start(PanelConfig.referral);
                    }
                }
                else
                {
                    trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["FormNotConnection_Label_W"] as String, ToolTipIcon.Info);
                }

            }
            catch (Exception ex)
            {
                WLog.Log("callReforral failed: " + ex.ToString());
            }
        }
        private void callRegistertrialServer()
        {
            try
            {
                if (CheckNetwork.check())
                {
                    System.Diagnostics.Process.Start(PanelConfig.registertrialserver);
                }
                else
                {
                    trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["FormNotConnection_Label_W"] as String, ToolTipIcon.Info);
                }

            }
            catch (Exception ex)
            {
                WLog.Log("callReforral failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Builds the same v value as callReforral, whether or not credentials are set, plus the
        /// URL-encoded keyword. searchURL is followed directly by "s=", so it must already end
        /// where the query begins. For example, a base ending in "?" gives
        /// "...?s=foo&amp;sr=0&amp;v=...&amp;ra=123".
        /// </summary>
        private void callSearch(string keyword)
        {
            try
            {
                if (CheckNetwork.check())
                {
                    String sr = "0";
                    String ra = System.Environment.TickCount.ToString();
                    string str = PanelConfig.Userid + "\n" + MD5Core.GetHashString(PanelConfig.Pwd).ToLower() + "\n" + Environment.TickCount.ToString() + "\n";
                    string encstr = SimpleEncrypt.StringEncrypt(str);
                    string v = HttpUtility.UrlEncode(encstr);

                    keyword = HttpUtility.UrlEncode(keyword);

                    Process.Start(PanelConfig.searchURL + "s=" + keyword + "&sr=" + sr + "&v=" + v + "&ra=" + ra);
                }
                else
                {
                    trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["FormNotConnection_Label_W"] as String, ToolTipIcon.Info);
                }
            }
            catch (Exception ex)
            {
                WLog.Log("callSearch failed: " + ex.ToString());
            }

        }
        /// <summary>
        /// Opens the help site only when CheckNetwork reports a connection. Otherwise a balloon
        /// explains that there is none, the same fallback callForgetPass and callForum use.
        /// </summary>
        private void callSupport()
        {
            try
            {
                if (CheckNetwork.check())
                {
                    Process.Start("http://service.cloudpanel.example/");
                }
                else
                {
                    trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["FormNotConnection_Label_W"] as String, ToolTipIcon.Info);
                }

            }
            catch (Exception ex)
            {
                WLog.Log("callSupport failed: " + ex.ToString());
            }
        }
        private void callForgetPass()
        {
            try
            {
                if (CheckNetwork.check())
                {
                    Process.Start(PanelConfig.forgetpass);
                }
                else
                {
                    trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["FormNotConnection_Label_W"] as String, ToolTipIcon.Info);
                }

            }
            catch (Exception ex)
            {
                WLog.Log("callForgetPass failed: " + ex.ToString());
            }
        }
        private void callForum()
        {
            try
            {
                if (CheckNetwork.check())
                {
                    Process.Start("http://forum.cloudpanel.example/");
                }
                else
                {
                    trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["FormNotConnection_Label_W"] as String, ToolTipIcon.Info);
                }

            }
            catch (Exception ex)
            {
                WLog.Log("callForum failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Opens the window first, so the setup view is visible when the panel switches to it.
        /// </summary>
        private void callSetting()
        {
            try
            {
                appOpen();
                showSetup();
            }
            catch (Exception ex)
            {
                WLog.Log("callSetting failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Same signed-v pattern as callReforral, aimed at the pricing page.
        /// </summary>
        private void callBuyCar()
        {
            try
            {
                if (CheckNetwork.check())
                {
                    if (PanelConfig.Userid != string.Empty && PanelConfig.Pwd != string.Empty)
                    {
                        string str = PanelConfig.Userid + "\n" + MD5Core.GetHashString(PanelConfig.Pwd).ToLower() + "\n" + Environment.TickCount.ToString() + "\n";
                        string encstr = SimpleEncrypt.StringEncrypt(str);
                        string v = HttpUtility.UrlEncode(encstr);

                        Process.Start(PanelConfig.pricing + "?v=" + v);
                    }
                    else
                    {
                        System.Diagnostics.Process.Start(PanelConfig.pricing);
                    }
                }
                else
                {
                    trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["FormNotConnection_Label_W"] as String, ToolTipIcon.Info);
                }

            }
            catch (Exception ex)
            {
                WLog.Log("callBuyCar failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// The "connecting" balloon shows first. checkServer then runs through the configured proxy
        /// on the UI thread, and its result replaces the balloon.
        /// </summary>
        private void testServerLink(object sender, EventArgs e)
        {
            try
            {
                trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["connecting"] as String, ToolTipIcon.Info);
                if (CheckNetwork.checkServer(AppDataHandler.getWebProxy()))
                {
                    trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["connection_normal"] as String, ToolTipIcon.Info);
                }
                else
                {
                    trayIcon.ShowBalloonTip(20, "", PanelConfig.Wording["FormNotConnection_Title"] as String, ToolTipIcon.Info);
                }

            }
            catch
            {
                WLog.Log("testServerLink failed");
            }
        }
        /// <summary>
        /// Hides the setup view, leaves the taskbar and hides the window. Clearing isSupport keeps
        /// appOpen and the balloon timer from reopening it until a tray action. Leaving the taskbar
        /// also stops updateTimer polling and lets a later FormClosing go ahead.
        /// </summary>
        private void appHide()
        {
            try
            {
                hideSetup();
                this.ShowInTaskbar = false;
                this.Hide();
                isSupport = false;

            }
            catch (Exception ex)
            {
                WLog.Log("appHide failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// A deliberate open. It raises the window, blocks the pending silent-start hide, and
        /// allows appOpen to show the window.
        /// </summary>
        private void trayIcon_DoubleClick(System.Object sender, System.EventArgs e)
        {
            try
            {
                onTop();
                isRunSwfLaterBinding = true;
                isSupport = true;
                appOpen();
            }
            catch
            {
                WLog.Log("trayIcon_DoubleClick failed");
            }
        }
        private void OnExit(System.Object sender, System.EventArgs e)
        {
            callClose();
        }
        private void appSetting(System.Object sender, System.EventArgs e)
        {
            onTop();
            isSupport = true;
            callSetting();
        }
        private void appForum(System.Object sender, System.EventArgs e)
        {
            onTop();
            callForum();
        }
        private void appSupport(System.Object sender, System.EventArgs e)
        {
            onTop();
            callSupport();
        }
        /// <summary>
        /// Shows and centres the window only while isSupport and isFirst both hold. For a 1920x1080
        /// screen the position is ((1920-800)/2, (1080-500)/2) = (560, 290). Otherwise it only sets
        /// isSupport, so a later call or balloon tick can act on it.
        /// </summary>
        private void appOpen()
        {
            try
            {
                if (isSupport && isFirst)
                {
                    this.WindowState = FormWindowState.Normal;
                    this.Show();
                    this.ShowInTaskbar = true;
                    // Resets the external show request so the balloon timer does not reopen the
                    // window on every tick.
                    PanelRegistry.getInstance().setRegitryValue("isShowPanel", "N");
                    double ch = Screen.PrimaryScreen.Bounds.Height;
                    double cw = Screen.PrimaryScreen.Bounds.Width;
                    this.Location = new System.Drawing.Point((int)(cw - 800) / 2, (int)(ch - 500) / 2);
                }
                else
                {
                    isSupport = true;
                }
            }
            catch (Exception ex)
            {
                WLog.Log("appOpen failed: " + ex.ToString());
            }
        }

        /// <summary>
        /// Confirms with the logout message and passes the type to closeApp. The parameterless
        /// overload does the same with type "close".
        /// </summary>
        private void callClose(string type)
        {
            try
            {
                string msg = (string)PanelConfig.Wording["Logout_message"];
                string title = "";
                MessageBoxButtons buttons = MessageBoxButtons.YesNo;
                DialogResult result = MessageBox.Show(msg, title, buttons);
                if (result == DialogResult.Yes)
                {
                    closeApp(type);
                }
            }
            catch (Exception ex)
            {
                WLog.Log("callClose failed: " + ex.ToString());
            }

        }
        private void callClose()
        {
            try
            {
                string type = "close";
                string msg = (string)PanelConfig.Wording["Logout_message"];
                string title = "";
                MessageBoxButtons buttons = MessageBoxButtons.YesNo;
                DialogResult result = MessageBox.Show(msg, title, buttons);
                if (result == DialogResult.Yes)
                {
                    closeApp(type);
                }
            }
            catch (Exception ex)
            {
                WLog.Log("callClose failed: " + ex.ToString());
            }

        }
        private void appLogOut(System.Object sender, System.EventArgs e)
        {
            callClose("logout");
        }
        /// <summary>
        /// "logout" also clears the saved sort order, the current user and the credentials, and
        /// sets needLogin to "Y", so the next start asks for a login. Both types then remove the
        /// helper folder, stop the helpers and end the process.
        /// </summary>
        private void closeApp(string type)
        {
            try
            {
                if (type == "logout")
                {
                    savePanelSort("", "");
                    PanelRegistry.getInstance().setRegitryValue("CurrentUser", "");
                    PanelRegistry.getInstance().setRegitryValue("needLogin", "Y");
                    PanelRegistry.getInstance().setRegitryValue("USERID", "");
                    PanelRegistry.getInstance().setRegitryValue("USERPASSWORD", "");
                }

                string windir = Environment.GetEnvironmentVariable("SystemRoot");
                // SystemRoot "C:\Windows" gives "C:\" + "aws", which is C:\aws. Only IOException
                // is caught here; any other failure goes to the outer catch and skips the exit
                // steps below.
                string dir = windir.Substring(0, 3) + @"aws";
                if (Directory.Exists(dir))
                {
                    try
                    {
                        Directory.Delete(dir, true);
                    }
                    catch (IOException e)
                    {
                        Console.WriteLine(e.Message);
                    }
                }

                killAllProcess();
                // Disposing the icon removes it from the tray before Environment.Exit ends the
                // process. The lines after Exit are not reached.
                trayIcon.Dispose();
                Environment.Exit(Environment.ExitCode);
                this.Dispose();
                this.Close();
            }
            catch (Exception ex)
            {
                WLog.Log("closeApp failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Exit without confirmation and without removing the folder, used by Alt+F4.
        /// </summary>
        private void closeApp()
        {
            try
            {
                killAllProcess();
                trayIcon.Dispose();
                Environment.Exit(Environment.ExitCode);
                this.Dispose();
                this.Close();

            }
            catch (Exception ex)
            {
                WLog.Log("closeApp failed: " + ex.ToString());
            }

        }
        /// <summary>
        /// Proxy setting by http
        /// </summary>
        /// <param name="xml"></param>
        private void saveProxySetting(string xml)
        {
            try
            {
                // The proxy XML comes from the panel's setup view. getProxyDataByReg later reads
                // the same data back for setProxy.
                AppDataHandler.saveProxyDataToReg(xml);
            }
            catch (Exception ex)
            {
                WLog.Log("saveProxySetting failed: " + ex.ToString());
            }
        }
        private void savePanelSort(string focuslist, string itemlist)
        {
            try
            {
                // Empty strings, as sent on logout, reset the panel order for the next start.
                PanelRegistry.getInstance().setRegitryValue("focuslist", focuslist);
                PanelRegistry.getInstance().setRegitryValue("itemlist", itemlist);
            }
            catch (Exception ex)
            {
                WLog.Log("savePanelSort failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Stops every helper named in appList. One failing kill ends the loop in the catch.
        /// </summary>
        private void killAllProcess()
        {
            try
            {
                foreach (string name in appList)
                {
                    KillProcess.killProcessByName(name);
                }
            }
            catch (Exception ex)
            {
                WLog.Log("killAllProcess failed: " + ex.ToString());
            }
        }
        /// <summary>
        /// Shows a message only while the login view is open, and clears the entered credentials
        /// first. Code "2" gives a modal login-failed box and "-999" a network hint. Other codes
        /// give the generic failure balloon. Polling resumes in every case, even after an
        /// exception.
        /// </summary>
        private void showErrorMessage(string errorID)
        {
            try
            {
                string errorMsg;
                if (isShowLogin)
                {
                    PanelConfig.Userid = "";
                    PanelConfig.Pwd = "";

                    switch (errorID)
                    {
                        case "2":
                            System.Windows.Forms.MessageBox.Show(this, (String)PanelConfig.Wording["Msg_LoginFail"]);
                            break;
                        case "999":
                            errorMsg = PanelConfig.Wording["panel_executive_fail"] as String;
                            trayIcon.ShowBalloonTip(20, "", errorMsg, ToolTipIcon.Info);
                            break;
                        case "-999":
                            errorMsg = PanelConfig.Wording["Msg_neterror_checkconn"] as String;
                            trayIcon.ShowBalloonTip(20, "", errorMsg, ToolTipIcon.Info);
                            break;
                        default:
                            errorMsg = PanelConfig.Wording["panel_executive_fail"] as String;
                            trayIcon.ShowBalloonTip(20, "", errorMsg, ToolTipIcon.Info);
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                WLog.Log("showErrorMessage failed: " + ex.ToString());
            }
            updateTimer.Enabled = true;
        }
        /// <summary>
        /// KeyPreview lets the form see Alt+F4 before its controls do. The process then exits
        /// directly, without FormClosing turning the close into a hide.
        /// </summary>
        private void BriveriaWebStorage_KeyEvent(object sender, KeyEventArgs e)
        {
            if (e.Alt && e.KeyCode == Keys.F4)
            {
                e.Handled = true;
                closeApp();
            }
        }
        /// <summary>
        /// Setting TopMost and then clearing it brings the window to the front without leaving it
        /// always on top.
        /// </summary>
        private void onTop()
        {
            this.TopMost = true;
            this.TopMost = false;
        }
        /// <summary>
        /// While the window is in the taskbar, closing it only hides it. Once appHide has removed
        /// it from the taskbar, a close is no longer cancelled.
        /// </summary>
        private void BriveriaWebStorage_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (this.ShowInTaskbar)
            {
                e.Cancel = true;
                appHide();
            }
        }
        private ToolTip panelToolTip;
        /// <summary>
        /// The Flash control is added to Controls, not to components, so the form's own disposal
        /// handles it.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// The form starts transparent (Opacity 0) with a fixed border and no maximize button, and
        /// with KeyPreview on for the Alt+F4 handler. The constructor later overrides this size
        /// with 800x500.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BriveriaWebStorage));
            this.panelToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.SuspendLayout();
            // 
            // this
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.BackgroundImage = global::ElbeRix.Properties.Resources.panel_top_bg;
            this.ClientSize = new System.Drawing.Size(794, 468);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.Name = "BriveriaWebStorage";
            this.Opacity = 0;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.BriveriaWebStorage_FormClosing);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.BriveriaWebStorage_KeyEvent);
            this.ResumeLayout(false);

        }
    }
}
