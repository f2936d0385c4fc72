/*
 * Runs one install or uninstall maintenance action, chosen by the first command-line argument,
 * from a form that hides itself, does the work in its Load handler and then exits. Before choosing
 * the action, Load calls GetWorkIDInfo. It matches the startup folder against the product entries
 * under a local-machine Product key and fills the product name, work ID, panel and service
 * executable names and full name, which most actions then read. The actions kill processes, delete
 * folders and shortcuts, remove or rewrite shell-extension and navigation-pane registry entries,
 * and store a model value. Registry helpers redirect local-machine SOFTWARE paths to WOW6432Node
 * and insert the product name into current-user paths. Almost every step catches and discards its
 * own exceptions; where one escapes, Load's outer catch ends the current action and the form still
 * exits.
 */
#pragma warning disable CA1416, CA1806, CS1717, CS1718, CS8012, CS8632
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Management;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;
using InstallAction.My;
using WeldeBex;

namespace InstallAction
{
/// <summary>
/// Serves only as a host for the startup action. InitializeComponent makes it a zero-size,
/// borderless, minimized window kept out of the taskbar, and Load hides it, runs one action and
/// calls Application.Exit.
/// </summary>
[DesignerGenerated]
public class InstallAction : Form
{
    /// <summary>
    /// Values 1–3 are the codes GPL_CheckBRIVERIAModels returns, as mapped in CheckBriveriaModel.
    /// </summary>
    public enum BriveriaModel : int
    {
        /// <summary>
        /// CheckBriveriaModel returns this when the call's result, cut to eight hex digits, is
        /// FFFFFFFF; a returned -1 gives sixteen F digits, cut to eight. It is also returned when
        /// the hex text is not numeric, such as "A", because the result variable starts at this
        /// default.
        /// </summary>
        BRIVERIA_MODEL_UnKnown = 0,
        BRIVERIA_MODEL_Motherboard = 1,
        BRIVERIA_MODEL_Desktop = 2,
        BRIVERIA_MODEL_AIO_EBOX = 3,
        /// <summary>
        /// Returned for any numeric hex text other than 1, 2 or 3, and when the native call or a
        /// conversion throws. Hex digits are read back as decimal, so a returned 16 gives "10",
        /// which is read as ten and ends here.
        /// </summary>
        BRIVERIA_MODEL_Error = 4
    }

    /// <summary>
    /// Name of the registry value under the local-machine Product key whose data matches
    /// WorkFolder. Only GetWorkIDInfo sets it, and it stays empty when nothing matches. It is the
    /// value name looked up under the WORKID, PNAME, PFNAME and SNAME subkeys, and the segment
    /// GetRealProductCurrentUserRegPath inserts into current-user paths.
    /// </summary>
    private string strProductName;
    /// <summary>
    /// Starting folder of the executable. GetWorkIDInfo compares it with the registered install
    /// folders, and the language files, the logo icon and the navigation-pane target are all built
    /// from it.
    /// </summary>
    private string WorkFolder;
    /// <summary>
    /// Work ID read from the WORKID subkey. It forms the middle of the navigation-pane CLSID and
    /// the "Sync_&lt;id&gt;_" prefix of overlay values. A blank value makes
    /// createMySyncFolder_NavigationPane return early.
    /// </summary>
    private string strWorkID;
    /// <summary>
    /// Panel executable name from the PNAME subkey. KillAllProcess looks it up both as stored and
    /// lowercased with ".exe" removed.
    /// </summary>
    private string strPanelAPFileName;
    /// <summary>
    /// Service executable name from the SNAME subkey. Besides naming a process to kill, a non-empty
    /// value is what GetRealProductCurrentUserRegPath and OpenCurrentUserReg take as the sign that
    /// GetWorkIDInfo has already found the product.
    /// </summary>
    private string strServiceAPFileName;
    /// <summary>
    /// Display name from the PFNAME subkey. It is used as a shortcut file name, as the
    /// navigation-pane entry's name, and as the roaming AppData folder that UninstallKillFolder
    /// clears.
    /// </summary>
    private string strProductFullName;
    /// <summary>
    /// Cache flag for System_OSPlatformIsX64. Once the registry probe has run, it is set true and
    /// OPIs64 holds the answer for every later call, including a false caused by a failed probe.
    /// </summary>
    private bool HadGetOP6432;
    private bool OPIs64;
    private IContainer components;

    #region Dll imports
    /// <summary>
    /// Native model query declared with a 64-bit return. CheckBriveriaModel turns the result into
    /// hex text and keeps at most its last eight digits.
    /// </summary>
    [DllImport("AsProductHelper.dll", EntryPoint = "GPL_CheckBRIVERIAModels")]
    public static extern long GPL_CheckBRIVERIAModels();

    /// <summary>
    /// Overload used by IniReadValue. The API copies at most nSize characters of the value, or of
    /// the default, into the builder.
    /// </summary>
    [DllImport("kernel32", EntryPoint = "GetPrivateProfileString")]
    private static extern int GetPrivateProfileString(
        string lpApplicationName,
        string lpKeyName,
        string nDefault,
        StringBuilder lpretrunedstring,
        int nSize,
        string lpFileName);

    [DllImport("KERNEL32.DLL", CallingConvention = CallingConvention.StdCall,
        CharSet = CharSet.Auto, EntryPoint = "GetPrivateProfileStringW",
        ExactSpelling = true, SetLastError = true)]
    private static extern int GetPrivateProfileString(
        string lpApplicationName,
        string lpKeyName,
        string nDefault,
        string lpretrunedstring,
        int nSize,
        string lpFileName);

    /// <summary>
    /// Used by IniWriteValue, which treats any nonzero return as success. SetLastError keeps the
    /// Win32 error code available to Marshal.GetLastWin32Error after a failure.
    /// </summary>
    [DllImport("kernel32", CallingConvention = CallingConvention.StdCall,
        EntryPoint = "WritePrivateProfileStringW", ExactSpelling = true,
        CharSet = CharSet.Unicode, SetLastError = true)]
    private static extern long WritePrivateProfileString(
        string lpApplicationName,
        string lpKeyName,
        string lpString,
        string lpFilename);
    #endregion

    /// <summary>
    /// The Load handler is attached before InitializeComponent so that showing the form runs the
    /// action. The string fields start empty, so checks against "" and IsNullOrEmpty agree until
    /// GetWorkIDInfo fills them.
    /// </summary>
    public InstallAction()
    {
        Load += InstallAction_Load;
        strProductName = "";
        WorkFolder = Application.StartupPath;
        strWorkID = "";
        strPanelAPFileName = "";
        strServiceAPFileName = "";
        strProductFullName = "";
        HadGetOP6432 = false;
        OPIs64 = false;

        InitializeComponent();
    }

    /// <summary>
    /// Runs the single default form instance. The action itself runs inside its Load handler, so
    /// Run returns once that handler has called Application.Exit.
    /// </summary>
    [STAThread]
    public static void Main()
    {
        try
        {
            Application.Run(MyProject.Forms.InstallAction);
        }
        catch (ObjectDisposedException)
        {
            // Under Mono, Application.Exit in Load disposes the form before Run has shown it, and
            // Run then throws; the action has already run by then.
        }
    }

