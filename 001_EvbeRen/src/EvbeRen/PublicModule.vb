' Holds the client-wide state and the dialog helpers that the settings and wizard windows share.
' PF and SAPI must be assigned before any member here runs, because nearly every method reads
' settings through PF or asks the server through SAPI. The Load... methods fill the
' selective-folder lists from server folder listings and stored rules, and the Show...Form dialogs
' edit those lists. The folder-changing helpers all go through PickFolder, store the new path and
' then stop the running service, so that it starts again with that path. The message-centre query
' caches the server's answer for up to a minute.
Imports System.Xml

Namespace EvbeRen
''' <summary>
''' The client's globals: the PF and SAPI every form works through, the loop flag of
''' MainClass.Main, the selective-folder state the settings and wizard windows share, and the
''' helpers that open the client's dialogs.
''' </summary>
Public Module PublicModule
    ''' <summary>
    ''' Nothing until assigned; the helpers below dereference it directly, so they can run only
    ''' after it is set.
    ''' </summary>
    Public PF As PublicFunction
    ''' <summary>
    ''' Only LoadSelectiveSyncFolderList checks this for Nothing and for a live connection before
    ''' using it; the other helpers assume it is set and connected.
    ''' </summary>
    Public SAPI As ServerAPI
    ''' <summary>MainClass.Main pumps messages while this is True.</summary>
    Public exitFlag As Boolean = True

    ''' <summary>The Business (project space) tab and rules: the business account getinfo names.</summary>
    Public ReadOnly Property Show_Business_Tab As Boolean
        Get
            ' Read from SAPI on every access rather than cached, so the tab follows the account
            ' state as it currently stands.
            Return SAPI.Business_IsBusinessAccount
        End Get
    End Property
    ''' <summary>
    ''' LoadSelectiveBusinessFolderList builds the business list from this; an AclLists of Nothing
    ''' gives an empty list.
    ''' </summary>
    Public projectspace_ListACLs_Return As ServerAPI.ListACLsReturn
    Public flag_HadNewVersion As Boolean = False
    ''' <summary>
    ''' ShowNewPopupDialog puts this URL in place of the "isupdate" click action.
    ''' </summary>
    Public url_HadNewVersion As String = ""
    ''' <summary>Window message (WM_APP + 1) and its argument that ask a running client to show its login window.</summary>
    Public SendMessageID As Integer = &H8001
    Public sendCrc As Integer = 1

    ''' <summary>
    ''' Folder display name to Boolean: True means the folder is synced, and False means a rule
    ''' excludes it.
    ''' </summary>
    Public SelectiveSyncFolderList As SortedList
    Public SelectiveTeamFolderList As SortedList
    Public SelectiveBusinessFolderList As SortedList
    ''' <summary>
    ''' Filled by LoadCollaborationFolderList, which sets it to an empty list rather than Nothing
    ''' when the server gives nothing usable.
    ''' </summary>
    Public CollaborationFolderList As List(Of ServerAPI.AclReturn)
    Public SelectiveSyncChangeFlag As Boolean = False
    Public SelectiveTeamChangeFlag As Boolean = False
    Public SelectiveBusinessChangeFlag As Boolean = False
    Public CollaborationChangeFlag As Boolean = False

    ''' <summary>
    ''' Filled by CheckBackupPCStatus. When the listing fails, NowBackupPCList is an empty list,
    ''' every flag stays False and the count stays 0.
    ''' </summary>
    Public Structure BackupPCStatus
        ''' <summary>True when the server listed the backup PCs.</summary>
        Public NowBackupPCStatus As Boolean
        ''' <summary>
        ''' True when the count reaches the package maximum, so a package allowing 3 PCs with 3
        ''' listed counts as over the limit (3 &gt;= 3).
        ''' </summary>
        Public BackupPcOverLimite As Boolean
        Public HadSameIDOnServer As Boolean
        Public HadSameNameOnServer As Boolean
        Public NowBackupPCCount As Integer
        ''' <summary>PC folder ID to PC name.</summary>
        Public NowBackupPCList As SortedList
    End Structure

    ''' <summary>
    ''' Lists the PC folders under the backup root (-3) and compares them with this PC's backup
    ''' folder ID and name and with the package's maximum number of backup PCs.
    ''' </summary>
    Public Function CheckBackupPCStatus(ByVal inCaller As String) As BackupPCStatus
        ' The list is created up front so callers can enumerate it even when browsing fails.
        Dim fn_return As New BackupPCStatus With {.NowBackupPCList = New SortedList}
        Try
            Dim files As XmlNodeList = Nothing
            Dim folders As XmlNodeList = Nothing
            If SAPI.API_BrowseFolder("-3", files, folders) Then
                For Each folder As XmlNode In folders
                    Dim id As String = folder.SelectSingleNode("id").InnerText
                    ' Display names arrive as Base64-encoded UTF-8. A malformed one throws, lands
                    ' in the Catch and leaves the flags set so far, with NowBackupPCStatus still
                    ' False.
                    Dim name As String = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(folder.SelectSingleNode("display").InnerText))
                    ' Uses indexer assignment rather than Add, so a repeated ID overwrites the
                    ' earlier name instead of throwing.
                    fn_return.NowBackupPCList(id) = name
                    ' PF's folder ID is turned into a string, so a match needs exact text equality
                    ' with the server's id.
                    If id = CStr(PF.Backup_PCFolderID) Then fn_return.HadSameIDOnServer = True
                    If name = PF.BackupFolderName Then fn_return.HadSameNameOnServer = True
                Next
                fn_return.NowBackupPCCount = fn_return.NowBackupPCList.Count
                ' Val gives 0 for an empty or non-numeric maximum (& "" turns Nothing into ""),
                ' and then any count, even 0, is at or over the limit.
                fn_return.BackupPcOverLimite = fn_return.NowBackupPCCount >= Val(SAPI.Package_maxbackuppc & "")
                fn_return.NowBackupPCStatus = True
            End If
        Catch ex As Exception
            ' The error is logged with the caller's name and swallowed, and the partly filled
            ' result is still returned.
            PF.debugLog2("PublicModule", "CheckBackupPCStatus " & inCaller & " err:" & ex.Message)
        End Try
        Return fn_return
    End Function

    ''' <summary>Opens a page in the browser; with inAddAuth the web sign-in string is appended as v=.</summary>
    Public Sub OpenUrl(ByVal inUrl As String, Optional ByVal inAddAuth As Boolean = False)
        Try
            ' Example: "page?a=1" gets "&v=" plus the encoded sign-in string, while "page" gets
            ' "?v=".
            If inAddAuth Then inUrl &= If(inUrl.Contains("?"), "&v=", "?v=") & PF.GetWebAuthenStringUrlEncode
            ' Process.Start hands the URL to the shell's default handler; a failure is only
            ' logged.
            Process.Start(inUrl)
        Catch ex As Exception
            PF.debugLog2("PublicModule", "OpenUrl err:" & ex.Message)
        End Try
    End Sub

    Public Function GetShowBalloonTipTitle() As String
        ' Private clients show their own name as the balloon title; other clients show the
        ' product's full UI name.
        Return If(PF.IsPrivateClient, PF.GetPrivateClientName, PF.ProductUIFullName)
    End Function

    ''' <summary>Scales every control's font by the operating system's font rate.</summary>
    Public Sub ChangeFormControlFontToSystemFortRateOrg(ByVal inControl As Control)
        Dim rate As Single = PF.GetOperatingSystemFontRate()
        ' A rate of 1 needs no change, and a zero or negative rate would give invalid sizes, so
        ' both stop before any font is touched.
        If rate <= 0 OrElse rate = 1 Then Exit Sub
        For Each c As Control In inControl.Controls
            ' The size is divided, not multiplied, by the rate: at 1.25 a 10-point font becomes 8
            ' points. The recursive call covers nested containers and reads the rate again at each
            ' level.
            c.Font = New Font(c.Font.FontFamily, c.Font.Size / rate, c.Font.Style)
            ChangeFormControlFontToSystemFortRateOrg(c)
        Next
    End Sub

    ''' <summary>Shows a MsgDialog; OK opens inUrl.</summary>
    Public Function ShowMsgDialog(ByVal inTitle As String, ByVal inMsg As String, ByVal inLinkArea As Object, ByVal inUrl As String, ByVal inOK As String, ByVal inCancel As String, ByVal inOther As String) As Boolean
        ' Assigning to the function name sets the return value, which the next line then reads.
        ShowMsgDialog = AskMsgDialog(inTitle, inMsg, inOK, inCancel)
        ' The URL opens without the sign-in string.
        If ShowMsgDialog AndAlso inUrl <> "" Then OpenUrl(inUrl)
    End Function

    ''' <summary>Shows a MsgDialog about a new version; OK downloads it with a progress popup.</summary>
    Public Function ShowMsgDialog_Update(ByVal inTitle As String, ByVal inMsg As String, ByVal inLinkArea As Object, ByVal inUrl As String, ByVal inOK As String, ByVal inCancel As String, ByVal inOther As String) As Boolean
        ShowMsgDialog_Update = AskMsgDialog(inTitle, inMsg, inOK, inCancel)
        If ShowMsgDialog_Update AndAlso inUrl <> "" Then
            ' The popup closes itself after 360 seconds and has no click action. It is then handed
            ' to its own download method as the progress target.
            Dim progress As FormPopup = ShowPopupDialog(PF.ProductFullName, PF.GetWording("FileSystem_ProgressBar_Download_Title", True), "", 360, "", False)
            progress.Download_New_Version(inUrl, progress)
        End If
    End Function

    ''' <summary>Shows a MsgDialog with these texts; True when the user chose OK.</summary>
    Private Function AskMsgDialog(ByVal inTitle As String, ByVal inMsg As String, ByVal inOK As String, ByVal inCancel As String) As Boolean
        ' Using disposes the dialog once ShowDialog returns; the cancel text is set only when one
        ' is given.
        Using dlg As New MsgDialog With {.Show_Title = inTitle, .Show_Msg = inMsg, .Show_Button = inOK}
            If inCancel <> "" Then dlg.Show_Button_Cancel = inCancel
            Return dlg.ShowDialog() = DialogResult.OK
        End Using
    End Function

    Public Function ShowPopupDialog(ByVal inTitle As String, ByVal inMsg As String, ByVal inNotShowAgain As String, ByVal inAutoCloseSec As Integer, ByVal inClickAction As String, ByVal inIsUpdate As Boolean) As FormPopup
        ' Shown modelessly and returned, so callers can keep working with it, as
        ' ShowMsgDialog_Update does for the download.
        Dim popup As New FormPopup With {.PF = PF, .Title = inTitle, .Msg = inMsg, .NotShowAgainSetting = inNotShowAgain, .AutoCloeSec = inAutoCloseSec, .ClickAction = inClickAction, .isUpdate = inIsUpdate}
        popup.Show()
        Return popup
    End Function

    ''' <summary>As ShowPopupDialog; the update popup's "isupdate" action becomes the new version's download URL.</summary>
    Public Sub ShowNewPopupDialog(ByVal inTitle As String, ByVal inMsg As String, ByVal inNotShowAgain As String, ByVal inAutoCloseSec As Integer, ByVal inClickAction As String, ByVal inIsUpdate As Boolean)
        ' Only update popups whose action is the literal "isupdate" are redirected; any other
        ' action passes through unchanged.
        If inIsUpdate AndAlso inClickAction = "isupdate" Then inClickAction = url_HadNewVersion
        Dim popup As FormPopup = ShowPopupDialog(inTitle, inMsg, inNotShowAgain, inAutoCloseSec, inClickAction, inIsUpdate)
        ' The version is set after Show, so the popup is already visible when it receives it.
        If inIsUpdate Then popup.inVersion = TimerActionModule.updateChecker.UpdateDownloadVersion
    End Sub

    Public Function ShowRemoveBackupPCForm() As Boolean
        ' The title and the not-over-limit text use the same wording key; only the dialog result
        ' decides the return value.
        Using f As New RemoveBackupPCForm With {.strFormTitle = PF.GetWording("remove_backup_pc", True), .strFormText = PF.GetWording("backup_devices_overlimit", True), .strFormTextNotOver = PF.GetWording("remove_backup_pc", True), .strButtonOK = PF.GetWording("delete", True), .strButtonCancel = PF.GetWording("Button_Cancel", True), .strDelMsg = PF.GetWording("backup_devices_removed", True)}
            Return f.ShowDialog() = DialogResult.OK
        End Using
    End Function

    Public Function ShowEditBackupRuleForm() As Boolean
        Using f As New EditBackupRule With {.strFormTitle = PF.GetWording("btn_backup_data_settings", True), .strFormText = PF.GetWording("Form_BackupSetup_Entry_Label_Title", True), .strButtonOK = PF.GetWording("FormFileShare_Button_OK", True), .strButtonCancel = PF.GetWording("Button_Cancel", True)}
            Return f.ShowDialog() = DialogResult.OK
        End Using
    End Function

    Public Function ShowSelectiveSyncForm(ByVal inList As SortedList) As Boolean
        Using f As New SelectiveSyncForm With {.FolderList = inList}
            ' The form's text members are passed ByRef so that the helper's assignments reach the
            ' form before it is shown; the selective dialogs differ only in the description key.
            SetSelectiveFormTexts(f.strFormTitle, f.strFormText, f.strButtonOK, f.strButtonCancel, f.strRB_SelAll, f.strRB_SelSync, "selective_sync_checkbox_description")
            Return f.ShowDialog() = DialogResult.OK
        End Using
    End Function

    Public Function ShowSelectiveTeamFolderForm(ByVal inList As SortedList) As Boolean
        Using f As New SelectiveTeamForm With {.FolderList = inList}
            ' The team dialog alone uses the team-folder description key.
            SetSelectiveFormTexts(f.strFormTitle, f.strFormText, f.strButtonOK, f.strButtonCancel, f.strRB_SelAll, f.strRB_SelSync, "selective_sync_description_teamfolder")
            Return f.ShowDialog() = DialogResult.OK
        End Using
    End Function

    Public Function ShowSelectiveBusinessFolderForm(ByVal inList As SortedList) As Boolean
        Using f As New SelectiveBusinessForm With {.FolderList = inList}
            SetSelectiveFormTexts(f.strFormTitle, f.strFormText, f.strButtonOK, f.strButtonCancel, f.strRB_SelAll, f.strRB_SelSync, "selective_sync_checkbox_description")
            Return f.ShowDialog() = DialogResult.OK
        End Using
    End Function

    ''' <summary>The form starts from the stored collaboration rules; its OK list is stored back.</summary>
    Public Function ShowSelectiveCollaborationForm(ByVal inList As List(Of ServerAPI.AclReturn)) As Boolean
        Dim chosen As New List(Of ServerAPI.AclReturn)
        ' Stored rules are PublicFunction.AclReturn, while the form works with
        ' ServerAPI.AclReturn. Each of the eleven fields is therefore copied across here and
        ' copied back after OK.
        For Each r As PublicFunction.AclReturn In PF.Collaboration_SelectiveCollaboration_GetRule
            chosen.Add(New ServerAPI.AclReturn With {.UserID = r.UserID, .EntryID = r.EntryID, .isFolder = r.isFolder, .RawEntryName = r.RawEntryName, .IsPasswordAccess = r.IsPasswordAccess, .NonMemberPrivilege = r.NonMemberPrivilege, .Privilege = r.Privilege, .RootFolderID = r.RootFolderID, .IsBulletin = r.IsBulletin, .MarkID = r.MarkID, .EntryNameOrAlias = r.EntryNameOrAlias})
        Next
        ' The form gets the same List object as chosen, so whatever it changes in that list is
        ' what gets stored after OK.
        Using f As New SelectiveCollaborationForm With {.FolderList = inList, .localSettingFolderList = chosen}
            SetSelectiveFormTexts(f.strFormTitle, f.strFormText, f.strButtonOK, f.strButtonCancel, f.strRB_SelAll, f.strRB_SelSync, "selective_sync_checkbox_description")
            ' Cancel returns before any rule is written, so the stored rules stay as they were.
            If f.ShowDialog() <> DialogResult.OK Then Return False
        End Using
        Dim rules As New List(Of PublicFunction.AclReturn)
        For Each a As ServerAPI.AclReturn In chosen
            rules.Add(New PublicFunction.AclReturn With {.UserID = a.UserID, .EntryID = a.EntryID, .isFolder = a.isFolder, .RawEntryName = a.RawEntryName, .IsPasswordAccess = a.IsPasswordAccess, .NonMemberPrivilege = a.NonMemberPrivilege, .Privilege = a.Privilege, .RootFolderID = a.RootFolderID, .IsBulletin = a.IsBulletin, .MarkID = a.MarkID, .EntryNameOrAlias = a.EntryNameOrAlias})
        Next
        ' Receives the complete list as it stands after the dialog.
        PF.Collaboration_SelectiveCollaboration_SetRuleS(rules)
        Return True
    End Function

    ''' <summary>The wording the settings window gives the selective dialogs (as MySyncFolderSetting does for SelectiveSyncForm).</summary>
    Private Sub SetSelectiveFormTexts(ByRef title As String, ByRef text As String, ByRef ok As String, ByRef cancel As String, ByRef selAll As String, ByRef selSync As String, ByVal textKey As String)
        ' The title and the select-some option use the same wording key.
        title = PF.GetWording("selective_sync", True)
        text = PF.GetWording(textKey, True)
        ok = PF.GetWording("FormFileShare_Button_OK", True)
        cancel = PF.GetWording("Button_Cancel", True)
        selAll = PF.GetWording("sync_all", True)
        selSync = PF.GetWording("selective_sync", True)
    End Sub

    ''' <summary>The backup window on its schedule page; True when its OK stored another schedule.</summary>
    Public Function ShowScheduleBackupForm() As Boolean
        ' A snapshot of the four schedule settings joined with "|" is compared before and after.
        ' Cancel, or OK with unchanged values, returns False; changing only the stop time returns
        ' True.
        Dim before As String = ScheduleState()
        Using f As New BackupSetting With {.ShowTabInFirstRun = BackupSetting.ShowTabKind.Schedule}
            ' The dialog result is ignored; only the stored schedule decides the return value.
            f.ShowDialog()
        End Using
        Return ScheduleState() <> before
    End Function

    Private Function ScheduleState() As String
        Return PF.DisableBackupAutomation & "|" & PF.Schedule_BackupDay & "|" & PF.Schedule_BackupStartTime & "|" & PF.Schedule_BackupStopTime
    End Function

    ''' <summary>The language dialog; its OK stores PF.UserLanguage, and PF reads its wording again.</summary>
    Public Function ShowChangeLanguageForm() As Boolean
        ' The language is compared after the reload, so choosing OK on the current language
        ' returns False.
        Dim before As String = PF.UserLanguage
        Using f As New ChangeLanguageForm
            If f.ShowDialog() <> DialogResult.OK Then Return False
        End Using
        PF.CheckAndLoadLanguage(True)
        Return PF.UserLanguage <> before
    End Function

    ''' <summary>As MySyncFolderSetting changes the sync folder: not while a scan runs; the engine is stopped so that it starts again on the new folder.</summary>
    Public Function ShowChangeMySyncFolderForm() As Boolean
        ' PickFolder already returns "" for a cancel, a refused folder or an unchanged path.
        Dim picked As String = PickFolder(PF.MySyncFolderState_MySyncFolderPath)
        If picked = "" Then Return False
        ' The running-scan check comes after picking, so the user picks a folder and only then
        ' learns that the change is refused.
        If PF.Sync_SyncScanStatus = PublicFunction.ScanFolderStatus.Running Then
            MsgBox(PF.GetWording("MySync_ChangeMySyncButSyncing", True), MsgBoxStyle.OkOnly, PF.PRODUCT_NAME & " " & AP_Name)
            Return False
        End If
        ' The path is stored before the service is stopped, so the restarted engine picks it up.
        PF.MySyncFolderState_MySyncFolderPath = picked
        PF.KillRunningAWSservice()
        Return True
    End Function

    Public Function ShowChangeTeamFolderForm() As Boolean
        Return ChangeFolder(PF.TeamFolder_TeamFolderPath, Sub(picked) PF.TeamFolder_TeamFolderPath = picked)
    End Function

    Public Function ShowChangeMyCollaborationForm() As Boolean
        ' old is captured before the dialog so that the lambda can record the previous path next
        ' to the new one.
        Dim old As String = PF.Collaboration_MyCollaborationPath
        Return ChangeFolder(old, Sub(picked)
                                     PF.Collaboration_MyCollaborationOldPath = old
                                     PF.Collaboration_MyCollaborationPath = picked
                                 End Sub)
    End Function

    Public Function ShowChangeBusinessFolderForm() As Boolean
        Return ChangeFolder(PF.Business_BusinessFolderPath, Sub(picked) PF.Business_BusinessFolderPath = picked)
    End Function

    ''' <summary>A folder picked in place of inCurrent is stored, and the engine is stopped so that it starts again with it.</summary>
    Private Function ChangeFolder(ByVal inCurrent As String, ByVal store As Action(Of String)) As Boolean
        Dim picked As String = PickFolder(inCurrent)
        If picked = "" Then Return False
        ' store runs only for a usable folder that differs from the current one.
        store(picked)
        PF.KillRunningAWSservice()
        Return True
    End Function

    ''' <summary>
    ''' The folder dialog and checks of the wizard and MySyncFolderSetting: an existing folder,
    ''' not a drive root, in no backup rule. "" when cancelled, refused or the same as inCurrent.
    ''' </summary>
    Private Function PickFolder(ByVal inCurrent As String) As String
        Dim picked As String = ""
        Using fb As New FolderBrowserDialog
            If fb.ShowDialog() = DialogResult.OK Then picked = fb.SelectedPath
        End Using
        ' A length of 3 or less rejects drive roots such as C:\. An empty pick from a cancel
        ' already fails Directory.Exists.
        If Not IO.Directory.Exists(picked) OrElse picked.Length <= 3 Then Return ""
        If PF.Backup_IsInRule(picked, False) Then
            MsgBox(PF.GetWording("Form_backup_notsync", True), MsgBoxStyle.OkOnly, PF.PRODUCT_NAME & " " & AP_Name)
            Return ""
        End If
        ' Trailing separators are dropped and case is ignored, so "D:\Sync\" equals "d:\sync"; a
        ' Nothing current path becomes "" through & "".
        If String.Equals(picked.TrimEnd("\"c, "/"c), (inCurrent & "").TrimEnd("\"c, "/"c), StringComparison.OrdinalIgnoreCase) Then Return ""
        Return picked
    End Function

    ''' <summary>Team folders: the subfolders of the team folder, True unless excluded by the UnSyncTeamRule.</summary>
    Public Sub LoadSelectiveTeamFolderList()
        ' An empty team folder ID gives an empty list without a server call.
        SelectiveTeamFolderList = LoadSubFolderList(PF.TeamFolder_TeamFolderID, PF.TeamFolder_SelectiveSync_GetRule)
    End Sub

    ''' <summary>Business folders: the project spaces the server listed, True unless excluded by the business rule.</summary>
    Public Sub LoadSelectiveBusinessFolderList()
        Dim rules As ArrayList = PF.BusinessFolder_SelectiveSync_GetRule
        SelectiveBusinessFolderList = New SortedList
        If projectspace_ListACLs_Return.AclLists Is Nothing Then Exit Sub
        For Each acl As ServerAPI.AclReturn In projectspace_ListACLs_Return.AclLists
            ' A project space is False only when the rules hold its name followed by ":" (case
            ' ignored) and its own registry key also has UnSyncBusinessRule "1"; otherwise it is
            ' True. A repeated name overwrites the earlier entry.
            SelectiveBusinessFolderList(acl.EntryNameOrAlias) = Not (rules.Cast(Of String).Any(Function(r) String.Equals(r, acl.EntryNameOrAlias & ":", StringComparison.OrdinalIgnoreCase)) AndAlso PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & PF.GetUID & "\BackupSetting\Business\Rule\" & acl.EntryNameOrAlias, False).GetValue("UnSyncBusinessRule", "") = "1")
        Next
    End Sub

    ''' <summary>Collaboration folders: those the server lists for this user.</summary>
    Public Sub LoadCollaborationFolderList()
        Dim lar As ServerAPI.ListACLsReturn = SAPI.API_ListACLs("collaboration", "")
        ' A nonzero state or a missing list gives an empty list, so callers never get Nothing.
        CollaborationFolderList = If(lar.state = "0" AndAlso lar.AclLists IsNot Nothing, lar.AclLists, New List(Of ServerAPI.AclReturn))
    End Sub

    ''' <summary>
    ''' Rules are matched against the lower-cased, trimmed display name, so a stored rule must be in
    ''' that form for its folder to come out False.
    ''' </summary>
    Private Function LoadSubFolderList(ByVal inFolderID As String, ByVal inRules As ArrayList) As SortedList
        Dim list As New SortedList
        Dim files As XmlNodeList = Nothing
        Dim folders As XmlNodeList = Nothing
        If inFolderID <> "" AndAlso SAPI.API_BrowseFolder(inFolderID, files, folders) Then
            For Each folder As XmlNode In folders
                Dim name As String = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(folder.SelectSingleNode("display").InnerText))
                ' Indexer assignment lets a repeated display name overwrite the earlier entry
                ' instead of throwing.
                list(name) = Not inRules.Contains(name.ToLower(Globalization.CultureInfo.InvariantCulture).Trim)
            Next
        End If
        Return list
    End Function

    '選擇性同步
    Public Sub LoadSelectiveSyncFolderList()
        ' Without a server object or a connection, the existing list is left as it was.
        If SAPI Is Nothing Then
            Exit Sub
        End If
        If SAPI.IsConnected = False Then
            Exit Sub
        End If

        Dim ViaDAV_fid As String = ""
        Try
            ' Looks up the MySyncFolder ID under the sync folder. Any failure leaves it empty, and
            ' the method then changes nothing.
            ViaDAV_fid = SAPI.API_Propfind(PF.FolderID_SyncFolder, "MySyncFolder", ServerAPI.FItemType.Folder).FID
        Catch ex As Exception

        End Try


        ' Collects, lower-cased and trimmed, the names that the in-memory list currently marks
        ' False.
        Dim NewSelectiveSyncFolderList As New ArrayList

        'init Rule
        Dim isReLoadRule As Boolean = False

        Try
            If Not Trim(ViaDAV_fid & "") = "" Then

                'get All Folder
                If Not SelectiveSyncFolderList Is Nothing Then
                    ' When a list already exists, its unchecked names take the place of the stored
                    ' rule, so edits not yet saved survive a reload.
                    For i As Integer = 0 To SelectiveSyncFolderList.Count - 1
                        If Not SelectiveSyncFolderList(SelectiveSyncFolderList.GetKey(i)) Then
                            NewSelectiveSyncFolderList.Add(SelectiveSyncFolderList.GetKey(i).ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim)

                        End If
                    Next
                    isReLoadRule = True
                End If
                ' The list is replaced before the tree is fetched, so a failed fetch or parse
                ' leaves it empty.
                SelectiveSyncFolderList = New SortedList


                Dim xmlcontent As String = SAPI.API_FolderTree(ViaDAV_fid, 1)

                Dim strOldRule As ArrayList = PF.Sync_SelectiveSync_GetRule

                Try
                    Dim xmldoc As New System.Xml.XmlDocument
                    xmldoc.LoadXml(xmlcontent)

                    ' Expects a root tree element holding entries, whose entry children each carry
                    ' a folderid and a Base64 display; any other shape ends the parse with an
                    ' empty list.
                    Dim tree_node As System.Xml.XmlNodeList = xmldoc.SelectNodes("tree")
                    If tree_node.Count = 0 Then
                        Exit Try
                    End If

                    Dim entries_node As System.Xml.XmlNodeList
                    If tree_node.Item(0).SelectNodes("entries").Count > 0 Then
                        entries_node = tree_node.Item(0).SelectNodes("entries").Item(0).SelectNodes("entry")
                    Else
                        Exit Try
                    End If

                    If entries_node.Count > 0 Then

                        Dim intLoad_fid As String = ""
                        Dim intLoad_dn As String = ""
                        For i As Integer = 0 To entries_node.Count - 1

                            intLoad_fid = entries_node.Item(i).SelectNodes("folderid").Item(0).InnerText
                            intLoad_dn = entries_node.Item(i).SelectNodes("display").Item(0).InnerText
                            intLoad_dn = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(intLoad_dn))

                            If isReLoadRule Then
                                If NewSelectiveSyncFolderList.IndexOf(intLoad_dn.ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim) >= 0 Then
                                    ' Add, unlike the indexer, throws on a repeated display name.
                                    ' The inner Catch absorbs that, leaving the list filled only
                                    ' up to that entry and skipping the rule clean-up below.
                                    SelectiveSyncFolderList.Add(intLoad_dn, False)
                                Else
                                    SelectiveSyncFolderList.Add(intLoad_dn, True)
                                End If
                            Else
                                ' On a first load the stored rule decides: with the rule "photos",
                                ' a server folder "Photos" starts False.
                                If strOldRule.IndexOf(intLoad_dn.ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim) >= 0 Then
                                    SelectiveSyncFolderList.Add(intLoad_dn, False)
                                Else
                                    SelectiveSyncFolderList.Add(intLoad_dn, True)
                                End If
                            End If
                        Next
                        'new check delete
                        For i As Integer = 0 To strOldRule.Count - 1
                            ' Each stored rule whose folder no longer appears on the server is
                            ' deleted, comparing lower-cased, trimmed names on both sides. This
                            ' runs only when the server returned at least one entry.
                            Dim BoolFind As Boolean = False
                            For ii As Integer = 0 To SelectiveSyncFolderList.Count - 1
                                If SelectiveSyncFolderList.GetKey(ii).ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim = strOldRule(i).ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim Then
                                    BoolFind = True
                                End If
                            Next
                            If Not BoolFind Then
                                PF.Sync_SelectiveSync_DeleteRule(strOldRule(i))
                            End If
                        Next
                    End If
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Structure MsgCenter_Return
        Public MsgList As ServerAPI.API_Message_queryList_Return
    End Structure

    Public Structure MsgCenter_FileReturn
        Public MsgList As ServerAPI.API_Message_EntryComment_Return
    End Structure

    ''' <summary>
    ''' One cache shared by all callers; Date.MinValue makes the first age check exceed a minute.
    ''' </summary>
    Private MsgCenter_LastList As ServerAPI.API_Message_queryList_Return
    Private MsgCenter_LastTime As Date = Date.MinValue

    ''' <summary>The message centre's list: asked anew with inRefresh or when the last answer is over a minute old.</summary>
    Public Function MsgCenter_getMsgFromServer(ByVal inRefresh As Boolean) As MsgCenter_Return
        ' Example: a list fetched 45 seconds ago is reused. At 60 seconds or more, or with
        ' inRefresh, the server is asked again for 100 items ordered by creation time.
        If inRefresh OrElse MsgCenter_LastList.ItemList Is Nothing OrElse DateDiff(DateInterval.Second, MsgCenter_LastTime, Now) >= 60 Then
            MsgCenter_LastList = SAPI.API_Message_queryList(100, ServerAPI.Message_Query_OrderBy.CreatedTime, True, 0)
            MsgCenter_LastTime = Now
        End If
        Return New MsgCenter_Return With {.MsgList = MsgCenter_LastList}
    End Function

    Public Function MsgCenter_HadNewMsg() As Boolean
        ' Goes through the cache, so the unread count can be up to a minute old.
        Return MsgCenter_getMsgFromServer(False).MsgList.Count_unRead > 0
    End Function

    ''' <summary>The comments on one message's file or folder.</summary>
    Public Function MsgCenter_getFileMsgFromServer(ByVal inItem As ServerAPI.API_Message_ListItemInfo, ByVal inDescendant As Boolean) As MsgCenter_FileReturn
        ' Asks for up to 100 comments ordered by creation time, starting at offset 0.
        Return New MsgCenter_FileReturn With {.MsgList = SAPI.API_Message_EntryComment(inItem.entryId, inItem.isFolder, inItem.owner, 100, "CreatedTime", inDescendant, 0)}
    End Function

    ''' <summary>
    ''' Reads the project-space rights again; when they changed (or inForce) they are written to
    ''' the rules, and True tells the caller to stop the running service.
    ''' </summary>
    Public Function Update_AclFolder_Right(ByVal inForce As Boolean) As Boolean
        Dim rl As TimerActionModule.GetBusinessRuleList_Return = Business_GetBusinessRuleList()
        ' Rules are written only when the ACL call succeeded, so a failed call returns False even
        ' with inForce.
        If rl.API_ListACLs_OK AndAlso (rl.NeedReStart OrElse inForce) Then
            PF.Business_SetRuleToReg(rl.lar)
            Return True
        End If
        Return False
    End Function

    ''' <summary>Turns the team folder on with all its folders selected; inRestartService stops the running service so it starts with them.</summary>
    Public Sub TeamFolder_StartAndSyncAll(ByVal inRestartService As Boolean)
        PF.TeamFolder_TeamFolderEnabled = True
        LoadSelectiveTeamFolderList()
        ' The keys are copied into an ArrayList first, because setting a value through the
        ' SortedList indexer while enumerating its Keys would invalidate the enumerator.
        For Each k As String In New ArrayList(SelectiveTeamFolderList.Keys)
            SelectiveTeamFolderList(k) = True
        Next
        ' The rule store receives the whole list with every folder True.
        PF.TeamFolder_SelectiveTeamFolder_AddRule(SelectiveTeamFolderList)
        If inRestartService Then PF.KillRunningAWSservice()
    End Sub

    ''' <summary>The local name of a collaboration folder: raw name_owner, plus what the alias adds to the raw name.</summary>
    Public Function Collaboration_GetLoaclCollaborationFolderName(ByVal inAlias As String, ByVal RawEntryName As String, ByVal UserID As String) As String
        ' Example: alias "Docs (2)", raw name "Docs" and owner "u1" give "Docs_u1 (2)", while an
        ' empty or identical alias gives "Docs_u1". Replace removes every occurrence of the raw
        ' name from the alias.
        If String.IsNullOrEmpty(inAlias) OrElse inAlias = RawEntryName Then Return RawEntryName & "_" & UserID
        Return RawEntryName & "_" & UserID & inAlias.Replace(RawEntryName, "")
    End Function

    Public Function GetTeamFolderCount() As Integer
        ' Reloads from the server on each call and replaces SelectiveTeamFolderList, so any
        ' unsaved edits in that list are lost.
        LoadSelectiveTeamFolderList()
        Return SelectiveTeamFolderList.Count
    End Function
End Module
End Namespace
