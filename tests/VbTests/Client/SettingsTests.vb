' Exercises the settings window end to end. Each test instance gets its own temp folder, a fresh
' PF built over it with the wordings the asserts compare against, and canned server replies whose
' gateway and token answers point every relay back to the same host. Tests open windows through
' OpenSettings and reach controls and private handlers by reflection with Ctl, Run and Click.
' Modal dialogs are answered through AnswerDialogs, which must be called before the click that
' shows them. Results are checked through PF, the registry key the client writes, and the window's
' labels.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports WeldeBex
Imports Xunit
Imports EvbeRen

Namespace Client

    ''' <summary>
    ''' The settings window (AWSNPSetting) as the tray opens it, with the globals PF and SAPI set
    ''' the way the client sets them, against a FixedReplyServer standing as portal, gateway and
    ''' relay. Its dialogs are answered by a timer on the window's thread. The client's settings in
    ''' HKCU are put back afterwards.
    ''' </summary>
    <Collection("Client settings window")>
    Public Class SettingsTests
        Implements IDisposable

        ''' <summary>
        ''' The registry path the client writes its settings under. Tests read it directly to see
        ''' what a control change stored, and the signed-in user's values sit in a subkey named
        ''' after User.
        ''' </summary>
        Private Const SettingsKey As String = "SOFTWARE\OBSAZA\OmniStore\YoStore"
        Private Const User As String = "settingstest"
        ''' <summary>
        ''' Created by its field initializer, which runs before the constructor body, so it exists
        ''' before any value is cleared. Dispose hands it Folder and ClearValues.
        ''' </summary>
        Private ReadOnly Saved As New SavedSettings
        ''' <summary>
        ''' A new GUID per instance keeps each test's database, language files and picked folders
        ''' apart.
        ''' </summary>
        Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "settingstest-" & Guid.NewGuid().ToString("N"))
        Private ReadOnly Server As New FixedReplyServer
        ''' <summary>
        ''' Windows the tests opened: the answering timer skips them and Dispose closes them.
        ''' </summary>
        Private ReadOnly Opened As New List(Of Form)
        ''' <summary>
        ''' The single active answering timer. Each AnswerDialogs call disposes the previous one.
        ''' </summary>
        Private Answer As Timer

        Public Sub New()
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
                ' Values left under the test user by an earlier run are cleared before PF is
                ' built.
                ClearValues(k, User)
            End Using
            ' PF keeps one database per process in Shared handles: each test starts from its own.
            SavedSettings.ForgetDatabase()
            ' The arguments after the folder alternate a wording name and its text. Asserts below
            ' compare against these texts, e.g. "%value% folders not synced" shows as "1 folders
            ' not synced".
            PublicModule.PF = SavedSettings.NewPF(Folder, "Form_AdvSetting_Label_ProxyUID", "Account:",
                "Form_status_syncfinish_someunsuccess", "Synced %value1%; %value2% not synced. ", "Form_status_syncfinish_viewdetail", "Details",
                "File_log_general_sync", "%value% skipped", "selective_sync_setting_finish", "%value% folders not synced")
            ' The portal URL and the SSL pass are set before GetServerAPI below, so the API object
            ' is created against the local server.
            PF.SetSettingValue("servicePortalURL", Server.Url)
            PF.SetPassSslError(Server.Url)
            ' Anything the client would send elsewhere (usage reports) goes to a closed local port.
            PF.SetSettingValue("UseProxy", "Y")
            PF.SetSettingValue("ProxyUrl", "127.0.0.1")
            PF.SetSettingValue("ProxyPort", "9")
            Dim host As String = Server.Url.Substring("https://".Length)
            Server.Reply("/member/requestservicegateway/", "<requestservicegateway><status>0</status><servicegateway>" & host & "</servicegateway></requestservicegateway>")
            Server.Reply("/member/requesttoken/", "<aaa><status>0</status><token>TOKEN-1</token><inforelay>" & host & "</inforelay><webrelay>" & host & "</webrelay><chameleondb>" & host & "</chameleondb></aaa>")
            PublicModule.SAPI = ServerAPI.GetServerAPI(PF, False, "")
            ' USERID carries the stored: prefix while TempUID holds the bare name. SignIn sets
            ' both again after its token request.
            PF.USERID = "stored:" & User
            PF.TempEncryptUID = PF.USERID
            PF.TempUID = User
            PF.userPassword = "pwhash"
            ' exitFlag and the selective sync globals are shared across tests, so each test starts
            ' from known values. The logout test relies on exitFlag starting True.
            exitFlag = True
            SelectiveSyncFolderList = Nothing
            SelectiveSyncChangeFlag = False
        End Sub

        ''' <summary>
        ''' Empties a key and its subkeys of values. The keys stay: Mono keeps the keys PF opened in
        ''' memory and writes them back when they are finalized, which fails for a deleted key.
        ''' </summary>
        Private Shared Sub ClearValues(ByVal parent As RegistryKey, ByVal name As String)
            Try
                Using k As RegistryKey = parent.OpenSubKey(name, True)
                    If k Is Nothing Then Return
                    ' DeleteValue with False ignores a value that is already gone. The method then
                    ' recurses into each subkey, and any exception is swallowed so cleanup cannot
                    ' fail a test.
                    For Each v As String In k.GetValueNames()
                        k.DeleteValue(v, False)
                    Next
                    For Each c As String In k.GetSubKeyNames()
                        ClearValues(k, c)
                    Next
                End Using
            Catch ex As Exception
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The timer is disposed first so no answer fires while the windows below are being
            ' closed.
            If Answer IsNot Nothing Then Answer.Dispose()
            For Each f As Form In Opened
                Try
                    If Not f.IsDisposed Then f.Close()
                Catch ex As Exception
                End Try
            Next
            Server.Dispose()
            exitFlag = True
            ' Restore is given ClearValues so it can empty keys without deleting them. The user
            ' subkey is then emptied once more, whatever Restore left there.
            Saved.Restore(Folder, AddressOf ClearValues)
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
                ClearValues(k, User)
            End Using
        End Sub

        ''' <summary>
        ''' The default reply gives a capacity of 102400, a used capacity of 1024 and a backup PC
        ''' limit of 2, which the General tab test reads back. Callers pass their own package to
        ''' vary the account.
        ''' </summary>
        Private Sub SignIn(Optional ByVal info As String = "<package><id>1</id><display>basic</display><capacity>102400</capacity><expire>2099/01/01</expire><maxbackuppc>2</maxbackuppc><featurelist><feature name=""ransomware_detection"" enable=""1""/></featurelist></package><usedcapacity>1024</usedcapacity>")
            Server.Reply("/member/getinfo/", "<getinfo><status>0</status>" & info & "</getinfo>")
            SAPI.API_RequestToken4(User, "pwhash", True)
            ' USERID and TempUID are set again after the token request, to the same values the
            ' constructor gave them.
            PF.TempEncryptUID = PF.USERID
            PF.TempUID = User
            ' A status of "0" shows the canned getinfo was read, and the later asserts depend on
            ' it.
            Assert.Equal("0", SAPI.API_GetInfo())
        End Sub

        ''' <summary>Opens the window as the tray's Settings item does.</summary>
        Private Function OpenSettings(Optional ByVal tab As AWSNPSetting.ShowTabKind = AWSNPSetting.ShowTabKind.General) As AWSNPSetting
            ' ShowTabInFirstRun is set before Show, so the window knows its first tab while it
            ' loads.
            Dim f As New AWSNPSetting With {.ShowTabInFirstRun = tab}
            Opened.Add(f)
            f.Show()
            ' DoEvents lets the load handlers and queued messages run before the test reads any
            ' control.
            Application.DoEvents()
            Return f
        End Function

        Private Shared Function Ctl(Of T)(ByVal owner As Object, ByVal name As String) As T
            ' Controls are found by property name, public or not. A wrong name makes GetProperty
            ' return Nothing and the GetValue call throw, and CType fails if the control is of
            ' another type.
            Return CType(owner.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(owner), T)
        End Function

        Private Shared Sub Run(ByVal owner As Object, ByVal method As String, ParamArray args() As Object)
            ' Only non-public instance methods are found. An exception inside the method surfaces
            ' wrapped in a TargetInvocationException.
            owner.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(owner, args)
        End Sub

        Private Shared Sub Click(ByVal owner As Object, ByVal method As String)
            ' Handlers get the owner itself as sender, with EventArgs.Empty.
            Run(owner, method, owner, EventArgs.Empty)
        End Sub

        ''' <summary>Answers each dialog that opens over the window (message boxes too) with the given action, once per dialog.</summary>
        Private Sub AnswerDialogs(ByVal answerWith As Action(Of Form))
            ' seen belongs to this call, so a dialog that stays open is answered at most once by
            ' this answerer, but a later AnswerDialogs call can answer it again.
            Dim seen As New List(Of Form)
            If Answer IsNot Nothing Then Answer.Dispose()
            ' A Windows Forms timer ticks on the UI thread through the message loop that a modal
            ' ShowDialog keeps pumping, so it runs while the handler under test is blocked in the
            ' dialog.
            Answer = New Timer With {.Interval = 100}
            AddHandler Answer.Tick, Sub()
                                        ' OpenForms is copied with ToList because answering can
                                        ' close a form and change the collection during the loop.
                                        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                            ' Only new, visible forms the test did not open are
                                            ' answered. The timer keeps running until it is
                                            ' replaced or disposed, so dialogs that open later are
                                            ' caught too.
                                            If Not Opened.Contains(f) AndAlso Not seen.Contains(f) AndAlso f.Visible Then
                                                seen.Add(f)
                                                answerWith(f)
                                            End If
                                        Next
                                    End Sub
            Answer.Start()
        End Sub

        Private Shared Function IsMessageBox(ByVal f As Form) As Boolean
            ' Any form type with a private msgbox_text field counts as a message box.
            Return f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance) IsNot Nothing
        End Function

        <Fact>
        Public Sub GeneralTab_ShowsTheAccountThatGetInfoReturned()
            SignIn()

            Dim f As AWSNPSetting = OpenSettings()

            Assert.Contains(User, Ctl(Of Label)(f, "Label_AccountName").Text)
            ' The total is 102400 × 1024 × 1024 bytes, and the used share is 1024 / 102400 =
            ' 1.00%, compared with spaces removed.
            Assert.Contains(PF.SizeStrFromLength(102400L * 1024 * 1024, "0 Byte"), Ctl(Of Label)(f, "Label_TotalSpace").Text)
            Assert.Contains("(1.00%)", Ctl(Of Label)(f, "Label_UsedSpace").Text.Replace(" ", ""))
            Assert.EndsWith(" 2", Ctl(Of Label)(f, "Label_MaxBackupPC").Text)
            Assert.Contains(PF.ClientVersion, Ctl(Of Label)(f, "Label_Version").Text)
        End Sub

        <Fact>
        Public Sub ProxyAndSpeed_AreSavedOnEachChange_AndShownWhenTheWindowOpensAgain()
            Dim f As AWSNPSetting = OpenSettings()
            ' Each control change is stored as soon as it is made, and nothing is saved explicitly
            ' before Close.
            Ctl(Of RadioButton)(f, "RadioButton_Proxy").Checked = True
            Ctl(Of TextBox)(f, "TextBox_ProxyUrl").Text = "proxy.local"
            Ctl(Of TextBox)(f, "TextBox_ProxyPort").Text = "3128"
            Ctl(Of ComboBox)(f, "ComboBox_SpeedLimit").SelectedIndex = 3
            f.Close()

            Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(SettingsKey)
                Assert.Equal("Y", k.GetValue("UseProxy"))
                Assert.Equal("proxy.local", k.GetValue("ProxyUrl"))
                Assert.Equal("3128", k.GetValue("ProxyPort"))
            End Using
            ' SpeedLimit index 3 is stored as 500 kbps.
            Assert.Equal(500, PF.UploadSpeedInKbps)

            ' A second window must show the stored values: the proxy radio checked, the URL box
            ' enabled and the speed index 3 again.
            Dim g As AWSNPSetting = OpenSettings()
            Assert.True(Ctl(Of RadioButton)(g, "RadioButton_Proxy").Checked)
            Assert.True(Ctl(Of TextBox)(g, "TextBox_ProxyUrl").Enabled)
            Assert.Equal("proxy.local", Ctl(Of TextBox)(g, "TextBox_ProxyUrl").Text)
            Assert.Equal(3, Ctl(Of ComboBox)(g, "ComboBox_SpeedLimit").SelectedIndex)

            ' A manual proxy without an address is kept as the automatic one.
            Ctl(Of TextBox)(g, "TextBox_ProxyUrl").Text = ""
            Assert.Equal("A", Registry.CurrentUser.OpenSubKey(SettingsKey).GetValue("UseProxy"))
        End Sub

        <Fact>
        Public Sub Logout_OnlyWhenConfirmed_ClearsTheCredentialsAndRaisesEvent_LogOut()
            Dim f As AWSNPSetting = OpenSettings()
            Dim raised As Integer = 0
            AddHandler f.Event_LogOut, Sub() raised += 1

            ' Answering No leaves the user signed in, raises no event and keeps exitFlag True.
            AnswerDialogs(Sub(d) d.DialogResult = DialogResult.No)
            Click(f, "Button_Logout_Click")
            Assert.Equal(0, raised)
            Assert.False(PF.USERID_Is_Null)
            Assert.True(exitFlag)

            ' Answering Yes raises Event_LogOut exactly once, clears USERID and the password, and
            ' sets exitFlag False.
            AnswerDialogs(Sub(d) d.DialogResult = DialogResult.Yes)
            Click(f, "Button_Logout_Click")
            Assert.Equal(1, raised)
            Assert.True(PF.USERID_Is_Null)
            Assert.True(PF.userPassword_Is_Null)
            Assert.False(exitFlag)
        End Sub

        <Fact>
        Public Sub BackupRule_AddedInTheRuleDialog_IsStoredOnOK_AndListedInTheBackupTab()
            Dim rule As String = Path.Combine(Folder, "Documents")
            Directory.CreateDirectory(rule)
            Dim f As AWSNPSetting = OpenSettings()
            ' The answerer adds a row whose first subitem is the path and confirms with OK, as a
            ' user adding a folder would.
            AnswerDialogs(Sub(d)
                              Dim list As LidorSystems.IntegralUI.Lists.ListView = Ctl(Of LidorSystems.IntegralUI.Lists.ListView)(d, "ListView_Rules")
                              Dim it As New LidorSystems.IntegralUI.Lists.ListViewItem
                              list.Items.Add(it)
                              it.SubItems.Add(New LidorSystems.IntegralUI.Lists.ListViewSubItem With {.Text = rule})
                              Click(d, "Button_OK_Click")
                          End Sub)

            Click(f, "Button_BackupRuleSetting_Click")

            ' Stored rule values are compared after trimming, and adding the rule also leaves
            ' Backup_Enable on.
            Assert.Contains(rule, PF.Backup_GetRuleListFromRuletable(PublicFunction.GetRuleList_RuleType.BackupRule).Values.Cast(Of Object)().Select(Function(o) CStr(o).Trim()))
            Assert.True(PF.Backup_Enable)
            Dim rows = Ctl(Of LidorSystems.IntegralUI.Lists.ListView)(f, "ListView_Rules").Items.Cast(Of LidorSystems.IntegralUI.Lists.ListViewItem)()
            Assert.Contains(rows, Function(r) r.SubItems(0).Text = rule)
        End Sub

        ''' <summary>A stored rule whose folder is missing is listed with a notice; OK in the rule dialog keeps the rule as it was stored.</summary>
        <Fact>
        Public Sub BackupRule_MissingFolder_IsKeptAsStoredOnOK()
            ' The Gone folder is never created, so the rule points at a missing path.
            Dim rule As String = Path.Combine(Folder, "Gone")
            PF.Backup_AddRule(rule)
            Dim f As AWSNPSetting = OpenSettings()
            AnswerDialogs(Sub(d) Click(d, "Button_OK_Click"))

            Click(f, "Button_BackupRuleSetting_Click")

            ' Empty entries are dropped and values trimmed. Exactly this one rule must remain, so
            ' OK neither drops nor duplicates it.
            Assert.Equal({rule}, PF.Backup_GetRuleListFromRuletable(PublicFunction.GetRuleList_RuleType.BackupRule).Values.Cast(Of Object)().Select(Function(o) CStr(o).Trim()).Where(Function(o) o <> "").ToArray())
        End Sub

        ''' <summary>The backup wizard that gets no package from getinfo asks whether to try again; Cancel closes it before it opens.</summary>
        <Fact>
        Public Sub BackupWizard_WithNoPackageFromTheServer_AsksToRetry_AndCancelClosesIt()
            Dim f As AWSNPSetting = OpenSettings()
            Dim asked As Integer = 0
            ' Only message boxes are counted and cancelled. Any other form is left alone, so a
            ' wizard that did open would still be found by the assert below.
            AnswerDialogs(Sub(d)
                              If Not IsMessageBox(d) Then Return
                              asked += 1
                              d.DialogResult = DialogResult.Cancel
                          End Sub)

            Click(f, "Button_BackupPC_Click")

            Assert.Equal(1, asked)
            Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(o) TypeOf o Is WizardBackupForm)
            ' Cancelling before the wizard opened must not record it as run for this user.
            Assert.False(PF.CheckFunctionWizardHadRun(RegKey_Name, "Backup", ""))
        End Sub

        <Fact>
        Public Sub SelectiveSync_ListsTheServersFolders_AndStoresTheUncheckedOnes()
            SignIn()
            ' propfind supplies the root folder id, and tree lists two child folders whose display
            ' names are sent Base64-encoded UTF-8.
            Server.Reply("/find/propfind/", "<propfind><status>0</status><type>system.folder</type><id>77</id></propfind>")
            Server.Reply("/folder/tree/", "<tree><status>0</status><entries>" &
                         "<entry><folderid>81</folderid><display>" & Convert.ToBase64String(Encoding.UTF8.GetBytes("Docs")) & "</display></entry>" &
                         "<entry><folderid>82</folderid><display>" & Convert.ToBase64String(Encoding.UTF8.GetBytes("Photos")) & "</display></entry>" &
                         "</entries></tree>")
            Dim f As AWSNPSetting = OpenSettings(AWSNPSetting.ShowTabKind.Sync)
            Dim listed As New List(Of String)
            AnswerDialogs(Sub(d)
                              Dim tree As TreeView = Ctl(Of TreeView)(d, "TreeView_SelectiveSync")
                              ' The server's folders are the children of the tree's first node,
                              ' and only Photos is unchecked.
                              For Each n As TreeNode In tree.Nodes(0).Nodes
                                  listed.Add(n.Text)
                                  n.Checked = (n.Text <> "Photos")
                              Next
                              Click(d, "Button_SelectiveSyncOK_Click")
                          End Sub)

            Click(f, "Button_SelectiveSync_Click")

            Assert.Equal({"Docs", "Photos"}, listed.ToArray())
            ' The unchecked folder is stored lower-cased (Photos as photos). After OK the change
            ' flag is clear, and the label counts one folder through the wording set in the
            ' constructor.
            Assert.Equal({"photos"}, PF.Sync_SelectiveSync_GetRule().Cast(Of String)().ToArray())
            Assert.False(SelectiveSyncChangeFlag)
            Assert.Equal("1 folders not synced", Ctl(Of Label)(f, "Label_AdvSyncSetting").Text)
        End Sub

        ''' <summary>The project spaces the server listed: the one left unchecked is stored as not synced and read back so.</summary>
        <Fact>
        Public Sub SelectiveBusiness_StoresTheChoiceUnderTheListedNames_AndReadsItBack()
            SignIn()
            ' The ACL result is placed in the global directly, so the dialog lists these two
            ' project spaces without a listacls reply.
            projectspace_ListACLs_Return = New ServerAPI.ListACLsReturn With {.state = "0", .AclLists = New List(Of ServerAPI.AclReturn) From {
                New ServerAPI.AclReturn With {.EntryNameOrAlias = "ProjA", .EntryID = "501", .isFolder = True},
                New ServerAPI.AclReturn With {.EntryNameOrAlias = "ProjB", .EntryID = "502", .isFolder = True}}}
            Dim f As AWSNPSetting = OpenSettings()
            AnswerDialogs(Sub(d)
                              Dim tree As TreeView = Ctl(Of TreeView)(d, "TreeView_SelectiveSync")
                              For Each n As TreeNode In tree.Nodes(0).Nodes
                                  n.Checked = (n.Text = "ProjA")
                              Next
                              Click(d, "Button_SelectiveSyncOK_Click")
                          End Sub)

            Click(f, "Button_Sel_BusinessFolder_Click")

            ' Reading the choice back gives the keys in listed order, with True for the checked
            ' ProjA and False for ProjB.
            LoadSelectiveBusinessFolderList()
            Assert.Equal({"ProjA", "ProjB"}, SelectiveBusinessFolderList.Keys.Cast(Of String)().ToArray())
            Assert.True(CBool(SelectiveBusinessFolderList("ProjA")))
            Assert.False(CBool(SelectiveBusinessFolderList("ProjB")))
            Assert.False(SelectiveBusinessChangeFlag)
        End Sub

        ''' <summary>With no shared folder chosen yet, the Shared tab's dialog offers every shared folder ticked, so its OK keeps them all.</summary>
        <Fact>
        Public Sub SelectiveCollaboration_WithNoSavedChoice_OKKeepsEverySharedFolder()
            SignIn()
            ' listacls returns one shared folder with entry id 601. The dialog's OK is clicked
            ' without touching any box.
            Server.Reply("/groupawareentry/listacls/", "<listacls><status>0</status><entry><userid>bob</userid><entryid>601</entryid><isfolder>1</isfolder>" &
                         "<rawentryname>Plans</rawentryname><ispasswordaccess>0</ispasswordaccess><nonmemberprivilege>0</nonmemberprivilege><rootfolderid>601</rootfolderid><isbulletin>0</isbulletin></entry></listacls>")
            Dim f As AWSNPSetting = OpenSettings()
            AnswerDialogs(Sub(d) Click(d, "Button_SelectiveSyncOK_Click"))

            Click(f, "Button_Sel_Collaboration_Click")

            ' The stored rule is compared by EntryID.
            Assert.Equal({"601"}, PF.Collaboration_SelectiveCollaboration_GetRule().Select(Function(r) r.EntryID).ToArray())
        End Sub

        ''' <summary>The engine lists problem files under PF's root; codes it names are counted with a link to the details, others only counted.</summary>
        <Fact>
        Public Sub StatusTab_CountsTheProblemFilesTheEngineListedUnderPFsRoot()
            Dim f As AWSNPSetting = OpenSettings(AWSNPSetting.ShowTabKind.Status)
            Dim link As LinkLabel = Ctl(Of LinkLabel)(f, "LinkLabel_ProblemFiles")
            ' A problem-file value is three fields joined by Chr(2): a path, a time and a code.
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey & "\" & User & "\ProblemFiles\Sync")
                k.SetValue("1", "C:\a.txt" & Chr(2) & "2024/01/01" & Chr(2) & "-77")
            End Using
            ' ShowLogViewLink is rerun by hand after each registry change. With only the Sync
            ' entry present it yields the skipped wording with a count of 1.
            Run(f, "ShowLogViewLink")
            Assert.Equal("1 skipped", link.Text)

            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey & "\" & User & "\ProblemFiles\Backup")
                k.SetValue("1", "C:\b.txt" & Chr(2) & "2024/01/01" & Chr(2) & "-221:100")
                k.SetValue("2", "C:\a.txt" & Chr(2) & "2024/01/01" & Chr(2) & "-20")
            End Using
            ' Once the Backup entries are added, the text switches to the not-synced wording with
            ' a count of 2 and the last sync time. A single link covers exactly the Details text.
            Run(f, "ShowLogViewLink")
            Assert.StartsWith("Synced " & PF.Sync_LastSyncTime & "; 2 not synced. Details", link.Text)
            Assert.Equal(1, link.Links.Count)
            Assert.Equal("Details".Length, link.Links(0).Length)
        End Sub

        ''' <summary>Only General without a connection; the backup tab once the backup wizard has run for the signed-in user.</summary>
        <Fact>
        Public Sub TabShowControl_FollowsTheConnectionAndTheBackupWizard()
            Dim f As AWSNPSetting = OpenSettings()
            ' TabShowControl is called with True here and with False after sign-in. The backup tab
            ' then follows the wizard-had-run flag stored for this user, which is read again on
            ' each call.
            Run(f, "TabShowControl", True)
            Assert.True(Ctl(Of LidorSystems.IntegralUI.Containers.TabPage)(f, "TabPage_General").Visible)
            Assert.False(Ctl(Of LidorSystems.IntegralUI.Containers.TabPage)(f, "TabPage_Sync").Visible)
            Assert.False(Ctl(Of LidorSystems.IntegralUI.Containers.TabPage)(f, "TabPage_Status").Visible)

            SignIn()
            PF.SetFunctionWizardHadRun(RegKey_Name, "Backup", "", False)
            Run(f, "TabShowControl", False)
            Assert.True(Ctl(Of LidorSystems.IntegralUI.Containers.TabPage)(f, "TabPage_Sync").Visible)
            Assert.True(Ctl(Of LidorSystems.IntegralUI.Containers.TabPage)(f, "TabPage_Status").Visible)
            Assert.False(Ctl(Of LidorSystems.IntegralUI.Containers.TabPage)(f, "TabPage_Backup").Visible)

            PF.SetFunctionWizardHadRun(RegKey_Name, "Backup", "", True)
            Run(f, "TabShowControl", False)
            Assert.True(Ctl(Of LidorSystems.IntegralUI.Containers.TabPage)(f, "TabPage_Backup").Visible)
        End Sub

        <Fact>
        Public Sub FileExtensionWarning_ATickedBoxStaysTickedWhenTheWindowOpensAgain()
            SignIn()
            Dim f As AWSNPSetting = OpenSettings()
            Dim box As CheckBox = Ctl(Of CheckBox)(f, "CheckBox_FileExtChange")
            ' Checking and then unchecking makes each assignment a real change of state, even if
            ' the box started ticked, and each change is stored at once.
            box.Checked = True
            box.Checked = False
            Assert.Equal(PublicFunction.FileExtChangeWarningrETURN.Disable, PF.EventOP_FileExtChangeWarning_Enable)
            box.Checked = True
            Assert.Equal(PublicFunction.FileExtChangeWarningrETURN.Enable, PF.EventOP_FileExtChangeWarning_Enable)
            f.Close()

            ' A new window reads the stored Enable and shows the box ticked.
            Assert.True(Ctl(Of CheckBox)(OpenSettings(), "CheckBox_FileExtChange").Checked)

            ' A value set on PF directly, not through the box, is also what the next window shows.
            PF.EventOP_FileExtChangeWarning_Enable = PublicFunction.FileExtChangeWarningrETURN.Disable
            Assert.False(Ctl(Of CheckBox)(OpenSettings(), "CheckBox_FileExtChange").Checked)
        End Sub

        ''' <summary>Backup tab: typed file types are stored upper-case with a leading dot; the selected one is removed again.</summary>
        <Fact>
        Public Sub ExcludedFileTypes_AddedAndRemoved_AreStored()
            SignIn()
            Dim f As AWSNPSetting = OpenSettings()
            ' tmp gains a leading dot and both entries are upper-cased, so tmp and .bak become
            ' .TMP and .BAK, joined by the split character.
            For Each t As String In {"tmp", ".bak"}
                Ctl(Of TextBox)(f, "TextBox_FileType").Text = t
                Click(f, "Button_FileType_Add_Click")
            Next
            Assert.Equal(".TMP" & PF.Backup_ExcludeFileType_SplitChar & ".BAK", PF.Backup_ExcludeFileType)

            Dim list As LidorSystems.IntegralUI.Lists.ListBox = Ctl(Of LidorSystems.IntegralUI.Lists.ListBox)(f, "ListBox_FileType")
            ' Selecting the first item and deleting it leaves only .BAK.
            list.SelectedItem = list.Items(0)
            Click(f, "Button_FileType_Delete_Click")
            Assert.Equal(".BAK", PF.Backup_ExcludeFileType)
        End Sub

        ''' <summary>The rule list has a path and a percentage: a rule done in full turns green, one on its way keeps its colour.</summary>
        <Fact>
        Public Sub CheckRuleIsBackup_TurnsARuleGreenAtOneHundredPercentOnly()
            Dim f As AWSNPSetting = OpenSettings()
            Dim rows As New List(Of LidorSystems.IntegralUI.Lists.ListViewItem)
            ' 99.5 % checks that a value close to, but under, 100 % is not treated as done.
            For Each pct As String In {"100 %", "99.5 %"}
                Dim it As New LidorSystems.IntegralUI.Lists.ListViewItem
                it.SubItems.Add(New LidorSystems.IntegralUI.Lists.ListViewSubItem With {.Text = "C:\r"})
                it.SubItems.Add(New LidorSystems.IntegralUI.Lists.ListViewSubItem With {.Text = pct})
                ' CheckRuleIsBackup colours the item in place, and the items are kept for the
                ' asserts after the loop.
                Run(f, "CheckRuleIsBackup", it)
                rows.Add(it)
            Next

            Assert.Equal(Color.Green, rows(0).SubItems(0).NormalStyle.TextColor)
            Assert.Equal(Color.Green, rows(0).SubItems(1).NormalStyle.TextColor)
            Assert.NotEqual(Color.Green, rows(1).SubItems(1).NormalStyle.TextColor)
        End Sub
    End Class
End Namespace