    /// <summary>
    /// The steps run in a fixed order: hide the form, resolve the product from the registry, run
    /// the action named by the first argument, then exit. GetWorkIDInfo must come before the switch
    /// because most actions read the fields it sets. If it finds no product, those actions still
    /// run, using empty names.
    /// </summary>
    private void InstallAction_Load(object sender, EventArgs e)
    {
        try
        {
            // Hidden first, so the window is not shown while the action runs.
            Visible = false;
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            GetWorkIDInfo();
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            // With no arguments, no action runs and the form goes straight to Exit.
            if (MyProject.Application.CommandLineArgs.Count > 0)
            {
                // A C# string switch compares exactly, so the argument is case-sensitive. An
                // unknown value matches no case and falls through to Exit, and a null first
                // argument becomes "" and also matches nothing.
                switch (MyProject.Application.CommandLineArgs[0]?.ToString() ?? "")
                {
                    case "RemoveParentFolderBrother":
                        {
                            RemoveParentFolderBrother();
                            break;
                        }
                    case "RemoveOldVersionFolder":
                        {
                            RemoveOldVersionFolder();
                            break;
                        }
                    case "RemoveOldAwoFolder":
                        {
                            RemoveOldAwoFolder();
                            break;
                        }
                    case "RemoveGadget":
                        {
                            RemoveGadget();
                            break;
                        }
                    case "KillAllProcess":
                        {
                            KillAllProcess();
                            break;
                        }
                    case "KillAllOldProcess":
                        {
                            // The second argument is the folder whose executables are killed. If
                            // it is missing, indexing the argument list throws, the outer catch
                            // takes over, and UnRegOldOverlayIcon is skipped too.
                            KillAllProcessInFolder(MyProject.Application.CommandLineArgs[1]);
                            UnRegOldOverlayIcon();
                            break;
                        }
                    case "InstallKillAction":
                        {
                            // Processes are killed first, so the files and shell extensions they
                            // hold are free before their registry entries go. Next, the
                            // navigation-pane entry for this work ID is written again with OnOff
                            // false. Last, overlay values for work IDs no longer registered are
                            // pruned. A throw from a helper with no catch of its own, such as
                            // DeleteRegOldOverlayIcon, ends this case early.
                            KillAllProcess();
                            InstallClearRegkey(true);
                            DeleteExplorerShortcut();
                            Clear_NS_SE_Regkey(true);
                            DeleteRegOldOverlayIcon();
                            // The entry points at WorkFolder and uses ICON\logo.ico inside it. The
                            // call does nothing when the work ID is blank.
                            createMySyncFolder_NavigationPane(strProductFullName, WorkFolder,
                                WorkFolder + @"\ICON\logo.ico", strWorkID, false);
                            OverlayIcon_ClearRegOverlayIconData_NoExist();
                            break;
                        }
                    case "UninstallKillAction":
                        {
                            // Processes are killed before the folders are deleted, since files
                            // held open by a running process cannot be deleted.
                            KillAllProcess();
                            UninstallKillFolder();
                            DeleteExplorerShortcut();
                            break;
                        }
                    case "DeleteExplorerShortcut":
                        {
                            DeleteExplorerShortcut();
                            break;
                        }
                    case "UninstallClearReg":
                        {
                            // Unlike InstallKillAction, both registry helpers get false here. The
                            // context-menu extension with the CLSID ending ...2326 is therefore
                            // left in place, while the one ending ...2325 is still removed.
                            DeleteMySyncFolder_NavigationPane(strWorkID);
                            OverlayIcon_ClearRegOverlayIconData_This(strWorkID);
                            InstallClearRegkey(false);
                            Clear_NS_SE_Regkey(false);
                            break;
                        }
                    case "UninstallClearNavigationPane":
                        {
                            // The second argument is the display name matched against
                            // navigation-pane entries, so an entry can be removed without knowing
                            // its work ID. A missing argument throws and is caught by the outer
                            // handler.
                            DeleteMySyncFolder_NavigationPaneByName(MyProject.Application.CommandLineArgs[1]);
                            break;
                        }
                    case "MoveOverlayIconTop":
                        {
                            MoveOverlayIconRegKeyToTop();
                            break;
                        }
                    case "InstallGAGuid":
                        {
                            try
                            {
                                var GAGUID = "";
                                // Read through OpenLocalMachineReg, so on 64-bit Windows the
                                // WOW6432Node copy of the key is used. If the key does not exist,
                                // the call returns null and GetValue throws; the catch below
                                // absorbs this, and no GUID is written.
                                GAGUID = Conversions.ToString(
                                    OpenLocalMachineReg(
                                        @"SOFTWARE\OBSAZA\OmniStore\YoStore", true)
                                    .GetValue("GAGUID", ""));
                                // A GUID is generated only when none is stored, so repeated runs
                                // keep the first value.
                                if (string.IsNullOrEmpty(GAGUID))
                                {
                                    GAGUID = Guid.NewGuid().ToString();
                                    OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\YoStore", true)
                                        .SetValue("GAGUID", GAGUID);
                                }
                            }
                            catch (Exception ex)
                            {
                                ProjectData.SetProjectError(ex);
                                var ex2 = ex;
                                ProjectData.ClearProjectError();
                            }
                            break;
                        }
                    case "CheckBRIVERIAModel":
                        {
                            try
                            {
                                // Each branch writes the "AM" value from the enum member's own
                                // name put through StringEncrypt twice. The inner call's result
                                // becomes the outer call's first argument, and GetPC_ID's result
                                // is the outer call's second. If the key cannot be opened,
                                // SetValue on null throws and nothing is stored.
                                var RJ = new CRijndael();
                                BriveriaModel am = CheckBriveriaModel();
                                if (am == BriveriaModel.BRIVERIA_MODEL_Motherboard)
                                {
                                    OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\YoStore", true)
                                        .SetValue("AM", RJ.StringEncrypt(
                                            RJ.StringEncrypt("BRIVERIA_MODEL_Motherboard", ""), GetPC_ID()
                                        ));
                                }
                                else if (am == BriveriaModel.BRIVERIA_MODEL_Desktop)
                                {
                                    OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\YoStore", true)
                                        .SetValue("AM", RJ.StringEncrypt(
                                            RJ.StringEncrypt("BRIVERIA_MODEL_Desktop", ""), GetPC_ID()
                                        ));
                                }
                                else if (am == BriveriaModel.BRIVERIA_MODEL_AIO_EBOX)
                                {
                                    OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\YoStore", true)
                                        .SetValue("AM", RJ.StringEncrypt(
                                            RJ.StringEncrypt("BRIVERIA_MODEL_AIO_EBOX", ""), GetPC_ID()
                                        ));
                                }
                                else if (am == BriveriaModel.BRIVERIA_MODEL_UnKnown)
                                {
                                    OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\YoStore", true)
                                        .SetValue("AM", RJ.StringEncrypt(
                                            RJ.StringEncrypt("BRIVERIA_MODEL_UnKnown", ""), GetPC_ID()
                                        ));
                                }
                                else if (am == BriveriaModel.BRIVERIA_MODEL_Error)
                                {
                                    OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\YoStore", true)
                                        .SetValue("AM", RJ.StringEncrypt(
                                            RJ.StringEncrypt("BRIVERIA_MODEL_Error", ""), GetPC_ID()
                                        ));
                                }

                                RJ = null;
                            }
                            catch (Exception ex)
                            {
                                ProjectData.SetProjectError(ex);
                                var ex2 = ex;
                                ProjectData.ClearProjectError();
                            }
                            break;
                        }
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            // Reached after every action, because each case catches its own exceptions and the
            // outer catch covers the rest.
            Application.Exit();
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Deletes .lnk files from the user's Links folder, taking the names from several sources in
    /// turn. These are: keys in the product's resx file, a fixed name, the SDFullName value from
    /// the product's current-user key, two fixed names used only when no product resx exists, the
    /// product's full name, and three keys read from each locale resx in the LANGUAGE folder.
    /// File.Delete does not throw for a missing file, so each source simply removes whatever
    /// shortcut exists.
    /// </summary>
    private void DeleteExplorerShortcut()
    {
        var personalFolder = "";
        try
        {
            personalFolder = Path.GetDirectoryName(
                                 Environment.GetFolderPath(
                                     Environment.SpecialFolder.Personal)
                             ) + @"\Links\";
        }
        catch (Exception ex2)
        {
            ProjectData.SetProjectError(ex2);
            var ex = ex2;
            ProjectData.ClearProjectError();
        }

        var personalFolderForWin64 = "";
        try
        {
            personalFolderForWin64 = Path.GetDirectoryName(
                                         Environment.GetFolderPath(
                                             Environment.SpecialFolder.Personal)
                                     ) + @"\Links\";
        }
        catch (Exception ex2)
        {
            ProjectData.SetProjectError(ex2);
            var ex = ex2;
            ProjectData.ClearProjectError();
        }

        var include_PrivateCloud = false;
        var include_HomeCloud = false;
        var LanguageHash = new Hashtable();
        // PrivateCloud.resx wins when both files exist. When only HomeCloud.resx exists,
        // include_PrivateCloud is set too, so the same reading branch runs. include_HomeCloud then
        // selects that file and later suppresses the title-key deletions.
        if (File.Exists(WorkFolder + @"\LANGUAGE\PrivateCloud.resx"))
        {
            include_PrivateCloud = true;
        }
        else if (File.Exists(WorkFolder + @"\LANGUAGE\HomeCloud.resx"))
        {
            include_PrivateCloud = true;
            include_HomeCloud = true;
        }

        try
        {
            if (include_PrivateCloud)
            {
                var LanguageResxReader = new System.Resources.ResXResourceReader(
                    WorkFolder +
                    (include_HomeCloud ? @"\Language\HomeCloud.resx" : @"\Language\PrivateCloud.resx"));
                var iDict = LanguageResxReader.GetEnumerator();
                while (iDict.MoveNext())
                {
                    var iItem = (DictionaryEntry)iDict.Current;
                    try
                    {
                        var iKey = Conversions.ToString(iItem.Key);
                        // Keys lose surrounding white space and embedded CRLF pairs, and values
                        // are trimmed. Hashtable.Add throws on a duplicate key; the per-entry
                        // catch absorbs it, so the first occurrence of a key is kept.
                        iKey = iKey.Trim().Replace("\r\n", "");
                        var iValue = Conversions.ToString(iItem.Value);
                        iValue = iValue.Trim();
                        while (iValue.EndsWith("\r\n"))
                            iValue = iValue.Substring(0, iValue.Length - 1);
                        LanguageHash.Add(iKey, iValue);
                    }
                    catch (Exception ex2)
                    {
                        ProjectData.SetProjectError(ex2);
                        var ex = ex2;
                        ProjectData.ClearProjectError();
                    }
                }

                LanguageResxReader.Close();
                LanguageResxReader = null;
            }

            // The hash stays empty when neither resx file exists, so both key-based deletions are
            // skipped.
            if (LanguageHash.ContainsKey("MyTeamFolderName"))
            {
                try
                {
                    File.Delete(Conversions.ToString(Operators.ConcatenateObject(
                        Operators.ConcatenateObject(personalFolder, LanguageHash["MyTeamFolderName"]), ".lnk")));
                }
                catch (Exception ex2)
                {
                    ProjectData.SetProjectError(ex2);
                    var ex = ex2;
                    ProjectData.ClearProjectError();
                }

                try
                {
                    File.Delete(Conversions.ToString(Operators.ConcatenateObject(
                        Operators.ConcatenateObject(personalFolderForWin64, LanguageHash["MyTeamFolderName"]), ".lnk")));
                }
                catch (Exception ex2)
                {
                    ProjectData.SetProjectError(ex2);
                    var ex = ex2;
                    ProjectData.ClearProjectError();
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            try
            {
                File.Delete(personalFolder + @"Project Space.lnk");
            }
            catch (Exception ex2)
            {
                ProjectData.SetProjectError(ex2);
                var ex = ex2;
                ProjectData.ClearProjectError();
            }

            try
            {
                File.Delete(personalFolderForWin64 + @"Project Space.lnk");
            }
            catch (Exception ex2)
            {
                ProjectData.SetProjectError(ex2);
                var ex = ex2;
                ProjectData.ClearProjectError();
            }

            if (LanguageHash.ContainsKey("project_space_file_explorer"))
            {
                try
                {
                    File.Delete(Conversions.ToString(Operators.ConcatenateObject(
                        Operators.ConcatenateObject(personalFolder, LanguageHash["project_space_file_explorer"]),
                        ".lnk")));
                }
                catch (Exception ex2)
                {
                    ProjectData.SetProjectError(ex2);
                    var ex = ex2;
                    ProjectData.ClearProjectError();
                }

                try
                {
                    File.Delete(Conversions.ToString(Operators.ConcatenateObject(
                        Operators.ConcatenateObject(personalFolderForWin64,
                            LanguageHash["project_space_file_explorer"]), ".lnk")));
                }
                catch (Exception ex2)
                {
                    ProjectData.SetProjectError(ex2);
                    var ex = ex2;
                    ProjectData.ClearProjectError();
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            var SD_RegKey = Registry.CurrentUser.OpenSubKey(
                GetRealProductCurrentUserRegPath(@"SOFTWARE\OBSAZA\OmniStore\YoStore\"));
            // GetRealProductCurrentUserRegPath rewrites the path to the product's own subkey. If
            // that key does not exist, OpenSubKey returns null, GetValue throws, and the catch
            // below skips this name.
            var SDFullName = Conversions.ToString(SD_RegKey.GetValue("SDFullName", ""));
            if (Operators.CompareString(SDFullName, "", false) != 0)
            {
                try
                {
                    File.Delete(personalFolder + SDFullName + ".lnk");
                }
                catch (Exception ex2)
                {
                    ProjectData.SetProjectError(ex2);
                    var ex = ex2;
                    ProjectData.ClearProjectError();
                }

                try
                {
                    File.Delete(personalFolderForWin64 + SDFullName + ".lnk");
                }
                catch (Exception ex2)
                {
                    ProjectData.SetProjectError(ex2);
                    var ex = ex2;
                    ProjectData.ClearProjectError();
                }
            }

            SD_RegKey.Close();
            SD_RegKey = null;
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        // The two fixed generic names are removed only when no product resx was found.
        if (!include_PrivateCloud)
        {
            try
            {
                File.Delete(personalFolder + @"Collaboration Folder.lnk");
                File.Delete(personalFolderForWin64 + @"Collaboration Folder.lnk");
            }
            catch (Exception ex2)
            {
                ProjectData.SetProjectError(ex2);
                var ex = ex2;
                ProjectData.ClearProjectError();
            }

            try
            {
                File.Delete(personalFolder + @"MySyncFolder.lnk");
                File.Delete(personalFolderForWin64 + @"MySyncFolder.lnk");
            }
            catch (Exception ex2)
            {
                ProjectData.SetProjectError(ex2);
                var ex = ex2;
                ProjectData.ClearProjectError();
            }
        }

        try
        {
            // Both deletions share one try, so an exception from the first skips the second. The
            // paired deletions of the fixed generic names above work the same way.
            File.Delete(personalFolder + strProductFullName + ".lnk");
            File.Delete(personalFolderForWin64 + strProductFullName + ".lnk");
        }
        catch (Exception ex2)
        {
            ProjectData.SetProjectError(ex2);
            var ex = ex2;
            ProjectData.ClearProjectError();
        }

        try
        {
            // Every file in the LANGUAGE folder whose path contains a hyphen after its first
            // character, such as one ending in en-US.resx, is read as a resx file. An exception
            // while reading one file is caught inside the loop, which goes on to the next file.
            var DirFiles = Directory.GetFiles(WorkFolder + @"\LANGUAGE");
            if (DirFiles.Length > 0)
            {
                foreach (var xPath in DirFiles)
                {
                    if (xPath.IndexOf("-") > 0)
                    {
                        if (File.Exists(xPath))
                        {
                            try
                            {
                                var LanguageResxReader = new System.Resources.ResXResourceReader(xPath);
                                try
                                {
                                    var Language_Entry = default(DictionaryEntry);
                                    var entryEnumerator = LanguageResxReader.GetEnumerator();
                                    while (entryEnumerator.MoveNext())
                                    {
                                        var currentItem = entryEnumerator.Current;
                                        DictionaryEntry currentEntry;
                                        // A null entry becomes a default DictionaryEntry whose Key
                                        // is null, and that matches none of the three keys below.
                                        if (currentItem == null)
                                        {
                                            currentEntry = default;
                                        }
                                        else
                                        {
                                            currentEntry = (DictionaryEntry)currentItem;
                                        }

                                        Language_Entry = currentEntry;
                                        // Keys are compared exactly with a binary compare, so only
                                        // these three spellings delete shortcuts.
                                        if (Operators.ConditionalCompareObjectEqual(Language_Entry.Key,
                                                "FormGetAccount_Label_Title", false))
                                        {
                                            // The title key is skipped when HomeCloud.resx was the
                                            // file read.
                                            if (!include_HomeCloud)
                                            {
                                                // Each name is deleted as stored and again trimmed,
                                                // in both folders, so a value with surrounding
                                                // spaces is matched either way. All the deletions
                                                // sit inside one try around the entry loop, so a
                                                // throw ends the rest of this file's entries.
                                                File.Delete(Conversions.ToString(Operators.ConcatenateObject(
                                                    Operators.ConcatenateObject(personalFolder, Language_Entry.Value),
                                                    ".lnk")));
                                                File.Delete(Conversions.ToString(Operators.ConcatenateObject(
                                                    Operators.ConcatenateObject(personalFolderForWin64,
                                                        Language_Entry.Value), ".lnk")));
                                                File.Delete(personalFolder +
                                                            Language_Entry.Value.ToString().Trim() + ".lnk");
                                                File.Delete(personalFolderForWin64 +
                                                            Language_Entry.Value.ToString().Trim() + ".lnk");
                                            }
                                        }
                                        else if (Operators.ConditionalCompareObjectEqual(Language_Entry.Key,
                                                     "collaboration_folder_file_explorer", false))
                                        {
                                            File.Delete(Conversions.ToString(Operators.ConcatenateObject(
                                                Operators.ConcatenateObject(personalFolder, Language_Entry.Value),
                                                ".lnk")));
                                            File.Delete(Conversions.ToString(Operators.ConcatenateObject(
                                                Operators.ConcatenateObject(personalFolderForWin64,
                                                    Language_Entry.Value), ".lnk")));
                                            File.Delete(personalFolder +
                                                        Language_Entry.Value.ToString().Trim() + ".lnk");
                                            File.Delete(personalFolderForWin64 + Language_Entry.Value.ToString().Trim() +
                                                        ".lnk");
                                        }
                                        else if (Operators.ConditionalCompareObjectEqual(Language_Entry.Key,
                                                     "team_folder_file_explorer", false))
                                        {
                                            File.Delete(Conversions.ToString(Operators.ConcatenateObject(
                                                Operators.ConcatenateObject(personalFolder, Language_Entry.Value),
                                                ".lnk")));
                                            File.Delete(Conversions.ToString(Operators.ConcatenateObject(
                                                Operators.ConcatenateObject(personalFolderForWin64,
                                                    Language_Entry.Value), ".lnk")));
                                            File.Delete(personalFolder +
                                                        Language_Entry.Value.ToString().Trim() + ".lnk");
                                            File.Delete(personalFolderForWin64 + Language_Entry.Value.ToString().Trim() +
                                                        ".lnk");
                                        }
                                    }
                                }
                                catch (Exception ex2)
                                {
                                    ProjectData.SetProjectError(ex2);
                                    var ex = ex2;
                                    ProjectData.ClearProjectError();
                                }

                                LanguageResxReader.Close();
                            }
                            catch (Exception ex2)
                            {
                                ProjectData.SetProjectError(ex2);
                                var ex = ex2;
                                ProjectData.ClearProjectError();
                            }
                        }
                    }
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Deletes, with all contents, every subfolder of a fixed folder on drive C whose name is not
    /// numeric: "123" is kept and "tmp" is removed. The whole loop is in one try, so the first
    /// folder that cannot be deleted stops the rest.
    /// </summary>
    private void RemoveOldAwoFolder()
    {
        try
        {
            var sPath_aws = new DirectoryInfo(@"C:\aws");
            DirectoryInfo[] listdir_aws = sPath_aws.GetDirectories();
            sPath_aws = null;
            if (listdir_aws != null && listdir_aws.Length > 0)
            {
                foreach (var folder in listdir_aws)
                {
                    if (!Versioned.IsNumeric(folder.Name))
                    {
                        Directory.Delete(folder.FullName, true);
                    }
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Goes two levels above the startup folder and deletes the subfolders whose lowercased names
    /// equal one of six fixed folder names. For a startup path "C:\Apps\Vendor\Tool", the folders
    /// checked are those directly inside "C:\Apps". A failed deletion ends the scan, because one
    /// try covers the loop.
    /// </summary>
    private void RemoveOldVersionFolder()
    {
        try
        {
            var nowPath = Application.StartupPath;
            var upLevelPath = "";
            var sPath = new DirectoryInfo(nowPath);
            upLevelPath = sPath.Parent.FullName;
            sPath = null;
            sPath = new DirectoryInfo(upLevelPath);
            upLevelPath = sPath.Parent.FullName;
            sPath = null;
            sPath = new DirectoryInfo(upLevelPath);
            DirectoryInfo[] dirArray = sPath.GetDirectories();
            sPath = null;
            if (dirArray != null && dirArray.Length > 0)
            {
                foreach (var folder in dirArray)
                {
                    // Names are lowercased before an exact compare, so the match ignores case but
                    // not extra spaces.
                    if (Operators.CompareString(folder.Name.ToLower(), "briveria webstorage", false) == 0)
                    {
                        Directory.Delete(folder.FullName, true);
                    }
                    else if (Operators.CompareString(folder.Name.ToLower(), "webstorage sync", false) == 0)
                    {
                        Directory.Delete(folder.FullName, true);
                    }
                    else if (Operators.CompareString(folder.Name.ToLower(), "webstorage sync agent", false) == 0)
                    {
                        Directory.Delete(folder.FullName, true);
                    }
                    else if (Operators.CompareString(folder.Name.ToLower(), "briveria webstorage enterprise", false) == 0)
                    {
                        Directory.Delete(folder.FullName, true);
                    }
                    else if (Operators.CompareString(folder.Name.ToLower(), "briveria webstorage for windows server", false) ==
                             0)
                    {
                        Directory.Delete(folder.FullName, true);
                    }
                    else if (Operators.CompareString(folder.Name.ToLower(),
                                 "briveria webstorage backup agent for server", false) == 0)
                    {
                        Directory.Delete(folder.FullName, true);
                    }
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Deletes, with their contents, every folder beside the startup folder in its parent, keeping
    /// the startup folder itself. For a startup folder "C:\Apps\Tool\2" with siblings "1" and "2",
    /// only "C:\Apps\Tool\1" is removed.
    /// </summary>
    private void RemoveParentFolderBrother()
    {
        try
        {
            var nowPath = Application.StartupPath;
            var upLevelPath = "";
            var sPath = new DirectoryInfo(nowPath);
            upLevelPath = sPath.Parent.FullName;
            sPath = null;
            sPath = new DirectoryInfo(upLevelPath);
            DirectoryInfo[] dirArray = sPath.GetDirectories();
            sPath = null;
            if (dirArray != null && dirArray.Length > 0)
            {
                foreach (var folder in dirArray)
                {
                    // FullName and StartupPath are compared lowercased, so the running folder is
                    // recognised whatever its case. A failed deletion stops the loop, since the
                    // try surrounds it.
                    if (Operators.CompareString(folder.FullName.ToLower(), nowPath.ToLower(), false) != 0)
                    {
                        Directory.Delete(folder.FullName, true);
                    }
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Maps the native call's result onto BriveriaModel by way of its hex text. For example, 2
    /// gives "2", which is numeric and equals 2, so the result is Desktop. A value of 3 likewise
    /// gives AIO_EBOX.
    /// </summary>
    public BriveriaModel CheckBriveriaModel()
    {
        BriveriaModel CheckBriveriaModelRet = default;
        try
        {
            var myModel =
                Conversion.Hex(
                    GPL_CheckBRIVERIAModels());
            try
            {
                // Keeping the last eight hex digits keeps only the low 32 bits of the result. For
                // -1, the sixteen F digits become FFFFFFFF, which the next test maps to UnKnown.
                if (myModel.Length > 8)
                {
                    myModel = myModel.Substring(myModel.Length - 8, 8);
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }

            if (Operators.CompareString(myModel.ToLower(), "ffffffff", false) == 0)
            {
                CheckBriveriaModelRet = BriveriaModel.BRIVERIA_MODEL_UnKnown;
            }
            else if (Versioned.IsNumeric(myModel.ToLower()))
            {
                if (Conversions.ToLong(myModel.ToLower()) == 1L)
                {
                    CheckBriveriaModelRet = BriveriaModel.BRIVERIA_MODEL_Motherboard;
                }
                else if (Conversions.ToLong(myModel.ToLower()) == 2L)
                {
                    CheckBriveriaModelRet = BriveriaModel.BRIVERIA_MODEL_Desktop;
                }
                else if (Conversions.ToLong(myModel.ToLower()) == 3L)
                {
                    CheckBriveriaModelRet = BriveriaModel.BRIVERIA_MODEL_AIO_EBOX;
                }
                else
                {
                    CheckBriveriaModelRet = BriveriaModel.BRIVERIA_MODEL_Error;
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            CheckBriveriaModelRet = BriveriaModel.BRIVERIA_MODEL_Error;
            ProjectData.ClearProjectError();
        }

        return CheckBriveriaModelRet;
    }

    /// <summary>
    /// Builds a 16-character machine ID from WMI. The first disk drive with a non-empty PNPDeviceID
    /// supplies it. The processor's ProcessorId is queried only when the disk query throws, not
    /// when it merely finds nothing.
    /// </summary>
    public string GetPC_ID()
    {
        var GetPC_IDRet = "";
        try
        {
            var mgmtClasses = new ManagementObjectSearcher(@"root\CIMV2", "SELECT PNPDeviceID FROM Win32_DiskDrive");
            foreach (ManagementObject mgmt in mgmtClasses.Get())
            {
                GetPC_IDRet = Conversions.ToString(mgmt["PNPDeviceID"]);

                // Stops at the first non-empty ID, so later drives are never consulted.
                if (GetPC_IDRet.Length > 0) break;
            }

            mgmtClasses = null;
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            try
            {
                var mgmtClasses = new ManagementObjectSearcher(@"root\CIMV2", "SELECT ProcessorId FROM Win32_Processor");
                foreach (ManagementObject mgmt in mgmtClasses.Get())
                {
                    GetPC_IDRet = Conversions.ToString(mgmt["ProcessorId"]);

                    if (GetPC_IDRet.Length > 0) break;
                }

                mgmtClasses = null;
            }
            catch (Exception ex3)
            {
                ProjectData.SetProjectError(ex3);
                var ex4 = ex3;
                ProjectData.ClearProjectError();
            }

            ProjectData.ClearProjectError();
        }

        // The ID is forced to exactly 16 characters. A longer ID keeps its last 16 characters.
        // A shorter one is doubled until it reaches at least 16, then cut. For example, "ABC"
        // becomes "ABCABC", then a 12-character string, then a 24-character string, and is cut
        // to "ABCABCABCABCABCA". An empty ID stays empty.
        if (GetPC_IDRet.Length > 16)
        {
            GetPC_IDRet = GetPC_IDRet.Substring(GetPC_IDRet.Length - 16, 16);
        }
        else if (GetPC_IDRet.Length > 0 && GetPC_IDRet.Length < 16)
        {
            while (GetPC_IDRet.Length < 16)
                GetPC_IDRet += GetPC_IDRet;

            GetPC_IDRet = GetPC_IDRet.Substring(0, 16);
        }

        return GetPC_IDRet;
    }

    /// <summary>
    /// Stops the Windows Sidebar and removes this gadget's entries from its Settings.ini. It then
    /// deletes the gadget folder, retrying for about twenty seconds while killing the Sidebar
    /// again, and finally starts the Sidebar once more. All paths are built under the local
    /// application-data folder.
    /// </summary>
    private void RemoveGadget()
    {
        string iniPath_Sidebar = "";
        var str_GadgetsFolder = "";
        var URLStr_GadgetsFolder = "";

        iniPath_Sidebar = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) +
                          @"\Microsoft\Windows Sidebar\Settings.ini";
        str_GadgetsFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) +
                            @"\Microsoft\Windows Sidebar\Gadgets\BRIVERIAWebStorageSync.Gadget";
        URLStr_GadgetsFolder = str_GadgetsFolder;
        // The section comparison below uses this encoded form of the folder path, in which
        // backslashes and spaces are escaped. For example, "C:\a b" becomes "C:%5Ca%20b".
        URLStr_GadgetsFolder = URLStr_GadgetsFolder.Replace(@"\", "%5C");
        URLStr_GadgetsFolder = URLStr_GadgetsFolder.Replace(" ", "%20");
        var checkTicktime = new DateTime();
        Process[] _EvbeRen_tmp = null;
        try
        {
            // Only the first Sidebar process is killed, with up to 10 seconds to exit. If this
            // throws, the method returns at once, leaving the ini file, the folder and the Sidebar
            // untouched.
            _EvbeRen_tmp = Process.GetProcessesByName("sidebar");
            if (_EvbeRen_tmp.Length > 0)
            {
                _EvbeRen_tmp[0].Kill();
                _EvbeRen_tmp[0].WaitForExit(10000);
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
            return;
        }

        // Checks the sections "Section 0" through "Section 20", 21 in all. A section whose gadget
        // name equals the encoded path, compared lowercased, has that key written as empty rather
        // than removed.
        for (var siderNo = 0; siderNo <= 20; siderNo++)
        {
            try
            {
                if (Operators.CompareString(
                        IniReadValue("Section " + Conversions.ToString(siderNo), "PrivateSetting_GadgetName", "",
                            @iniPath_Sidebar).ToLower(),
                        URLStr_GadgetsFolder.ToLower(), false) == 0)
                {
                    IniWriteValue(@"Section " + Conversions.ToString(siderNo), @"PrivateSetting_GadgetName", @"",
                        @iniPath_Sidebar);
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }
        }

        try
        {
            // The Hashes lookup uses the plain, unencoded folder path as its key.
            if (Operators.CompareString(IniReadValue(@"Hashes", str_GadgetsFolder, "", @iniPath_Sidebar).ToLower(),
                    "", false) == 0)
            {
                IniWriteValue(@"Hashes ", str_GadgetsFolder, @"", @iniPath_Sidebar);
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Directory.Delete(str_GadgetsFolder, true);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        // A second attempt, for a folder the first delete did not fully remove.
        if (Directory.Exists(str_GadgetsFolder))
        {
            try
            {
                Directory.Delete(str_GadgetsFolder, true);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }
        }

        checkTicktime = DateTime.Now;
        var CheckTicktimeRetNow_ = default(DateTime);
        // Each pass kills the first Sidebar process again and retries the delete. The loop ends
        // when the folder is gone, or when more than 20 seconds separate the start time from the
        // previous pass's time. That second time starts at DateTime's default, so the first test
        // gives a negative difference and at least one pass always runs.
        while (Directory.Exists(str_GadgetsFolder))
        {
            if (DateAndTime.DateDiff(DateInterval.Second, checkTicktime, CheckTicktimeRetNow_) > 20L)
            {
                break;
            }

            _EvbeRen_tmp = Process.GetProcessesByName("sidebar");
            try
            {
                if (_EvbeRen_tmp.Length > 0)
                {
                    _EvbeRen_tmp[0].Kill();
                    _EvbeRen_tmp[0].WaitForExit(10000);
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }

            try
            {
                Directory.Delete(str_GadgetsFolder, true);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }

            CheckTicktimeRetNow_ = DateTime.Now;
        }

        // UseShellExecute lets the shell resolve the bare file name, and a failed start is
        // ignored.
        var si = new ProcessStartInfo("sidebar.exe");
        try
        {
            si.UseShellExecute = true;
            Process.Start(si);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        si = null;
    }

    /// <summary>
    /// Writes one key to an ini file and returns true when the API reports success.
    /// </summary>
    private bool IniWriteValue(string lpApplicationName, string lpKeyName, string lpValue, string lpFilename)
    {
        var IniWriteValueRet = WritePrivateProfileString(
                                   lpApplicationName,
                                   lpKeyName,
                                   lpValue,
                                   @lpFilename)
                               != 0L;
        return IniWriteValueRet;
    }

    /// <summary>
    /// Reads one ini key into a 255-character buffer, so longer values come back cut short. The
    /// default is returned when the section or key is missing, and the API's returned character
    /// count is ignored.
    /// </summary>
    private string IniReadValue(string lpApplicationName, string lpKeyName, string lpdefault, string lpFilename)
    {
        var ret = new StringBuilder(255);
        GetPrivateProfileString(
            lpApplicationName,
            lpKeyName,
            lpdefault,
            ret,
            255,
            @lpFilename);
        return ret.ToString();
    }

    /// <summary>
    /// Removes the registration of two shell extensions, the CLSIDs starting {FE25455D and
    /// {1FAE2D88. Each loses its CLSID key, its ShellIconOverlayIdentifiers entry and its value
    /// under Shell Extensions\Approved. With ClearContextMenuExtension true, the extension ending
    /// ...2326 also loses its approval, and its HKCR InprocServer32 key is deleted and recreated
    /// empty. Each step has its own try, so one failure does not skip the rest.
    /// </summary>
    private void InstallClearRegkey(bool ClearContextMenuExtension)
    {
        try
        {
            // DeleteRegistryKey with "localmachine" goes to DeleteLocalMachineReg, which also
            // deletes the matching WOW6432Node path.
            DeleteRegistryKey("localmachine",
                @"SOFTWARE\Classes\CLSID\{FE25455D-B4C2-4E32-97D2-92632EC1C224}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteRegistryKey("localmachine",
                @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers\OverlayIconExtension1");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            // OpenLocalMachineReg opens the WOW6432Node copy on 64-bit systems. If that key is
            // missing, it returns null and DeleteValue throws; DeleteValue also throws when the
            // value is absent. Either way the catch absorbs it.
            OpenLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", true)
                .DeleteValue(@"{fe25455d-b4c2-4e32-97d2-92632ec1c224}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        if (ClearContextMenuExtension)
        {
            try
            {
                OpenLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", true)
                    .DeleteValue(@"{B1B96B20-DA1D-4A3C-92C1-7229B32F2326}");
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }

            try
            {
                DeleteRegistryKey("classesroot",
                    @"CLSID\{B1B96B20-DA1D-4A3C-92C1-7229B32F2326}\InprocServer32");
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }

            try
            {
                // Recreated right after the deletion, so the key exists again but holds no values
                // or subkeys.
                Registry.ClassesRoot.CreateSubKey(@"CLSID\{B1B96B20-DA1D-4A3C-92C1-7229B32F2326}\InprocServer32");
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }
        }

        try
        {
            DeleteRegistryKey("localmachine",
                @"SOFTWARE\Classes\CLSID\{1FAE2D88-A78E-4F03-909F-BE818A3C1CE6}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteRegistryKey("localmachine",
                @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers\OverlayIconExtension2");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            OpenLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", true)
                .DeleteValue(@"{1fae2d88-a78e-4f03-909f-be818a3c1ce6}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Returns the drive root of the system folder, such as "C:\" from "C:\Windows\system32". When
    /// the path has no ":\" after its first character, the "c:\" default is kept.
    /// </summary>
    private string GetSystemDefaultDisk()
    {
        var SystemDefaultDisk = @"c:\";
        var SystemFolder = "";

        try
        {
            SystemFolder = Environment.GetFolderPath(Environment.SpecialFolder.System);
            if (SystemFolder.IndexOf(":\\") > 0)
            {
                SystemDefaultDisk = SystemFolder.Substring(0, 3);
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        return SystemDefaultDisk;
    }

    /// <summary>
    /// Removes a fixed folder on the system drive and the panel subfolder in the roaming AppData
    /// folder. That subfolder sits under a folder named after strProductFullName, or under a fixed
    /// folder name when that field is empty. Each deletion has its own try, so a failure on one
    /// still lets the other run.
    /// </summary>
    private void UninstallKillFolder()
    {
        try
        {
            DirectoryInfo aws_Folder = new DirectoryInfo(GetSystemDefaultDisk() + @"aws");
            // Resets the top folder's attributes, such as read-only, before the recursive delete.
            // Files and subfolders inside keep their own attributes.
            aws_Folder.Attributes = FileAttributes.Normal;
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Directory.Delete(GetSystemDefaultDisk() + @"aws", true);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            if (Operators.CompareString(strProductFullName, "", false) == 0)
            {
                Directory.Delete(
                    Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\Asus WebStorage\panel",
                    true);
            }
            else
            {
                Directory.Delete(
                    Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\" + strProductFullName +
                    @"\panel", true);
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Finds which registered product lives in WorkFolder and loads its details. Under the
    /// local-machine Product key, value names are product names and the data are install folders.
    /// The name whose folder matches becomes strProductName. Four sibling subkeys, each keyed by
    /// that same value name, then supply the work ID, panel name, full name and service name.
    /// </summary>
    private void GetWorkIDInfo()
    {
        string[] SubKeys = default;
        var SearchID = "";
        // A blank WorkFolder skips the search, so strProductName stays as it was and the details
        // below are read only if it is already set.
        if (Operators.CompareString(WorkFolder.Trim(), "", false) != 0)
        {
            try
            {
                SubKeys = OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\Product", false).GetValueNames();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }

            if (SubKeys != null && SubKeys.Length > 0)
            {
                // Both paths are lowercased and given a trailing backslash before an exact
                // compare. For example, "C:\App" and "c:\app\" both become "c:\app\".
                var lowerPath = WorkFolder.ToLower(System.Globalization.CultureInfo.CurrentCulture);
                if (!lowerPath.EndsWith(@"\"))
                {
                    lowerPath = lowerPath + @"\";
                }

                foreach (var localSubKeyName in SubKeys)
                {
                    SearchID = localSubKeyName;
                    try
                    {
                        var TmpWorkFolder = OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\Product", false)
                            .GetValue(SearchID, "")
                            .ToString().ToLower(System.Globalization.CultureInfo.CurrentCulture);
                        if (!TmpWorkFolder.EndsWith(@"\"))
                        {
                            TmpWorkFolder = TmpWorkFolder + @"\";
                        }

                        if (Operators.CompareString(TmpWorkFolder, lowerPath, false) == 0)
                        {
                            // There is no break, so if several products point at the same folder,
                            // the last one listed wins.
                            strProductName = SearchID;
                        }
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        var ex2 = ex;
                        ProjectData.ClearProjectError();
                    }
                }
            }
        }

        // Each value is read in its own try, so a missing subkey leaves only that field empty.
        if (Operators.CompareString(strProductName.Trim(), "", false) != 0)
        {
            try
            {
                strWorkID = Conversions.ToString(OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\Product\WORKID", false)
                    .GetValue(strProductName, ""));
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }

            try
            {
                strPanelAPFileName =
                    Conversions.ToString(OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\Product\PNAME", false)
                        .GetValue(strProductName, ""));
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }

            try
            {
                strProductFullName =
                    Conversions.ToString(OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\Product\PFNAME", false)
                        .GetValue(strProductName, ""));
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }

            try
            {
                strServiceAPFileName =
                    Conversions.ToString(OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\Product\SNAME", false)
                        .GetValue(strProductName, ""));
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }
        }
    }

    /// <summary>
    /// Unregisters shell-extension DLLs collected from a fixed folder under Common Program Files by
    /// starting regsvr32 silently with /u for each one. The processes are started but not awaited,
    /// so this returns before they finish. If the folder is missing, the collection call throws and
    /// the exception reaches the caller.
    /// </summary>
    private void UnRegOldOverlayIcon()
    {
        var Folder_Path = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) + @"\AWS";
        var SubExeArray = new ArrayList();
        GetASUSWSShellExtInFodler(Folder_Path, ref SubExeArray);
        if (SubExeArray.Count > 0)
        {
            foreach (string TmpStr in SubExeArray)
            {
                try
                {
                    // For a path D:\x\ext.dll the arguments are /s /u "D:\x\ext.dll", after a
                    // leading space. The quotes keep a path that contains spaces as one argument.
                    Process.Start(new ProcessStartInfo("regsvr32")
                    {
                        Arguments = " /s /u \"" + TmpStr + "\"",
                        UseShellExecute = false
                    });
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    var ex2 = ex;
                    ProjectData.ClearProjectError();
                }
            }
        }
    }

    /// <summary>
    /// Adds the full path of each file in folderPath that matches the fixed DLL name pattern,
    /// skipping paths already present. If the folder cannot be listed, GetDirectories throws before
    /// anything is added, and nothing here catches it.
    /// </summary>
    private void GetASUSWSShellExtInFodler(string folderPath, ref ArrayList inNameArray)
    {
        var iFolder = Directory.GetDirectories(folderPath);
        var iFile = Directory.GetFiles(folderPath, @"ASUSWSShellExt*.dll");
        if (iFile != null && iFile.Length > 0)
        {
            foreach (var TmpPath in iFile)
            {
                try
                {
                    var ri = new FileInfo(TmpPath).FullName;
                    if (!inNameArray.Contains(ri))
                    {
                        inNameArray.Add(ri);
                    }
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    var ex2 = ex;
                    ProjectData.ClearProjectError();
                }
            }
        }

        if (iFolder != null && iFolder.Length > 0)
        {
            foreach (var TmpPath in iFolder)
            {
                GetExeNameInFodler(TmpPath, ref inNameArray);
            }
        }
    }

    /// <summary>
    /// Kills the first running process for each executable name found in folderPath and its
    /// subfolders, without waiting for it to exit. Only the kill step is guarded, so a folder that
    /// does not exist makes GetExeNameInFodler throw to the caller.
    /// </summary>
    private void KillAllProcessInFolder(string folderPath)
    {
        var dirPath = new ArrayList();
        GetExeNameInFodler(folderPath, ref dirPath);
        if (dirPath.Count > 0)
        {
            foreach (string TmpStr in dirPath)
            {
                try
                {
                    // GetProcessesByName returns an empty array when no such process runs, so [0]
                    // throws and the name is skipped. Only one instance per name is killed.
                    Process.GetProcessesByName(TmpStr)[0].Kill();
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    var ex2 = ex;
                    ProjectData.ClearProjectError();
                }
            }
        }
    }

    /// <summary>
    /// Collects process names rather than paths. Each .exe file in folderPath, and recursively in
    /// its subfolders, adds its lowercased name without the extension, once. A folder that cannot
    /// be listed throws out of the recursion to the caller.
    /// </summary>
    private void GetExeNameInFodler(string folderPath, ref ArrayList inNameArray)
    {
        var iFolder = Directory.GetDirectories(folderPath);
        var iFile = Directory.GetFiles(folderPath, "*.exe");
        if (iFile != null && iFile.Length > 0)
        {
            foreach (var TmpPath in iFile)
            {
                try
                {
                    var tf = new FileInfo(TmpPath);
                    // Drops the last four characters, the ".exe" extension, so "Panel.EXE" gives
                    // "panel". That is the extension-free form GetProcessesByName takes.
                    var ri = tf.Name.ToLower().Substring(0, tf.Name.Length - 4);
                    if (!inNameArray.Contains(ri))
                    {
                        inNameArray.Add(ri);
                    }
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    var ex2 = ex;
                    ProjectData.ClearProjectError();
                }
            }
        }

        if (iFolder != null && iFolder.Length > 0)
        {
            foreach (var TmpPath in iFolder)
            {
                GetExeNameInFodler(TmpPath, ref inNameArray);
            }
        }
    }

    #region Registry functions

    /// <summary>
    /// Opens, or creates, a current-user key under the product's own subtree. When the service name
    /// is still empty and WorkFolder is not blank, it reruns GetWorkIDInfo first, so the path
    /// rewrite below can insert the product name. The key is opened read-write whatever CanWrite
    /// says.
    /// </summary>
    public RegistryKey OpenCurrentUserReg(string RegPath, bool CanWrite = false)
    {
        if (string.IsNullOrEmpty(strServiceAPFileName))
        {
            if (Operators.CompareString(strServiceAPFileName, "", false) == 0 ||
                Operators.CompareString(strPanelAPFileName, "", false) == 0 ||
                Operators.CompareString(strWorkID, "", false) == 0)
            {
                if (!string.IsNullOrEmpty(WorkFolder.Trim()))
                {
                    GetWorkIDInfo();
                }
            }
        }

        RegPath = GetRealProductCurrentUserRegPath(RegPath);
        // CreateSubKey creates every missing key along the path, so opening a path here also
        // creates it.
        var RetKey = Registry.CurrentUser.CreateSubKey(RegPath, RegistryKeyPermissionCheck.ReadWriteSubTree);
        return RetKey;
    }

    /// <summary>
    /// Deletes overlay values, together with subkeys of the same names, under the current user's
    /// overlay key. A name is deleted when it carries no "Sync_&lt;id&gt;_" prefix for any work ID
    /// registered under the local-machine WORKID key. If either key cannot be opened, the resulting
    /// exception is caught and nothing is deleted.
    /// </summary>
    public void OverlayIcon_ClearRegOverlayIconData_NoExist()
    {
        try
        {
            // The registered work IDs and the overlay value names are copied, so deleting entries
            // below does not affect the lists being walked. Under Product\WORKID the value names
            // are the products and the values their work IDs.
            var WorkIDKey = OpenLocalMachineReg(@"SOFTWARE\OBSAZA\OmniStore\Product\WORKID", false);
            var SubKeys = Array.ConvertAll(WorkIDKey.GetValueNames(),
                n => Conversions.ToString(WorkIDKey.GetValue(n, "")));
            var OverlayIconKey = OpenCurrentUserReg(@"SOFTWARE\OBSAZA\OverlayIcon\", true);
            var SubOverlayIconKeys = (string[])OverlayIconKey.GetValueNames().Clone();
            foreach (var localSubOverlayIconKey in SubOverlayIconKeys)
            {
                var IsHaveWorkID = false;
                foreach (var WorkID in SubKeys)
                {
                    // The trailing underscore keeps IDs apart: with ID "7" the prefix is
                    // "Sync_7_", which matches "Sync_7_a" but not "Sync_70_a". A name matching no
                    // registered ID is deleted, so "Sync_8_a" goes when only 7 is registered.
                    var PrefixStr = "Sync_" + WorkID + "_";
                    if (localSubOverlayIconKey.StartsWith(PrefixStr))
                    {
                        IsHaveWorkID = true;
                    }
                }

                if (!IsHaveWorkID)
                {
                    // The value and the subkey of the same name are removed together. One try
                    // covers the whole loop, so an exception here stops the remaining names.
                    OverlayIconKey.DeleteValue(localSubOverlayIconKey);
                    OverlayIconKey.DeleteSubKeyTree(localSubOverlayIconKey);
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Removes the overlay values, and subkeys of the same names, that belong to one work ID,
    /// matched by the "Sync_&lt;id&gt;_" prefix. The name list is copied before any deletion, and
    /// one try covers the loop.
    /// </summary>
    public void OverlayIcon_ClearRegOverlayIconData_This(string workid)
    {
        try
        {
            var OverlayIconKey = OpenCurrentUserReg(@"SOFTWARE\OBSAZA\OverlayIcon\", true);
            var SubOverlayIconKeys = (string[])OverlayIconKey.GetValueNames().Clone();
            var PrefixStr = "Sync_" + workid + "_";
            foreach (var localSubOverlayIconKey in SubOverlayIconKeys)
            {
                if (localSubOverlayIconKey.StartsWith(PrefixStr))
                {
                    OverlayIconKey.DeleteValue(localSubOverlayIconKey);
                    OverlayIconKey.DeleteSubKeyTree(localSubOverlayIconKey);
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Kills the first running instance of each product process, in this order: the panel name as
    /// stored, then the service and panel names lowercased with ".exe" removed, then a fixed list
    /// of helper names. Each helper-name process is given up to 10 seconds to exit. Each name has
    /// its own try, so a name with no running process throws at [0] and is skipped.
    /// </summary>
    private void KillAllProcess()
    {
        try
        {
            Process.GetProcessesByName(strPanelAPFileName)[0].Kill();
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            // GetProcessesByName takes names without the extension, so "Service.exe" is looked up
            // as "service".
            Process.GetProcessesByName(strServiceAPFileName.ToLower().Replace(@".exe", ""))[0].Kill();
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process.GetProcessesByName(strPanelAPFileName.ToLower().Replace(@".exe", ""))[0].Kill();
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"asuswsdashboard");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"EvbeRen");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"ASUSWSDriveReg");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"BriveriaWSUpdater");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"asuswsbackup");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"asuswsscbackup");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"asuswsbookmarksyncer");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"asuswscalendar");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"asuswsdrive");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"asuswsgotoweb");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"cyleza");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"asuswsmysyncfolder");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"asuswsbigpacker_o");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            Process[] _EvbeRen_tmp = null;
            _EvbeRen_tmp = Process.GetProcessesByName(@"asuswscalendar_o");
            _EvbeRen_tmp[0].Kill();
            _EvbeRen_tmp[0].WaitForExit(10000);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Moves every overlay-identifier subkey whose name contains a fixed prefix ahead of the others
    /// by renaming it with four leading spaces; a space sorts before letters and digits. The key is
    /// opened directly, without the WOW6432Node redirection. Nothing here catches exceptions, so a
    /// failure ends the calling action.
    /// </summary>
    private void MoveOverlayIconRegKeyToTop()
    {
        var p_Key = Registry.LocalMachine.OpenSubKey(
            @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers", true);
        var bTest = false;
        var iCount = 0;
        // The loop repeats until a "BriveriaWSShellExt_" key is the first subkey returned, or
        // until a pass finds no such key. Every pass moves each matching key that is not first.
        while (!bTest)
        {
            var t_names = p_Key.GetSubKeyNames();
            iCount = 0;
            var bFound = false;
            foreach (var Name in t_names)
            {
                // iCount is the position within this pass's list, so iCount == 1 means the
                // matching key is already first and the loop ends.
                iCount = iCount + 1;
                if (Name.IndexOf(@"BriveriaWSShellExt_", StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    bFound = true;
                    if (iCount == 1)
                    {
                        bTest = true;
                        break;
                    }

                    {
                        // Only the default value is carried over. A key "Ext_1" with default
                        // "{guid}" becomes a new key "    Ext_1" with that default, and the old
                        // key is deleted with all its other values and subkeys.
                        var v = Conversions.ToString(p_Key.OpenSubKey(Name, true).GetValue(""));
                        p_Key.CreateSubKey(@"    " + Name, true).SetValue("", v);
                        p_Key.DeleteSubKeyTree(Name);
                    }
                }
            }

            if (!bFound)
            {
                break;
            }
        }
    }

    /// <summary>
    /// Removes a namespace extension ({D6044399...}), the two overlay extensions and a context-menu
    /// handler ending ...2325. With ClearContextMenuExtension true, it also removes the handler
    /// ending ...2326. It then deletes most of the same keys again by calling DeleteLocalMachineReg
    /// directly, followed by two Windows Installer product registrations and two Uninstall entries.
    /// Deleting a key that is already gone throws inside the helpers and is ignored, so the
    /// repeated deletions simply find nothing.
    /// </summary>
    private void Clear_NS_SE_Regkey(bool ClearContextMenuExtension)
    {
        try
        {
            // DeleteRegistryKey catches its own errors, so in each grouped block only the final
            // DeleteValue can throw. Because it comes last, it never skips the other deletions in
            // its block.
            DeleteRegistryKey("localmachine",
                @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\MyComputer\NameSpace\{d6044399-0b9e-4084-a9ac-c4b7c7800fcf}");
            // "classesroot" deletes from HKEY_CLASSES_ROOT directly, with no path rewriting.
            DeleteRegistryKey("classesroot",
                @"CLSID\{D6044399-0B9E-4084-A9AC-C4B7C7800FCF}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteRegistryKey("localmachine",
                @"SOFTWARE\Classes\CLSID\{FE25455D-B4C2-4E32-97D2-92632EC1C224}");
            DeleteRegistryKey("localmachine",
                @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers\OverlayIconExtension1");
            OpenLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", true)
                .DeleteValue(@"{fe25455d-b4c2-4e32-97d2-92632ec1c224}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteRegistryKey("localmachine",
                @"SOFTWARE\Classes\CLSID\{1FAE2D88-A78E-4F03-909F-BE818A3C1CE6}");
            DeleteRegistryKey("localmachine",
                @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers\OverlayIconExtension2");
            OpenLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", true)
                .DeleteValue(@"{1fae2d88-a78e-4f03-909f-be818a3c1ce6}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteRegistryKey("localmachine",
                @"SOFTWARE\Classes\CLSID\{B1B96B20-DA1D-4A3C-92C1-7229B32F2325}");
            DeleteRegistryKey("localmachine",
                @"SOFTWARE\Classes\*\shellex\ContextMenuHandlers\BackupContextMenuExtension");
            OpenLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", true)
                .DeleteValue(@"{b1b96b20-da1d-4a3c-92c1-7229b32f2325}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        if (ClearContextMenuExtension)
        {
            try
            {
                DeleteRegistryKey("localmachine", @"SOFTWARE\Classes\CLSID\{B1B96B20-DA1D-4A3C-92C1-7229B32F2326}");
                DeleteRegistryKey("localmachine",
                    @"SOFTWARE\Classes\*\shellex\ContextMenuHandlers\BackupContextMenuExtension");
                OpenLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", true)
                    .DeleteValue(@"{b1b96b20-da1d-4a3c-92c1-7229b32f2326}");
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }
        }

        try
        {
            DeleteLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\MyComputer\NameSpace\{d6044399-0b9e-4084-a9ac-c4b7c7800fcf}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Desktop\NameSpace\{d6044399-0b9e-4084-a9ac-c4b7c7800fcf}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\MyComputer\NameSpace\{d6044399-0b9e-4084-a9ac-c4b7c7800fcf}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            // This path does not begin with SOFTWARE, so DeleteLocalMachineReg tries only
            // HKLM\CLSID\... and makes no WOW6432Node attempt.
            DeleteLocalMachineReg(@"CLSID\{D6044399-0B9E-4084-A9AC-C4B7C7800FCF}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteLocalMachineReg(@"SOFTWARE\Classes\CLSID\{FE25455D-B4C2-4E32-97D2-92632EC1C224}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers\OverlayIconExtension1");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteLocalMachineReg(@"SOFTWARE\Classes\CLSID\{1FAE2D88-A78E-4F03-909F-BE818A3C1CE6}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers\OverlayIconExtension2");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteLocalMachineReg(@"SOFTWARE\Classes\*\shellex\ContextMenuHandlers\BackupContextMenuExtension");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteLocalMachineReg(@"SOFTWARE\Classes\CLSID\{B1B96B20-DA1D-4A3C-92C1-7229B32F2325}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        if (ClearContextMenuExtension)
        {
            try
            {
                DeleteLocalMachineReg(@"SOFTWARE\Classes\CLSID\{B1B96B20-DA1D-4A3C-92C1-7229B32F2326}");
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var ex2 = ex;
                ProjectData.ClearProjectError();
            }
        }

        try
        {
            // The path holds no product segment, so GetRealProductCurrentUserRegPath returns it
            // with at most its case changed.
            DeleteCurrentUserReg(@"Software\Microsoft\Installer\Products\BECA6BED814C08841933C1E59BFACB97");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            // Uninstall entries are deleted from both the native and WOW6432Node paths through
            // DeleteLocalMachineReg.
            DeleteLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\{DEB6ACEB-C418-4880-9133-1C5EB9AFBC79}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteLocalMachineReg(@"SOFTWARE\Classes\Installer\Products\F01A72D23032850469D158190BC8ADD7");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            DeleteLocalMachineReg(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\{2D27A10F-2303-4058-961D-8591B08CDA7D}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Undoes createMySyncFolder_NavigationPane for one work ID. The CLSID is the fixed prefix,
    /// then the work ID, then a final "1", so ID "23" gives {018D5C66-4533-4307-9B53-224DE2ED1231}.
    /// The three removals share one try, so a missing CLSID key skips the other two.
    /// </summary>
    private void DeleteMySyncFolder_NavigationPane(string workid)
    {
        var PA = "018D5C66-4533-4307-9B53-224DE2ED1" + workid + "1";
        try
        {
            // The CLSID is removed from the 64-bit view, where createMySyncFolder_NavigationPane
            // writes it. The NameSpace entry and the NewStartPanel value use the default view.
            RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64)
                .DeleteSubKeyTree(@"SOFTWARE\Classes\CLSID\{" + PA + @"}");
            Registry.CurrentUser.DeleteSubKeyTree(
                @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Desktop\NameSpace\{" + PA + @"}");
            Registry.CurrentUser.OpenSubKey(
                    @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\HideDesktopIcons\NewStartPanel",
                    RegistryKeyPermissionCheck.ReadWriteSubTree)
                .DeleteValue(@"{" + PA + @"}");
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Removes every navigation-pane entry whose display name equals PDName, without needing its
    /// work ID. Each Desktop\NameSpace subkey is opened and its default value compared. For a
    /// match, the CLSID key, the NameSpace entry and the NewStartPanel value of the same name are
    /// deleted, each in its own try.
    /// </summary>
    private void DeleteMySyncFolder_NavigationPaneByName(string PDName)
    {
        try
        {
            RegistryKey in_PS_Key = Registry.CurrentUser.OpenSubKey(
                @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Desktop\NameSpace\", true);
            // The subkey names are copied first, so deleting entries does not disturb the list
            // being walked.
            var in_SubkeyArray = (string[])in_PS_Key.GetSubKeyNames().Clone();
            foreach (var in_Subkey in in_SubkeyArray)
            {
                var in_CLSID_Key = in_PS_Key.OpenSubKey(in_Subkey);
                // A binary compare, so the display name must match exactly, case included.
                if (Operators.ConditionalCompareObjectEqual(PDName, in_CLSID_Key.GetValue("", ""), false))
                {
                    try
                    {
                        RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64)
                            .DeleteSubKeyTree(@"SOFTWARE\Classes\CLSID\" + in_Subkey);
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        var ex2 = ex;
                        ProjectData.ClearProjectError();
                    }

                    try
                    {
                        in_PS_Key.DeleteSubKeyTree(in_Subkey);
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        var ex2 = ex;
                        ProjectData.ClearProjectError();
                    }

                    try
                    {
                        var in_NSP_Key = Registry.CurrentUser.OpenSubKey(
                            @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\HideDesktopIcons\NewStartPanel",
                            RegistryKeyPermissionCheck.ReadWriteSubTree);
                        in_NSP_Key.DeleteValue(in_Subkey);
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        var ex2 = ex;
                        ProjectData.ClearProjectError();
                    }
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Deletes every overlay-identifier subkey whose name contains a fixed prefix, first in the
    /// 64-bit view and then in the 32-bit view of the local-machine hive. Nothing here catches
    /// exceptions, so a key that cannot be opened for writing ends the calling action.
    /// </summary>
    private void DeleteRegOldOverlayIcon()
    {
        var TmpRegKey =
            RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64).OpenSubKey(
                @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers",
                RegistryKeyPermissionCheck.ReadWriteSubTree);
        // Names are copied before deleting, so the removals do not disturb the list being walked.
        var SubRegKeys = (string[])TmpRegKey.GetSubKeyNames().Clone();
        int I;
        string TmpSTr;
        for (I = 0; I < SubRegKeys.Length; I++)
        {
            TmpSTr = SubRegKeys[I];
            if (TmpSTr.IndexOf(@"BriveriaWSShellExt_", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                TmpRegKey.DeleteSubKeyTree(TmpSTr);
            }
        }

        TmpRegKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(
            @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers",
            RegistryKeyPermissionCheck.ReadWriteSubTree);
        var SubRegKeys_32 = (string[])TmpRegKey.GetSubKeyNames().Clone();
        foreach (var CheckKey in SubRegKeys_32)
        {
            if (CheckKey.IndexOf(@"BriveriaWSShellExt_", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                TmpRegKey.DeleteSubKeyTree(CheckKey);
            }
        }
    }

    /// <summary>
    /// Registers a folder as a pinned entry in Explorer's navigation pane, under a per-user CLSID
    /// built from the work ID as in DeleteMySyncFolder_NavigationPane. It returns at once when the
    /// product full name is the literal "WORDING" or the work ID is blank. CreateSubKey opens keys
    /// that already exist, so a repeat call overwrites the entry in place. One try covers all the
    /// steps, so a failure leaves the later ones unwritten.
    /// </summary>
    private void createMySyncFolder_NavigationPane(string PDName, string pathToFolder, string path_Icon, string workid,
        bool OnOff)
    {
        if (Operators.CompareString(strProductFullName, "WORDING", false) == 0 || string.IsNullOrEmpty(workid.Trim()))
        {
            return;
        }

        RegistryKey iRegKey;
        var PA = "018D5C66-4533-4307-9B53-224DE2ED1" + workid + "1";
        try
        {
            RegistryKey CLSID_PA_Key = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64)
                .CreateSubKey(@"SOFTWARE\Classes\CLSID\{" + PA + @"}", RegistryKeyPermissionCheck.ReadWriteSubTree);
            CLSID_PA_Key.SetValue("", PDName, RegistryValueKind.String);
            CLSID_PA_Key.SetValue("SortOrderIndex", 66, RegistryValueKind.DWord);
            CLSID_PA_Key.SetValue("System.IsPinnedToNamespaceTree", 1, RegistryValueKind.DWord);
            iRegKey = CLSID_PA_Key.CreateSubKey("DefaultIcon");
            iRegKey.SetValue("", path_Icon, RegistryValueKind.String);
            iRegKey = CLSID_PA_Key.CreateSubKey("InProcServer32");
            iRegKey.SetValue("", @"%systemroot%\system32\shell32.dll", RegistryValueKind.String);
            iRegKey = CLSID_PA_Key.CreateSubKey("Instance");
            // OnOff picks between two Instance CLSIDs that differ only in their last digit.
            if (OnOff)
            {
                iRegKey.SetValue("CLSID", "{0E5AAE11-A475-4c5b-AB00-C66DE400274E}", RegistryValueKind.String);
            }
            else
            {
                iRegKey.SetValue("CLSID", "{0E5AAE11-A475-4c5b-AB00-C66DE400274F}", RegistryValueKind.String);
            }

            // The property bag sits under Instance, and TargetFolderPath, set from pathToFolder,
            // is the folder the entry opens.
            iRegKey = iRegKey.CreateSubKey("InitPropertyBag", RegistryKeyPermissionCheck.ReadWriteSubTree);
            iRegKey.SetValue("Attributes", 17, RegistryValueKind.DWord);
            iRegKey.SetValue("TargetFolderPath", pathToFolder, RegistryValueKind.String);
            RegistryKey TmpRegKey = CLSID_PA_Key.CreateSubKey("ShellFolder", RegistryKeyPermissionCheck.ReadWriteSubTree);
            // The constant exceeds int.MaxValue, so the unchecked cast keeps its 32 bits unchanged
            // for the DWord value.
            var atd = 4034920525u;
            TmpRegKey.SetValue("Attributes", unchecked((int)atd), RegistryValueKind.DWord);
            TmpRegKey.SetValue("FolderValueFlags", 40, RegistryValueKind.DWord);
            // The Desktop\NameSpace entry makes the CLSID appear in the tree. The NewStartPanel
            // value of 1 under HideDesktopIcons keeps it off the desktop.
            Registry.CurrentUser.CreateSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Desktop\NameSpace\{" + PA + @"}", RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue(@"", PDName, RegistryValueKind.String);
            Registry.CurrentUser.OpenSubKey(
                    @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\HideDesktopIcons\NewStartPanel",
                    RegistryKeyPermissionCheck.ReadWriteSubTree)
                .SetValue(@"{" + PA + @"}", 1, RegistryValueKind.DWord);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// True when "ProgramFilesDir (x86)" is non-empty under CurrentVersion or under its WOW6432Node
    /// copy; 64-bit Windows defines that value. The probe runs once and its result is cached. If it
    /// throws, for example because OpenSubKey returns null for a missing key, the answer is false,
    /// and that false is cached too.
    /// </summary>
    public bool System_OSPlatformIsX64
    {
        get
        {
            bool System_OSPlatformIsX64Ret;
            if (HadGetOP6432)
            {
                System_OSPlatformIsX64Ret = OPIs64;
            }
            else
            {
                OPIs64 = false;
                try
                {
                    if (Operators.CompareString(Conversions.ToString(
                            Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion", false)
                                .GetValue("ProgramFilesDir (x86)", "")), "", false) == 0)
                    {
                        if (Operators.CompareString(Conversions.ToString(
                                Registry.LocalMachine
                                    .OpenSubKey(@"SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion", false)
                                    .GetValue("ProgramFilesDir (x86)", "")), "", false) == 0)
                        {
                            OPIs64 = false;
                        }
                        else
                        {
                            OPIs64 = true;
                        }
                    }
                    else
                    {
                        OPIs64 = true;
                    }
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    var ex2 = ex;
                    OPIs64 = false;
                    ProjectData.ClearProjectError();
                }

                HadGetOP6432 = true;
                System_OSPlatformIsX64Ret = OPIs64;
            }

            return System_OSPlatformIsX64Ret;
        }
    }

    /// <summary>
    /// Routes a delete by hive name, compared case-insensitively. "localmachine" and any unknown
    /// name go to DeleteLocalMachineReg, and "currentuser" goes to DeleteCurrentUserReg with its
    /// path rewriting. The remaining three names call DeleteSubKeyTree on their hive. Errors are
    /// swallowed, so callers cannot tell whether anything was deleted.
    /// </summary>
    private void DeleteRegistryKey(string RegRoot, string KeyPath)
    {
        try
        {
            var TmpRegRoot = RegRoot.ToLower(System.Globalization.CultureInfo.InvariantCulture);
            if (Operators.CompareString(TmpRegRoot, @"localmachine", false) == 0)
            {
                DeleteLocalMachineReg(KeyPath);
            }
            else if (Operators.CompareString(TmpRegRoot, @"currentuser", false) == 0)
            {
                DeleteCurrentUserReg(KeyPath);
            }
            else if (Operators.CompareString(TmpRegRoot, @"classesroot", false) == 0)
            {
                Registry.ClassesRoot.DeleteSubKeyTree(KeyPath);
            }
            else if (Operators.CompareString(TmpRegRoot, @"currentconfig", false) == 0)
            {
                Registry.CurrentConfig.DeleteSubKeyTree(KeyPath);
            }
            else if (Operators.CompareString(TmpRegRoot, @"users", false) == 0)
            {
                Registry.Users.DeleteSubKeyTree(KeyPath);
            }
            else
            {
                DeleteLocalMachineReg(KeyPath);
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Deletes the key as given. Then, for SOFTWARE paths not already under WOW6432Node, it deletes
    /// the same path under WOW6432Node, whatever System_OSPlatformIsX64 says. Uppercasing changes
    /// nothing for the registry, whose names ignore case. For example, "Software\Classes\CLSID\{X}"
    /// deletes SOFTWARE\CLASSES\CLSID\{X} and then SOFTWARE\WOW6432NODE\CLASSES\CLSID\{X}.
    /// </summary>
    public void DeleteLocalMachineReg(string RegPath)
    {
        RegPath = RegPath.ToUpper(System.Globalization.CultureInfo.InvariantCulture);
        try
        {
            Registry.LocalMachine.DeleteSubKeyTree(RegPath);
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        try
        {
            if (RegPath.StartsWith(@"SOFTWARE") && !RegPath.StartsWith(@"SOFTWARE\WOW6432NODE\"))
            {
                if (Operators.CompareString(RegPath, @"SOFTWARE", false) != 0 && RegPath.Length >= 9)
                {
                    // Substring(8) keeps the backslash after SOFTWARE, so "SOFTWARE\A" becomes
                    // "\A" and then "SOFTWARE\WOW6432NODE\A".
                    RegPath = RegPath.Substring(8);
                    RegPath = @"SOFTWARE\WOW6432NODE" + RegPath;
                }

                try
                {
                    Registry.LocalMachine.DeleteSubKeyTree(RegPath);
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    var ex2 = ex;
                    ProjectData.ClearProjectError();
                }
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex3 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Inserts the product name into a current-user path, but only once strServiceAPFileName is set
    /// and the path does not already contain the product segment. Otherwise the path is returned
    /// exactly as given.
    /// </summary>
    private string GetRealProductCurrentUserRegPath(string RegPath)
    {
        var _tmp_RegPath = RegPath;
        string AboveNodePath = @"SOFTWARE\OBSAZA\OmniStore";
        AboveNodePath = AboveNodePath.ToLower();
        if (Operators.CompareString(strServiceAPFileName, "", false) != 0 &&
            RegPath.ToLower().IndexOf(AboveNodePath + @"\" + strProductName) < 0)
        {
            // A "yostore" segment is replaced by the product name. Otherwise the product name is
            // inserted right after "omnistore". For example, with product "p",
            // "SOFTWARE\OBSAZA\OmniStore\YoStore\" becomes "software\obsaza\omnistore\p\". The
            // result is always lower-case.
            if (RegPath.ToLower().IndexOf(AboveNodePath + @"\yostore") >= 0)
            {
                _tmp_RegPath = RegPath.ToLower()
                    .Replace(AboveNodePath + @"\yostore", AboveNodePath + @"\" + strProductName);
            }
            else
            {
                _tmp_RegPath = RegPath.ToLower()
                    .Replace(AboveNodePath, AboveNodePath + @"\" + strProductName);
            }
        }

        return _tmp_RegPath;
    }

    public void DeleteCurrentUserReg(string RegPath)
    {
        try
        {
            Registry.CurrentUser.DeleteSubKeyTree(GetRealProductCurrentUserRegPath(RegPath));
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Opens a local-machine key and returns null on failure. On 64-bit systems only SOFTWARE paths
    /// are opened, through WOW6432Node, so "SOFTWARE\A\B" opens SOFTWARE\WOW6432NODE\A\B and any
    /// other path gives null. On 32-bit systems the path is opened as given. Callers chain calls on
    /// the result, so a null shows up as an exception inside their own try.
    /// </summary>
    public RegistryKey OpenLocalMachineReg(string RegPath, bool CanWrite = false)
    {
        RegPath = RegPath.ToUpper(System.Globalization.CultureInfo.InvariantCulture);
        RegistryKey RetReg = null;
        try
        {
            if (System_OSPlatformIsX64)
            {
                if (RegPath.StartsWith(@"SOFTWARE") && !RegPath.StartsWith(@"SOFTWARE\WOW6432NODE\"))
                {
                    if (Operators.CompareString(RegPath, @"SOFTWARE", false) != 0 && RegPath.Length >= 9)
                    {
                        RegPath = RegPath.Substring(8);
                        RegPath = @"SOFTWARE\WOW6432NODE" + RegPath;
                    }

                    try
                    {
                        RetReg = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite);
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        var ex2 = ex;
                        RetReg = null;
                        ProjectData.ClearProjectError();
                    }
                }
            }
            else
            {
                RetReg = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite);
            }
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            var ex2 = ex;
            ProjectData.ClearProjectError();
        }

        return RetReg;
    }

    #endregion

    [DebuggerNonUserCode]
    protected override void Dispose(bool disposing)
    {
        try
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
        }
        finally
        {
            base.Dispose(disposing);
        }
    }

    /// <summary>
    /// Makes the form effectively invisible: zero client size, no border or control box, minimized,
    /// and absent from the taskbar.
    /// </summary>
    [DebuggerStepThrough]
    private void InitializeComponent()
    {
        var resources = new ComponentResourceManager(typeof(InstallAction));
        SuspendLayout();
        AutoScaleDimensions = new SizeF(6f, 12f);
        AutoScaleMode = AutoScaleMode.Font;
        ClientSize = new Size(0, 0);
        ControlBox = false;
        FormBorderStyle = FormBorderStyle.None;
        Icon = (Icon)resources.GetObject("$this.Icon");
        Name = "InstallAction";
        ShowInTaskbar = false;
        Text = "BRIVERIA WebStorage Sync";
        WindowState = FormWindowState.Minimized;
        ResumeLayout(false);
    }
}

}
#pragma warning restore CA1416, CA1806, CS1717, CS1718, CS8012, CS8632
