' A first-run wizard that walks the user through a fixed sequence of hidden tab pages and then
' stores the chosen sync folder. The Load handler picks which pages make up the run and records
' their tab indexes in StepArray. It then fills pictures and labels for the current language and
' builds the account summary and the default sync folder. The visible Op buttons forward clicks to
' the off-screen PStep/NStep buttons, which move NowStep and call ShowNowStep to select the
' matching tab. Finishing through Button_Op_OK stores the folder, derives the related folder paths
' from its parent, and checks the remote folder up to three times to choose the popup message
' before closing with OK.
Imports System.Xml

Namespace EvbeRen
Public Class WizardForm

    ''' <summary>
    ''' Result of CheckMySyncFolderHaFdItem: 1 when the remote folder lists at least one file or
    ''' folder, 0 when it lists none, and -1 when the folder's ID could not be found.
    ''' </summary>
    Private Enum MySyncFolderStatus
        HadFitem = 1
        NoneFitem = 0
        BrowserFail = -1
    End Enum

    Public isUpgradeFromV3 As Boolean = False
    ''' <summary>
    ''' The order of steps matters here. StepArray is filled before the page counter and the
    ''' single-page check read its Count, and ShowNowStep runs last, so the first page is selected
    ''' only after every label and the sync-folder box are set.
    ''' </summary>
    Private Sub WizardForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Text = PF.ProductUIFullName
        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)

        ' Moving the tab control up and left and shrinking its items to 0x1 flat buttons hides the
        ' tab strip, so the user cannot click a tab and pages change only when ShowNowStep sets
        ' SelectedIndex.
        Me.TabControl_Wizard.Location = New Point(-3, -22)
        Me.TabControl_Wizard.Appearance = TabAppearance.FlatButtons
        Me.TabControl_Wizard.SizeMode = TabSizeMode.Fixed
        Me.TabControl_Wizard.ItemSize = New Size(0, 1)

        If IO.File.Exists(PF.PicResxPath & "App_Title.ico") Then
            Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")
        End If

        ' StepArray holds tab page indexes in display order, and NowStep indexes into it. A
        ' private client gets page 7 only when PF.GetPrivateClientShowWizLoginOK is true, then
        ' page 8, so the run has one or two pages.
        If PF.IsPrivateClient Then
            'Omnistor OOBE
            If PF.GetPrivateClientShowWizLoginOK Then
                StepArray.Add(7)
            End If
            StepArray.Add(8)
        Else
            ' When the wizard is recorded as run for AP_Name but not for "ransomware_detection",
            ' only page 9 is shown. Otherwise the full run is 0,1,3,2,4,9, in which page 3 comes
            ' before page 2, so step order and tab order differ.
            If PF.CheckFunctionWizardHadRun(RegKey_Name, AP_Name, "") AndAlso Not PF.CheckFunctionWizardHadRun(RegKey_Name, "ransomware_detection", "") Then
                'Aransomware OOBE
                StepArray.Add(9)
            Else
                StepArray.Add(0)
                StepArray.Add(1)
                StepArray.Add(3)
                StepArray.Add(2)
                StepArray.Add(4)
                StepArray.Add(9)
            End If
        End If

        Dim strLanguageSet As String = PF.GetLanguageSet
        ' Both Chinese codes share the "_tw" images, and any language other than these three falls
        ' back to "_en". Each Load is guarded by File.Exists, so a missing file leaves the picture
        ' the control already had.
        Select Case strLanguageSet.ToLower
            Case "zh-tw", "zh-cn"
                If IO.File.Exists(PF.PicResxPath & "pic_07_tw.png") Then
                    PictureBox_ChangeMySyncFolder.Load(PF.PicResxPath & "pic_07_tw.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_03_tw.png") Then
                    PictureBox_AccessAnyWhere.Load(PF.PicResxPath & "pic_03_tw.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_04_tw.png") Then
                    PictureBox_NotiIcon.Load(PF.PicResxPath & "pic_04_tw.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_02_tw.png") Then
                    PictureBox_ShareEasy.Load(PF.PicResxPath & "pic_02_tw.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_08_tw.png") Then
                    PictureBox_WhatIsSync.Load(PF.PicResxPath & "pic_08_tw.png")
                End If
            Case "ja-jp"
                If IO.File.Exists(PF.PicResxPath & "pic_07_jp.png") Then
                    PictureBox_ChangeMySyncFolder.Load(PF.PicResxPath & "pic_07_jp.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_03_jp.png") Then
                    PictureBox_AccessAnyWhere.Load(PF.PicResxPath & "pic_03_jp.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_04_jp.png") Then
                    PictureBox_NotiIcon.Load(PF.PicResxPath & "pic_04_jp.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_02_jp.png") Then
                    PictureBox_ShareEasy.Load(PF.PicResxPath & "pic_02_jp.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_08_jp.png") Then
                    PictureBox_WhatIsSync.Load(PF.PicResxPath & "pic_08_jp.png")
                End If
            Case Else
                If IO.File.Exists(PF.PicResxPath & "pic_07_en.png") Then
                    PictureBox_ChangeMySyncFolder.Load(PF.PicResxPath & "pic_07_en.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_03_en.png") Then
                    PictureBox_AccessAnyWhere.Load(PF.PicResxPath & "pic_03_en.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_04_en.png") Then
                    PictureBox_NotiIcon.Load(PF.PicResxPath & "pic_04_en.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_02_en.png") Then
                    PictureBox_ShareEasy.Load(PF.PicResxPath & "pic_02_en.png")
                End If
                If IO.File.Exists(PF.PicResxPath & "pic_08_en.png") Then
                    PictureBox_WhatIsSync.Load(PF.PicResxPath & "pic_08_en.png")
                End If
        End Select
        ' Initial counter, for example "1/6" for the full run; ShowNowStep rewrites it on every
        ' move.
        Me.Label_PageCount.Text = "1/" & StepArray.Count

        '勒索病毒擴充圖
        Select Case strLanguageSet.ToLower
            ' This picture has its own table of eleven language codes. Unmatched codes use the
            ' English image, with the same File.Exists guard.
            Case "zh-cn"
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_cn.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_cn.png")
                End If
            Case "de-de"
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_de.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_de.png")
                End If
            Case "en-us"
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_en.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_en.png")
                End If
            Case "es-es"
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_es.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_es.png")
                End If
            Case "fr-fr"
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_fr.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_fr.png")
                End If
            Case "it-it"
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_it.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_it.png")
                End If
            Case "ja-jp"
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_jp.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_jp.png")
                End If
            Case "ko-kr"
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_kr.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_kr.png")
                End If
            Case "pt-pt"
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_pt.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_pt.png")
                End If
            Case "ru-ru"
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_ru.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_ru.png")
                End If
            Case "zh-tw"
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_tw.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_tw.png")
                End If
            Case Else
                If IO.File.Exists(PF.PicResxPath & "ransomware_detection_oobe_en.png") Then
                    PictureBox_Aransomware.Load(PF.PicResxPath & "ransomware_detection_oobe_en.png")
                End If
        End Select

        Label_NotiIcon_Title.Text = PF.GetWording("oobe2_body5_title", True)
        Label_NotiIcon_text.Text = PF.GetWording("oobe2_body5_body1", True) & vbCrLf & vbCrLf & PF.GetWording("oobe2_body5_body2", True)

        Label_AccessAnyWhere_Title.Text = PF.GetWording("oobe2_body4_title", True)
        LinkLabel_AccessAnyWhere.Text = PF.GetWording("oobe2_body4_body", True)
        ' The wording marks the link text with two "%" signs. For "See %web% now", s1=4 and s2=8.
        ' Once both signs are removed, "web" starts at 4 and its length is 8-4-1=3, which is the
        ' link range added below.
        Dim s1 As Integer = LinkLabel_AccessAnyWhere.Text.IndexOf("%")
        Dim s2 As Integer = LinkLabel_AccessAnyWhere.Text.IndexOf("%", s1 + 1)
        LinkLabel_AccessAnyWhere.Text = LinkLabel_AccessAnyWhere.Text.Replace("%", "")
        LinkLabel_AccessAnyWhere.Links.Clear()
        LinkLabel_AccessAnyWhere.Links.Add(s1, s2 - s1 - 1)

        Label_ShareEasy_Title.Text = PF.GetWording("oobe2_body3_title", True)
        Label_ShareEasy_Text.Text = PF.GetWording("oobe2_body3_body", True)

        Label_Step2_Des1.Text = PF.GetWording("WebStorage_oobe_title_syncfolder", True)
        Label_Step2_Des2.Text = PF.GetWording("oobe2_body6_body1", True)
        Label_ChangeMySyncFolder_Sel.Text = PF.GetWording("MySync_SetMySyncFolderPath", True)
        Button_UserSelect.Text = PF.GetWording("Button_Browse", True)
        ' The stored path is kept only if that directory exists. Otherwise a default is built from
        ' the UID and written back to the stored path, so the comparison in Button_Op_OK_Click
        ' starts from this value. Any exception here is swallowed.
        Try
            Dim _myPath As String = PF.MySyncFolderState_MySyncFolderPath
            If IO.Directory.Exists(_myPath) Then
                TextBox_UserSelect.Text = _myPath
            Else
                Dim strLocalSyncFolder As String = ""
                Dim uid As String = PF.GetUID
                If PF.IsPrivateClient Then
                    strLocalSyncFolder = PF.GetPrivateClientLocalSynDefaultPath
                    ' In the private-client template, "%value%" is replaced by the UID.
                    strLocalSyncFolder = strLocalSyncFolder.Replace("%value%", uid)
                Else
                    strLocalSyncFolder = PF.GetSystemDefaultDisk & "Briveria WebStorage\" & uid & "\MySyncFolder\"
                End If
                TextBox_UserSelect.Text = strLocalSyncFolder
                PF.MySyncFolderState_MySyncFolderPath = strLocalSyncFolder
            End If
        Catch ex As Exception

        End Try
        ' The box is reassigned from the stored path after the Try, so it still shows that value
        ' even if the block above threw before setting the box.
        TextBox_UserSelect.Text = PF.MySyncFolderState_MySyncFolderPath

        Label_SelectSunc_Title.Text = PF.GetWording("OOBE_selective_sync_slogan", True)
        Label_SelectSunc_Text.Text = PF.GetWording("OOBE_selective_sync_subtitle", True)
        Label_SelectSunc_Text1.Text = ""

        Button_Op_OK.Text = PF.GetWording("Button_SyncNow", True)
        PictureBox_PStep.Text = PF.GetWording("Button_Back", True)
        ' PStep and NStep are moved far below the visible area but left Visible. The on-screen
        ' Button_Op_Back and Button_Op_Next forward to them with PerformClick, which raises Click
        ' only on a control that can be selected.
        PictureBox_PStep.Top = 3000
        PictureBox_PStep.Visible = True

        Button_Op_Back.Text = PF.GetWording("Button_Back", True)
        PictureBox_NStep.Text = PF.GetWording("Button_Next", True)
        PictureBox_NStep.Top = 3000
        PictureBox_NStep.Visible = True

        Button_Op_Next.Text = PF.GetWording("Button_Next", True)

        ' With a single page, the first page is also the last. Next and Back are hidden, and
        ' Button_Op_OK is the only way to finish.
        If NowStep = 0 AndAlso StepArray.Count = 1 Then
            PictureBox_NStep.Visible = False
            Button_Op_Next.Visible = False
            Button_Op_OK.Visible = True
            Button_Op_Back.Visible = False
        End If

        ' NowUserID is filled before API_GetInfo is called, and every Package_* value read below
        ' is read after that call.
        If String.IsNullOrEmpty(SAPI.NowUserID) Then
            SAPI.NowUserID = PF.GetUID
        End If
        SAPI.API_GetInfo()
        Dim strUID As String = PF.GetUID

        Label_NewAccountInfo_Title.Text = PF.GetWording("WebStorage_oobe_3-1", True) & vbCrLf & PF.GetWording("WebStorage_oobe_3-1_ID", True)
        If strUID.IndexOf("@") > 0 Then
            Label_NewAccountInfo_Title.Text = Label_NewAccountInfo_Title.Text.Replace("%value%", strUID.Substring(0, strUID.IndexOf("@")))
        Else
            Label_NewAccountInfo_Title.Text = Label_NewAccountInfo_Title.Text.Replace("%value%", strUID)
        End If
        Label_NewAccountInfo_text.Text = PF.GetWording("oobe2_body1", True)

        Dim strPackageStatus As String = ""
        strPackageStatus = PF.GetWording("panel_account", True) & " " & strUID

        ' When PF.GetPrivateClientNoTotalSpaceInfo is true, no total-space line is added.
        If PF.GetPrivateClientNoTotalSpaceInfo Then

        Else
            If SAPI.IsNowPackageUnlimited Then
                strPackageStatus = strPackageStatus & vbCrLf & PF.GetWording("TabPage_GeneralSetting_totalspace", True) & " " & PF.GetWording("Unlimited", True)
            Else
                ' Package_capacity is treated as megabytes, so 5120 becomes 5,368,709,120 bytes
                ' before formatting. A non-numeric value leaves only the caption followed by a
                ' space.
                If IsNumeric(SAPI.Package_capacity) Then
                    strPackageStatus = strPackageStatus & vbCrLf & PF.GetWording("TabPage_GeneralSetting_totalspace", True) & " " & PF.SizeStrFromLength(SAPI.Package_capacity * 1024 * 1024, "0 Byte")
                Else
                    strPackageStatus = strPackageStatus & vbCrLf & PF.GetWording("TabPage_GeneralSetting_totalspace", True) & " "
                End If
            End If
        End If

        If PF.IsPrivateClient AndAlso Not PF.GetPrivateClientShowExpireDate Then

        Else
            If IsDate(SAPI.Package_expire) Then
                ' DateDiff by Year counts calendar-year boundaries, and an expiry more than 50 of
                ' them away is left out. A value that is not a date is appended exactly as
                ' received.
                If DateDiff(DateInterval.Year, Now, CDate(SAPI.Package_expire)) > 50 Then
                    '不顯示使用期限
                Else
                    strPackageStatus = strPackageStatus & vbCrLf & PF.GetWording("panel_expiration_data", True) & Format(CDate(SAPI.Package_expire), "yyyy/MM/dd")
                End If
            Else
                strPackageStatus = strPackageStatus & vbCrLf & PF.GetWording("panel_expiration_data", True) & SAPI.Package_expire
            End If
        End If

        Label_NewAccountInfo_text.Text = Label_NewAccountInfo_text.Text & vbCrLf & vbCrLf & strPackageStatus

        Dim strReferralMsg As String
        ' Capacity in MB divided by 1024 gives GB. For example, 1,048,576 gives 1024, which is at
        ' least 1000 and picks the "_time" wordings, while 5120 gives 5 and picks the plain
        ' referral wordings.
        If CInt(SAPI.Package_capacity) / 1024 >= 1000 Then
            strReferralMsg = PF.GetWording("Referral_time", True) & vbCrLf & PF.GetWording("free.description.upgrade.time.04", True)
        Else
            strReferralMsg = PF.GetWording("Referral", True) & vbCrLf & PF.GetWording("free.description.upgrade.04", True)
        End If

        Label_WhatIsSync_Title.Text = PF.GetWording("oobe2_body6_title", True)
        Label_WhatIsSync_Text.Text = PF.GetWording("oobe2_body6_body1", True)

        Label_Aransomware_Title.Text = PF.GetWording("oobe7_title", True)
        Label_Aransomware_Text.Text = PF.GetWording("oobe7_body", True)

        ' The private-client wording runs after the general labels, so it overwrites the account
        ' title set above.
        If PF.IsPrivateClient Then
            Load_Omnistor_OOBE_Wording()
        End If

        ' Runs only after TextBox_UserSelect is filled, because the free-space lookup matches a
        ' drive by the box's first letter.
        ShowWebstorageUsedSpace()
        ShowNowStep()
    End Sub

    ''' <summary>
    ''' Fills the private-client page labels, replacing "%account%" with the UID part before "@",
    ''' using the same rule as the general title. The folder box starts from the stored path and is
    ''' compared with it again when the wizard finishes.
    ''' </summary>
    Private Sub Load_Omnistor_OOBE_Wording()
        Dim strUID As String = PF.GetUID
        Label_NewAccountInfo_Title.Text = PF.GetWording("WebStorage_oobe_3-1", True) & vbCrLf & PF.GetWording("WebStorage_oobe_3-1_ID", True)
        If strUID.IndexOf("@") > 0 Then
            Label_Omnistor_1_Title.Text = PF.GetWording("intro_0_title", True).Replace("%account%", strUID.Substring(0, strUID.IndexOf("@")))
        Else
            Label_Omnistor_1_Title.Text = PF.GetWording("intro_0_title", True).Replace("%account%", strUID)
        End If
        Label_Omnistor_1_Des.Text = PF.GetWording("intro_0_message", True)

        Label_Omnistor_2_Title.Text = PF.GetWording("TabPage_MySyncFolderPath", True)
        Label_Omnistor_2_selSyncFolder.Text = PF.GetWording("MySync_SetMySyncFolderPath", True)

        Button_omnistor_2_selSyncFolder.Text = PF.GetWording("Button_Browse", True)
        TextBox_omnistor_2_selSyncFolder.Text = PF.MySyncFolderState_MySyncFolderPath


    End Sub

    Private Sub Button_omnistor_2_selSyncFolder_Click(sender As Object, e As EventArgs) Handles Button_omnistor_2_selSyncFolder.Click
        ' Cancelling the dialog leaves this empty, which fails Directory.Exists below and exits
        ' without changing the box.
        Dim mySyncFolderPath As String = ""

        Dim fb As New FolderBrowserDialog
        If fb.ShowDialog = Windows.Forms.DialogResult.OK Then
            mySyncFolderPath = fb.SelectedPath
        End If

        If Not IO.Directory.Exists(mySyncFolderPath) Then
            Exit Sub
        Else
            ' A path of three characters or fewer, such as "D:\", is a drive root. It is rejected
            ' unless the client version contains "(POC)" after its first character.
            If mySyncFolderPath.Length <= 3 AndAlso PF.ClientVersion.IndexOf("(POC)") <= 0 Then
                Exit Sub
            End If
        End If

        ' A folder matched by PF.Backup_IsInRule is refused with a message. Only the text box
        ' changes here; the stored path is updated when the wizard finishes.
        If PF.Backup_IsInRule(mySyncFolderPath, False) Then
            MsgBox(PF.GetWording("Form_backup_notsync", True), MsgBoxStyle.OkOnly, PF.PRODUCT_NAME & " " & AP_Name)
            Exit Sub
        End If

        TextBox_omnistor_2_selSyncFolder.Text = mySyncFolderPath
    End Sub



    ''' <summary>
    ''' Shows used remote space and local free space when the remote used value is at least 5, in
    ''' the same MB unit as capacity. Below that, the label and the selective-sync button are
    ''' hidden.
    ''' </summary>
    Private Sub ShowWebstorageUsedSpace()
        Dim _Free As Long = 0
        Dim _Used As Long = 0

        If CInt(SAPI.Package_usedCapacity) >= 5 Then
            Try
                _Used = SAPI.Package_usedCapacity
            Catch ex As Exception

            End Try
            Try
                For i = 0 To My.Computer.FileSystem.Drives.Count - 1
                    If My.Computer.FileSystem.Drives.Item(i).DriveType = IO.DriveType.Fixed Then
                        ' Matches a fixed drive whose Name starts with the uppercased first
                        ' character of the box, so "d:\Sync" matches "D:\". A later match
                        ' overwrites an earlier one.
                        If My.Computer.FileSystem.Drives.Item(i).Name.StartsWith(TextBox_UserSelect.Text.ToUpper.Substring(0, 1)) Then
                            _Free = My.Computer.FileSystem.Drives.Item(i).AvailableFreeSpace
                        End If
                    End If
                Next
                '如果沒有找到，則用第一個
                If _Free = 0 Then
                    For i = 0 To My.Computer.FileSystem.Drives.Count - 1
                        If My.Computer.FileSystem.Drives.Item(i).DriveType = IO.DriveType.Fixed Then
                            _Free = My.Computer.FileSystem.Drives.Item(i).AvailableFreeSpace
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try

            ' _Used is in MB and is converted to bytes, while AvailableFreeSpace is already in
            ' bytes.
            Label_SelectSunc_Text1.Text = PF.GetWording("webstorage_used_space", True).Replace("%value%", PF.SizeStrFromLength(_Used * 1024 * 1024, "0 Byte")) & vbCrLf & PF.GetWording("local_available_space", True).Replace("%value%", PF.SizeStrFromLength(_Free, "0 Byte"))

            Button_SelectSync.Text = PF.GetWording("selective_sync_setting_btn", True)
            Button_SelectSync.Visible = True
        Else
            Label_SelectSunc_Text1.Text = ""
            Label_SelectSunc_Text1.Visible = False
            Button_SelectSync.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Hides Back on the first page, maps NowStep to a tab through StepArray, and renames Next on
    ''' the last page. It also refreshes the space text whenever tab 6 is shown and rewrites the
    ''' page counter.
    ''' </summary>
    Private Sub ShowNowStep()
        If NowStep = 0 Then
            PictureBox_PStep.Visible = False
            Button_Op_Back.Visible = False
        Else
            PictureBox_PStep.Visible = True
            ' Next is hidden on the last page, where Button_Op_OK takes its place.
            Button_Op_Next.Visible = (NowStep <> StepArray.Count - 1)

            PictureBox_PStep.Visible = True
            Button_Op_Back.Visible = True
        End If

        If NowStep = StepArray.Count - 1 Then
            Button_Op_Next.Text = PF.GetWording("systemtray_open", True)
        Else
            Button_Op_Next.Text = PF.GetWording("Button_Next", True)
        End If

        If StepArray(NowStep) IsNot Nothing Then
            ' StepArray stores tab indexes, so NowStep 3 in the full run selects tab 2, not tab 3.
            TabControl_Wizard.SelectedIndex = CInt(StepArray(NowStep))
        End If

        Try
            If TabControl_Wizard.SelectedIndex = 6 Then
                ShowWebstorageUsedSpace()
            End If
        Catch ex As Exception

        End Try

        ' "+" binds tighter than "&", so NowStep 2 with six steps gives "3/6".
        Me.Label_PageCount.Text = NowStep + 1 & "/" & StepArray.Count
    End Sub

    ''' <summary>
    ''' Always returns True. Its only effect is to set PF.PopNewPopWindows to the system-tray
    ''' wording when the next page is tab 4.
    ''' </summary>
    Private Function NextStepCheck() As Boolean
        Dim x As Boolean = True

        If StepArray(NowStep + 1) = 4 Then
            PF.PopNewPopWindows = PF.GetWording("oobe2_body5_systemtray", True)
        End If

        Return x
    End Function

    ''' <summary>
    ''' Opens the clicked link's LinkData. If reading it fails, an empty string is passed on, and a
    ''' failure when opening is swallowed too.
    ''' </summary>
    Private Sub LinkLabel_NoLongerSupp_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Dim _url As String = ""
        Try
            _url = e.Link.LinkData
        Catch ex As Exception

        End Try

        Try
            OpenUrl(_url, False)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as LinkLabel_NoLongerSupp_LinkClicked, except that True is passed as OpenUrl's
    ''' second argument.
    ''' </summary>
    Private Sub LinkLabel_Upgrade_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Dim _url As String = ""
        Try
            _url = e.Link.LinkData
        Catch ex As Exception

        End Try

        Try
            OpenUrl(_url, True)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same checks as Button_omnistor_2_selSyncFolder_Click: a cancelled dialog, a drive root, or a
    ''' folder matched by Backup_IsInRule all leave the box unchanged.
    ''' </summary>
    Private Sub Button_UserSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_UserSelect.Click
        Dim mySyncFolderPath As String = ""

        Dim fb As New FolderBrowserDialog
        If fb.ShowDialog = Windows.Forms.DialogResult.OK Then
            mySyncFolderPath = fb.SelectedPath
        End If

        If Not IO.Directory.Exists(mySyncFolderPath) Then
            Exit Sub
        Else
            If mySyncFolderPath.Length <= 3 AndAlso PF.ClientVersion.IndexOf("(POC)") <= 0 Then
                Exit Sub
            End If
        End If

        If PF.Backup_IsInRule(mySyncFolderPath, False) Then
            MsgBox(PF.GetWording("Form_backup_notsync", True), MsgBoxStyle.OkOnly, PF.PRODUCT_NAME & " " & AP_Name)
            Exit Sub
        End If

        TextBox_UserSelect.Text = mySyncFolderPath
    End Sub

    Private Sub PictureBox_PStep_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox_PStep.Click
        ' The button is disabled while the handler runs, so a forwarded PerformClick cannot
        ' re-enter it.
        PictureBox_PStep.Enabled = False

        If NowStep > 0 Then
            NowStep = NowStep - 1
            ' After stepping back, NowStep is never the last page, so Next is restored and OK is
            ' hidden. On page 0 nothing moves, but ShowNowStep still refreshes.
            If NowStep <> StepArray.Count - 1 Then
                PictureBox_NStep.Visible = True
                Button_Op_Next.Visible = True
                Button_Op_OK.Visible = False
            End If
        Else
            'first
        End If
        ShowNowStep()

        PictureBox_PStep.Enabled = True
    End Sub

    ''' <summary>
    ''' Position in StepArray, not a tab index.
    ''' </summary>
    Private NowStep As Integer = 0
    ''' <summary>
    ''' Integer tab indexes in display order, filled once in WizardForm_Load.
    ''' </summary>
    Private StepArray As New ArrayList
    Private Sub PictureBox_NStep_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox_NStep.Click
        If NextStepCheck() Then

        Else
            Exit Sub
        End If

        PictureBox_NStep.Enabled = False
        ' On the last page, Next closes with OK directly and skips the folder saving and popup
        ' choice done in Button_Op_OK_Click.
        If NowStep = StepArray.Count - 1 Then
            Button_Op_Back.Enabled = False
            Button_Op_OK.Enabled = False

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            NowStep = NowStep + 1
            ' Reaching the last page swaps Next for OK.
            If NowStep = StepArray.Count - 1 Then
                PictureBox_NStep.Visible = False
                Button_Op_Next.Visible = False
                Button_Op_OK.Visible = True
            End If
        End If
        ShowNowStep()

        PictureBox_NStep.Enabled = True
    End Sub

    ''' <summary>
    ''' Opens a fixed address whatever link range was clicked.
    ''' </summary>
    Private Sub LinkLabel_AccessAnyWhere_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_AccessAnyWhere.LinkClicked
        OpenUrl("https://www.cloudsync.example", False)
    End Sub

    Private Sub Label_NewAccountInfo_R1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)

        OpenUrl("https://service.cloudsync.example/referral/", True)
    End Sub

    ''' <summary>
    ''' Looks up the folder named "MySyncFolder" under PF.FolderID_SyncFolder. A lookup exception or
    ''' a blank FID yields BrowserFail. Otherwise it adds the counts of the file and folder lists
    ''' from API_BrowseFolder, with a null list counting as zero. Exceptions from API_BrowseFolder
    ''' are not caught here and reach the caller's Try.
    ''' </summary>
    Private Function CheckMySyncFolderHaFdItem() As MySyncFolderStatus
        CheckMySyncFolderHaFdItem = MySyncFolderStatus.BrowserFail

        Dim FolderNodeFiles As XmlNodeList = Nothing
        Dim FolderNodeFolder As XmlNodeList = Nothing
        Dim _itemCount As Long = 0

        Dim MySyncFolderFID As String = ""
        Try
            MySyncFolderFID = SAPI.API_Propfind(PF.FolderID_SyncFolder, "MySyncFolder", 0).FID
        Catch ex As Exception

        End Try

        If Trim(MySyncFolderFID) <> "" Then
            SAPI.API_BrowseFolder(MySyncFolderFID, FolderNodeFiles, FolderNodeFolder)

            If FolderNodeFiles IsNot Nothing Then
                _itemCount += FolderNodeFiles.Count
            End If
            If FolderNodeFolder IsNot Nothing Then
                _itemCount += FolderNodeFolder.Count
            End If

            If _itemCount > 0 Then
                CheckMySyncFolderHaFdItem = MySyncFolderStatus.HadFitem
            Else
                CheckMySyncFolderHaFdItem = MySyncFolderStatus.NoneFitem
            End If
        Else
            CheckMySyncFolderHaFdItem = MySyncFolderStatus.BrowserFail
        End If
    End Function

    ''' <summary>
    ''' Forwards to PictureBox_NStep, which must be a Button for the cast to succeed. Any exception
    ''' is swallowed.
    ''' </summary>
    Private Sub Button_Op_Next_Click(sender As Object, e As EventArgs) Handles Button_Op_Next.Click
        Try
            Dim o As Button = Nothing
            o = PictureBox_NStep
            o.PerformClick()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Forwards to PictureBox_PStep in the same way.
    ''' </summary>
    Private Sub Button_Op_Back_Click(sender As Object, e As EventArgs) Handles Button_Op_Back.Click
        Try
            Dim o As Button = Nothing
            o = PictureBox_PStep
            o.PerformClick()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button_Op_OK_Click(sender As Object, e As EventArgs) Handles Button_Op_OK.Click
        ' All three buttons are disabled first, so a second click cannot start the finish steps
        ' again while the calls below block.
        Button_Op_OK.Enabled = False
        Button_Op_Next.Enabled = False
        Button_Op_Back.Enabled = False

        Dim strWizardMsg As String = ""
        '同步UID
        Try
            ' Writes the current UID into the "CurrentUser" value of a per-user registry key; a
            ' failure is ignored.
            Dim _UID As String = PF.GetUID
            Dim OmniStoreRegPath As String = "SOFTWARE\OBSAZA\OmniStore\YoStore"
            Using key As Microsoft.Win32.RegistryKey = PF.OpenCurrentUserReg(OmniStoreRegPath, True)
                key.SetValue("CurrentUser", _UID)
            End Using
        Catch ex As Exception

        End Try

        If PF.IsPrivateClient Then
            Try
                ' Only when the chosen folder differs from the stored one, the running service is
                ' killed and a folder at the root of the system default disk is deleted
                ' recursively before the new path is stored. A failed delete is ignored, so the
                ' path is still saved.
                If PF.MySyncFolderState_MySyncFolderPath <> TextBox_omnistor_2_selSyncFolder.Text Then
                    PF.KillRunningAWSservice()
                    Try
                        IO.Directory.Delete(PF.GetSystemDefaultDisk & "aws", True)
                    Catch ex As Exception

                    End Try

                    PF.MySyncFolderState_MySyncFolderPath = TextBox_omnistor_2_selSyncFolder.Text
                End If
            Catch ex As Exception

            End Try
        Else
            Try
                If PF.MySyncFolderState_MySyncFolderPath <> TextBox_UserSelect.Text Then
                    PF.KillRunningAWSservice()
                    Try
                        IO.Directory.Delete(PF.GetSystemDefaultDisk & "aws", True)
                    Catch ex As Exception

                    End Try

                    PF.MySyncFolderState_MySyncFolderPath = TextBox_UserSelect.Text
                End If
            Catch ex As Exception

            End Try
        End If

        '同步BusinessFolderPath
        Try
            ' For business accounts only, the business folder is placed beside the sync folder.
            ' For example, "D:\Sync\MySyncFolder" has parent "D:\Sync", so the business folder
            ' becomes "D:\Sync\" followed by the default business name.
            If SAPI.Business_IsBusinessAccount Then
                Dim _myfolder As New IO.DirectoryInfo(If(PF.IsPrivateClient, TextBox_omnistor_2_selSyncFolder.Text, TextBox_UserSelect.Text))
                PF.Business_BusinessFolderPath = _myfolder.Parent.FullName & "\" & PF.GetPrivateClientLocalBusinessDefaultName()
                _myfolder = Nothing
            End If
        Catch ex As Exception

        End Try

        '預設分享文件路徑CollaborationFolder
        Try
            ' The collaboration folder also sits beside the sync folder. For example,
            ' "D:\Sync\MySyncFolder" gives "D:\Sync\CollaborationFolder", or "ShareToMeFolder" for
            ' a private client.
            Dim _myfolder As New IO.DirectoryInfo(If(PF.IsPrivateClient, TextBox_omnistor_2_selSyncFolder.Text, TextBox_UserSelect.Text))
            If PF.IsPrivateClient Then
                PF.Collaboration_MyCollaborationPath = _myfolder.Parent.FullName & "\ShareToMeFolder"
            Else
                PF.Collaboration_MyCollaborationPath = _myfolder.Parent.FullName & "\CollaborationFolder"
            End If
            _myfolder = Nothing
        Catch ex As Exception

        End Try

        '預設TeamFolder路徑
        Try
            Dim _myfolder As New IO.DirectoryInfo(If(PF.IsPrivateClient, TextBox_omnistor_2_selSyncFolder.Text, TextBox_UserSelect.Text))
            Dim strFolder As String = _myfolder.Parent.FullName
            If PF.IsPrivateClient Then
                ' The IIf adds a separator only when the parent lacks one. For example,
                ' "E:\MySyncFolder" has parent "E:\", which gives "E:\TeamFolder".
                PF.TeamFolder_TeamFolderPath = strFolder & IIf(strFolder.EndsWith("\"), "", "\") & PF.GetPrivateClientLocalTeamDefaultName()
            Else
                PF.TeamFolder_TeamFolderPath = strFolder & IIf(strFolder.EndsWith("\"), "", "\") & "TeamFolder"
            End If

            _myfolder = Nothing
        Catch ex As Exception

        End Try

        strWizardMsg = ""
        Dim b As MySyncFolderStatus
        Try
            ' Probes up to three times while the result is BrowserFail. After three failures, the
            ' oobe2_body6_body1 wording is used. HadFitem gives welcome_bubble_msg, and NoneFitem
            ' gives the same wording as failure. An exception from the probe skips setting
            ' PF.PopNewPopWindows.
            b = CheckMySyncFolderHaFdItem()
            If b = MySyncFolderStatus.BrowserFail Then
                b = CheckMySyncFolderHaFdItem()
                If b = MySyncFolderStatus.BrowserFail Then
                    b = CheckMySyncFolderHaFdItem()
                    If b = MySyncFolderStatus.BrowserFail Then
                        strWizardMsg = PF.GetWording("oobe2_body6_body1", True)
                    End If
                End If
            End If

            If strWizardMsg = "" Then
                If b = MySyncFolderStatus.HadFitem Then
                    strWizardMsg = PF.GetWording("welcome_bubble_msg", True)
                Else
                    strWizardMsg = PF.GetWording("oobe2_body6_body1", True)
                End If
            End If
            PF.PopNewPopWindows = strWizardMsg
        Catch ex As Exception

        End Try

        '立即同步數字 
        PF.StatusShowNumber_Sync = 10
        ' These two settings are applied even when the probe or the folder steps above failed.
        PF.DisableSync = False

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

        Try
            ' Re-enables the buttons after Close, inside a Try in case the closed form's controls
            ' can no longer be touched.
            Button_Op_OK.Enabled = True
            Button_Op_Next.Enabled = True
            Button_Op_Back.Enabled = True
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button_SelectSync_Click(sender As Object, e As EventArgs) Handles Button_SelectSync.Click
        ' Disabled while the selective-sync form is shown. The folder list is reloaded on each
        ' click, and the change flag is only ever set to True here, never reset.
        Button_SelectSync.Enabled = False

        LoadSelectiveSyncFolderList()
        If ShowSelectiveSyncForm(SelectiveSyncFolderList) Then
            SelectiveSyncChangeFlag = True

        End If

        Button_SelectSync.Enabled = True
    End Sub

End Class
End Namespace
