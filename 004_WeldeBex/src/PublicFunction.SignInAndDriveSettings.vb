' Keeps per-user settings and UI helpers on the partial PublicFunction class. String and flag
' properties are stored through GetSettingValue and SetSettingValue, while drive, big-packer and
' bookmark values live in per-user registry keys built from GetRealProductCurrentUserRegPath plus
' GetUID. API_BACKUP_PCLIST_XML combines a ServerAPI folder listing with the account's backup-slot
' limit from API_Get_Backup_PCs into a <pclist> XML string. ChangeFormLanguage and
' ChangeFormLabelFontToSystemFort walk a control tree recursively, taking text from GetWording and
' fonts from GetFontNameByLanguageSet. Most members swallow exceptions and fall back to empty
' strings, zero or False instead of throwing.
Imports System.Globalization
Imports System.Xml
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.IO
Imports Newtonsoft.Json

Partial Public Class PublicFunction
    ''' <summary>
    ''' Held only in memory through Sync_First_Run_Status; nothing here writes it to settings or the
    ''' registry.
    ''' </summary>
    Private in_Sync_First_Run_Status As Integer

    ''' <summary>
    ''' Cache for IsPrivateClient. The file probe runs only while this is -1; once it holds 0 or 1
    ''' that answer is reused without touching the disk again.
    ''' </summary>
    Private inIsPrivateClient As Integer

    ''' <summary>
    ''' Written as a side effect of API_BACKUP_PCLIST_XML with the number of real PC entries
    ''' returned by the server, not counting placeholder slots.
    ''' </summary>
    Public Backup_PC_Count As Integer

    ''' <summary>
    ''' Cipher object used by the string encrypt and decrypt wrappers at the end of the class; while
    ''' it is Nothing, both wrappers return an empty string.
    ''' </summary>
    Private inAES As CRijndael

    Public Property HomeCloud_Local_SSL_Port() As String
        Get
            Return GetSettingValue("HCLSSLPort", "", False)
        End Get
        Set(value As String)
            SetSettingValue("HCLSSLPort", value, False)
        End Set
    End Property

    Public Property OpenID_RequestReturn() As String
        Get
            Return GetSettingValue("OIDRR", "", False)
        End Get
        Set(value As String)
            SetSettingValue("OIDRR", value, False)
        End Set
    End Property

    Public Property OpenID_KeyCloakLoginReturn() As String
        Get
            Return GetSettingValue("KCLR", "", False)
        End Get
        Set(value As String)
            SetSettingValue("KCLR", value, False)
        End Set
    End Property

    Public Property OpenID2_RequestReflashToekn() As String
        Get
            Return GetSettingValue("OIDRR2R", "", False)
        End Get
        Set(value As String)
            SetSettingValue("OIDRR2R", value, False)
        End Set
    End Property

    Public Property OpenID2_UserLoginOpenId() As Boolean
        Get
            ' Only the stored text "1" counts as True; a missing value falls back to "0", and any
            ' other text also reads as False.
            If GetSettingValue("LoginOID", "0", True) = "1" Then
                Return True
            End If
            Return False
        End Get
        Set(value As Boolean)
            If value Then
                SetSettingValue("LoginOID", "1", True)
            Else
                SetSettingValue("LoginOID", "0", True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' 登入時是否使用 SAML
    ''' </summary>
    Public Property SSO_LoginInSAML() As Boolean
        Get
            ' The default is empty, so a setting that was never written reads as False, the same
            ' as "0".
            If GetSettingValue("SSOLIS", "", False) = "1" Then
                Return True
            End If
            Return False
        End Get
        Set(value As Boolean)
            If value Then
                SetSettingValue("SSOLIS", "1", False)
            Else
                SetSettingValue("SSOLIS", "0", False)
            End If
        End Set
    End Property

    Public Property SAPI_PrivateWebUrl() As String
        Get
            Return GetSettingValue("WebSite", "", False)
        End Get
        Set(value As String)
            SetSettingValue("WebSite", value, False)
        End Set
    End Property


    ''' <summary>
    ''' Not persisted: the value resets with each new PublicFunction instance.
    ''' </summary>
    Public Property Sync_First_Run_Status() As Integer
        Get
            Return in_Sync_First_Run_Status
        End Get
        Set(value As Integer)
            in_Sync_First_Run_Status = value
        End Set
    End Property


    ''' <summary>
    ''' 檢查是否為 OEM / PrivateClient
    ''' </summary>
    Public ReadOnly Property IsPrivateClient() As Boolean
        Get
            If inIsPrivateClient = -1 Then
                ' Either resource file under WorkFolder's Language folder marks the client as
                ' private; the two checks differ only in the file they probe.
                If IO.File.Exists(WorkFolder() & "Language\PrivateCloud.resx") Then
                    inIsPrivateClient = 1
                ElseIf IO.File.Exists(WorkFolder() & "Language\HomeCloud.resx") Then
                    inIsPrivateClient = 1
                Else
                    inIsPrivateClient = 0
                End If
            End If
            Return (inIsPrivateClient = 1)
        End Get
    End Property


    ''' <summary>
    ''' 取得 APP Backup Enable
    ''' </summary>
    ''' <remarks>一般版本，預設為 True, HomeCloud 才會存在為 False 的可能，是否打開關閉按鈕要看 KC 再處理.</remarks>
    Public ReadOnly Property APP_Function_Backup_Enable() As Boolean
        Get
            ' Non-private clients always report True; private ones defer to
            ' GetPrivateClientBackupEnable.
            If IsPrivateClient Then
                If GetPrivateClientBackupEnable Then
                    Return True
                End If
                Return False
            Else
                Return True
            End If
        End Get
    End Property


#Region " Popup detail "

    Public Property PopupNotShowAgain(ByVal inPopupType As String) As Boolean
        Get
            ' Each popup type gets its own key, e.g. type "Welcome" is stored as
            ' "PopupNS_Welcome".
            If GetSettingValue("PopupNS_" & inPopupType, "", False) = "1" Then
                Return True
            End If
            Return False
        End Get
        Set(value As Boolean)
            If value Then
                SetSettingValue("PopupNS_" & inPopupType, "1", False)
            Else
                ' False removes the key instead of writing "0"; the getter treats a missing key as
                ' False, so both cases read the same.
                DelSettingValue("PopupNS_" & inPopupType)
            End If
        End Set
    End Property

    Public Property PopupCount(ByVal inPopupType As String) As Integer
        Get
            Dim tmpRV As Integer = 0
            ' A stored value that is not an integer makes CInt throw, and the catch leaves the
            ' result at 0.
            Try
                tmpRV = CInt(GetSettingValue("PopupC_" & inPopupType, "0", False))
            Catch ex As Exception
            End Try

            Return tmpRV
        End Get
        Set(value As Integer)
            SetSettingValue("PopupC_" & inPopupType, CStr(value), False)
        End Set
    End Property


    Public Property Drive_LockUpMyDrive() As Boolean
        Get
            Try
                ' CreateSubKey opens the key or creates it when absent, so even reading this
                ' property creates the DriveSetting key path for the current UID.
                Dim RK As RegistryKey = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\DriveSetting", RegistryKeyPermissionCheck.ReadWriteSubTree)
                ' Only the exact value "1" means locked; the setter writes an empty string rather
                ' than deleting the value when turning it off.
                Drive_LockUpMyDrive = (RK.GetValue("EWP", "") = "1")
                RK.Close()
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(value As Boolean)
            Try
                Dim RK As RegistryKey = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\DriveSetting", RegistryKeyPermissionCheck.ReadWriteSubTree)
                If value Then
                    RK.SetValue("EWP", "1")
                Else
                    RK.SetValue("EWP", "")
                End If
                RK.Close()
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property Drive_MySyncFolder_ID() As String
        Get
            Try
                ' As with Drive_LockUpMyDrive, reading creates the DriveSetting key if it does not
                ' exist; any registry failure yields an empty ID.
                Dim RK As RegistryKey = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\DriveSetting", RegistryKeyPermissionCheck.ReadWriteSubTree)
                Dim tmpRV As String = CStr(RK.GetValue("MySyncFolderID", ""))
                RK.Close()
                Return tmpRV
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(value As String)
            Try
                Dim RK As RegistryKey = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\DriveSetting", RegistryKeyPermissionCheck.ReadWriteSubTree)
                RK.SetValue("MySyncFolderID", value)
                RK.Close()
            Catch ex As Exception
            End Try
        End Set
    End Property


#End Region


    ''' <summary>
    ''' 取得由 Webservice 所建立的 <pclist></pclist> xml 字串
    ''' </summary>
    Public Function API_BACKUP_PCLIST_XML() As String

        ' Builds one <pc> element per backup slot. Real PCs from the server come first, then
        ' placeholders up to the account's maximum, so the list length is the larger of the two
        ' counts.
        Dim tmpIndexID As String = ""
        Dim PC_Name As String
        ' "1" marks the entry treated as this PC's slot, "0" any other entry.
        Dim reSyncD As String '"0"=To be select PC
        ' Becomes 1 once an entry has been given islocal "1", so at most one placeholder is
        ' offered as this PC's slot.
        Dim reFirst As Integer = 0
        Dim reStatus As String

        Dim y As Integer = 0

        Dim PCNode As XmlNodeList = Nothing
        Dim dispNode As XmlNodeList = Nothing

        Dim tmpRV As String = ""

        Dim i_MaxP As Integer = 0

        Dim tSAPI As ServerAPI = ServerAPI.GetServerAPI(Me, False, "")
        ' If the backup root listing fails, an empty list is returned without asking for the slot
        ' limit.
        If Not tSAPI.API_BrowseFolder("system.backup.root", PCNode, dispNode) Then
            Return "<pclist></pclist>"
        End If


        Try
            Try
                Dim nXMLDOC As XmlDocument
                Dim nObsaza As XmlElement, nButton As XmlElement
                Try
                    nXMLDOC = New XmlDocument
                    ' Clearing the resolver stops the document from fetching external resources.
                    nXMLDOC.XmlResolver = Nothing
                    nObsaza = nXMLDOC.CreateElement("pclist")
                    nXMLDOC.AppendChild(nObsaza)

                    Try
                        i_MaxP = API_Get_Backup_PCs()
                        ' IIf evaluates both branches, which is harmless here. Example: 2 PCs on
                        ' the server and a limit of 4 give a last index of 3, so indexes 2 and 3
                        ' become placeholders. With 0 PCs and a limit of 0 the last index is -1
                        ' and the loop never runs.
                        Dim inCloneLoopValue As Integer = CInt(IIf(dispNode.Count >= i_MaxP, dispNode.Count - 1, i_MaxP - 1))
                        Backup_PC_Count = dispNode.Count
                        y = 0
                        Do Until y > inCloneLoopValue
                            ' Past the real entries: emit a placeholder with id "-999999", the
                            ' disabled-slot wording and status "a". The first placeholder gets
                            ' islocal "1" unless a real entry already matched; later ones get "0".
                            If y > dispNode.Count - 1 Then
                                tmpIndexID = "-999999"
                                PC_Name = GetWording("FormBackupEntry_PCNAME_DISABLE", True)
                                reStatus = "a"
                                If reFirst = 1 Then
                                    reSyncD = "0"
                                Else
                                    reFirst = 1
                                    reSyncD = "1"
                                End If
                            Else
                                Try
                                    ' A missing <id> or <display> child raises an exception, which
                                    ' is caught and turned into an empty value so the entry is
                                    ' still emitted.
                                    tmpIndexID = dispNode.Item(y).SelectNodes("id").Item(0).InnerText
                                Catch ex As Exception
                                    tmpIndexID = ""
                                End Try
                                Try
                                    PC_Name = dispNode.Item(y).SelectNodes("display").Item(0).InnerText
                                Catch ex As Exception
                                    PC_Name = ""
                                End Try
                                Try
                                    ' Display names come Base64-encoded UTF-8; text that is not
                                    ' valid Base64 produces an empty name.
                                    PC_Name = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(PC_Name))
                                Catch ex As Exception
                                    PC_Name = ""
                                End Try
                                Try
                                    Dim FolderID As String = CStr(Backup_PCFolderID)

                                    Dim isMatch As Boolean = False
                                    ' A match needs Backup_PCFolderID to be a positive number
                                    ' equal to this entry's numeric id. For example, folder ID 57
                                    ' matches id "57" but never id "" or "-999999".
                                    If IsNumeric(FolderID) Then
                                        If CLng(FolderID) > 0 Then
                                            If IsNumeric(tmpIndexID) Then
                                                If CLng(FolderID) = CLng(tmpIndexID) Then
                                                    isMatch = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    If isMatch Then
                                        reSyncD = "1"
                                        ' Real entries are all emitted before placeholders, so a
                                        ' match here always sets reFirst before any placeholder is
                                        ' reached, and every placeholder then gets islocal "0".
                                        reFirst = 1
                                        ' The matched entry's status reflects Backup_Enable: "e"
                                        ' when enabled, "d" when not. Every unmatched real entry
                                        ' is "d".
                                        If Backup_Enable Then
                                            reStatus = "e"
                                        Else
                                            reStatus = "d"
                                        End If
                                    Else
                                        reSyncD = "0"
                                        reStatus = "d"
                                    End If

                                Catch ex As Exception
                                    reSyncD = "0"
                                    reStatus = "d"
                                End Try
                            End If
                            nButton = nXMLDOC.CreateElement("pc")
                            nButton.SetAttribute("id", tmpIndexID)
                            nButton.SetAttribute("name", PC_Name)
                            nButton.SetAttribute("status", reStatus)
                            nButton.SetAttribute("islocal", reSyncD)
                            nObsaza.AppendChild(nButton)
                            y += 1
                        Loop
                    Catch err As Exception
                    End Try

                    ' Any failure inside the loop is swallowed, so the entries built before it are
                    ' still serialized.
                    tmpRV = nXMLDOC.OuterXml
                Catch ex As Exception
                Finally
                    nButton = Nothing
                    nObsaza = Nothing
                    nXMLDOC = Nothing
                End Try
            Catch ex As Exception
            End Try
        Finally
            ' Whatever failed above, the caller never receives an empty string, only the empty
            ' <pclist> wrapper at worst.
            If tmpRV = "" Then
                tmpRV = "<pclist></pclist>"
            End If
        End Try

        Return tmpRV

    End Function

    ''' <summary>
    ''' 取得可備份的總數
    ''' </summary>
    Private Function API_Get_Backup_PCs() As Integer
        ' Parses the user info string as key:value pairs separated by semicolons. For example,
        ' "quota:10;maxbackuppc:3" yields 3. A missing key yields 0.
        Dim tmpRV As Integer = 0

        Dim inSAPI As ServerAPI = ServerAPI.GetServerAPI(Me, False, "")
        Dim tmpUserInfo As String = inSAPI.userPInfo
        ' The cached userPInfo is read first, but it is replaced by fresh data from API_GetInfo
        ' whenever the server is connected; when disconnected the limit is 0.
        If inSAPI.IsConnected() Then
            inSAPI.API_GetInfo()
            tmpUserInfo = inSAPI.userPInfo
        Else
            Return 0
        End If
        If tmpUserInfo = "" Then
            Return 0
        End If

        Dim tmpExchangeArray As String() = tmpUserInfo.Split(";"c)
        Try

            For i As Integer = 0 To tmpExchangeArray.Length - 1
                Dim TmpStr As String = ""

                TmpStr = CStr(tmpExchangeArray(i).Split(":"c).GetValue(0))
                If TmpStr = "maxbackuppc" Then
                    ' If the same key appears twice, the last one wins. A non-numeric value
                    ' throws, ending the loop and keeping whatever was found before.
                    tmpRV = CInt(tmpExchangeArray(i).Split(":"c).GetValue(1))
                End If
            Next
        Catch ex As Exception

        End Try

        Return tmpRV

    End Function

    Public Sub Button_ChangeToEnable(ByVal bt1 As System.Windows.Forms.Button)

        Try
            ' Makes a bitmap 1 width by bt1.Height.
            Dim originalBM As New Bitmap(My.Resources.bt_bg)
            ' Scales the resource to 1 pixel wide at the button's height; the Tile layout below
            ' then repeats it across the full width.
            Dim newBM As New Bitmap(originalBM, 1, bt1.Height)
            originalBM.Dispose()
            Dim oldBM As Image = bt1.BackgroundImage
            bt1.BackgroundImage = newBM
            ' The new image is assigned before the old one is disposed, so the button never holds
            ' a disposed image while its GDI resources are freed.
            If oldBM IsNot Nothing Then oldBM.Dispose()
            ' Set the background layout to Tile.
            bt1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Tile
            bt1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
            bt1.FlatAppearance.BorderSize = 2

            bt1.Enabled = True
        Catch ex As Exception
        End Try

    End Sub

    Public Sub Button_ChangeToDisable(ByVal bt1 As System.Windows.Forms.Button)

        Try
            ' Disabled first, then restyled with the grey background and a flat, borderless look,
            ' the reverse of Button_ChangeToEnable.
            bt1.Enabled = False
            ' Makes a bitmap 1 width by bt1.Height.
            Dim originalBM As New Bitmap(My.Resources.bg_not)
            Dim newBM As New Bitmap(originalBM, 1, bt1.Height)
            originalBM.Dispose()
            Dim oldBM As Image = bt1.BackgroundImage
            bt1.BackgroundImage = newBM
            If oldBM IsNot Nothing Then oldBM.Dispose()
            ' Set the background layout to Tile.
            bt1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Tile

            bt1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            bt1.FlatAppearance.BorderSize = 0
        Catch ex As Exception
        End Try

    End Sub

    Public Sub ChangeFormLabelFontToSystemFort(ByRef inForm As Control)

        Dim ctl As Control = Nothing

        ' Only Labels get the new font, keeping their size and style. Any other control with
        ' children is searched recursively, but a Label's own children are not.
        For Each ctl In inForm.Controls

            Try
                If TypeOf (ctl) Is System.Windows.Forms.Label Then
                    Dim tmpCtl As System.Windows.Forms.Label = Nothing
                    Try
                        tmpCtl = CType(ctl, Label)
                        Dim tmpFont As Font = New Font(GetFontNameByLanguageSet(), tmpCtl.Font.SizeInPoints, tmpCtl.Font.Style)
                        tmpCtl.Font = tmpFont
                    Catch ex As Exception
                    End Try
                ElseIf ctl.Controls.Count > 0 Then
                    ChangeFormLabelFontToSystemFort(ctl)
                End If
            Catch ex As Exception
            End Try

        Next


    End Sub

    Public Sub ChangeFormLanguage(ByRef inForm As Control, ByVal inFormName As String, Optional ByVal NoPvalueP As Boolean = False)

        Dim ctl As Control = Nothing
        Dim word As String = ""

        Dim ctl3 As System.Windows.Forms.Label = Nothing
        Dim ctl4 As System.Windows.Forms.Label = Nothing
        Dim ctl5 As System.Windows.Forms.Button = Nothing
        Dim ctl6 As System.Windows.Forms.MaskedTextBox = Nothing

        Try
            If TypeOf (inForm) Is System.Windows.Forms.Form Then
                ' The form title uses the key "Form<name>_Label_Title" and is applied only when
                ' the wording is non-empty, so the designer title survives a missing entry.
                word = GetWording("Form" & inFormName & "_Label_Title", True)
                If NoPvalueP Then
                    ' With NoPvalueP set, the placeholders %value% and %value1% to %value4% are
                    ' stripped from the wording instead of being left for the caller to fill.
                    word = word.Replace("%value%", "")
                    word = word.Replace("%value1%", "")
                    word = word.Replace("%value2%", "")
                    word = word.Replace("%value3%", "")
                    word = word.Replace("%value4%", "")
                End If
                If Not word = "" Then
                    inForm.Text = word
                End If
            End If

        Catch ex As Exception
        End Try


        For Each ctl In inForm.Controls

            Try

                If TypeOf (ctl) Is System.Windows.Forms.Label Then
                    ctl3 = CType(ctl, Label)
                    ' Labels are keyed "Form<name>_<control name>", and their text is assigned
                    ' even when the wording is empty, which clears the label.
                    word = GetWording("Form" & inFormName & "_" & ctl3.Name, True)

                    If NoPvalueP Then
                        word = word.Replace("%value%", "")
                        word = word.Replace("%value1%", "")
                        word = word.Replace("%value2%", "")
                        word = word.Replace("%value3%", "")
                        word = word.Replace("%value4%", "")
                    End If

                    ctl3.Text = word

                    ' RightToLeft is only ever switched on here, never reset to No, so a control
                    ' stays right-to-left after a language change.
                    If LangIsRightToLeft() Then
                        ctl3.RightToLeft = System.Windows.Forms.RightToLeft.Yes
                    End If

                    Try
                        Dim tmpFont As Font = New Font(GetFontNameByLanguageSet(), ctl3.Font.SizeInPoints, ctl3.Font.Style)
                        ctl3.Font = tmpFont
                    Catch ex As Exception
                    End Try

                ElseIf TypeOf (ctl) Is System.Windows.Forms.LinkLabel Then
                    ctl4 = CType(ctl, LinkLabel)
                    word = GetWording("Form" & inFormName & "_" & ctl4.Name, True)

                    If NoPvalueP Then
                        word = word.Replace("%value%", "")
                        word = word.Replace("%value1%", "")
                        word = word.Replace("%value2%", "")
                        word = word.Replace("%value3%", "")
                        word = word.Replace("%value4%", "")
                    End If

                    ctl4.Text = word

                    If LangIsRightToLeft() Then
                        ctl4.RightToLeft = System.Windows.Forms.RightToLeft.Yes
                    End If

                ElseIf TypeOf (ctl) Is System.Windows.Forms.MaskedTextBox Then
                    ctl6 = CType(ctl, MaskedTextBox)
                    word = GetWording("Form" & inFormName & "_" & ctl6.Name, True)

                    If NoPvalueP Then
                        word = word.Replace("%value%", "")
                        word = word.Replace("%value1%", "")
                        word = word.Replace("%value2%", "")
                        word = word.Replace("%value3%", "")
                        word = word.Replace("%value4%", "")
                    End If

                    If Not word = "" Then
                        ' A masked box's text is also copied into Tag, and only non-empty wording
                        ' is applied.
                        ctl6.Tag = word
                        ctl6.Text = word
                    End If

                    If LangIsRightToLeft() Then
                        ctl6.RightToLeft = System.Windows.Forms.RightToLeft.Yes
                    End If

                ElseIf TypeOf (ctl) Is System.Windows.Forms.Button Then

                    ctl5 = CType(ctl, Button)
                    ' Buttons are looked up by control name alone, without the form prefix, so the
                    ' same button name shares one wording across forms.
                    word = GetWording(ctl5.Name, True)

                    If NoPvalueP Then
                        word = word.Replace("%value%", "")
                        word = word.Replace("%value1%", "")
                        word = word.Replace("%value2%", "")
                        word = word.Replace("%value3%", "")
                        word = word.Replace("%value4%", "")
                    End If

                    ' Fallback for numbered copies: if "btnNext2" has no wording, "btnNext" is
                    ' tried. This runs after the placeholder stripping, so fallback text keeps its
                    ' %value% tokens.
                    If word = "" And IsNumeric(ctl5.Name.Substring(ctl5.Name.Length - 1)) Then
                        word = GetWording(ctl5.Name.Substring(0, ctl5.Name.Length - 1), True)
                    End If
                    ctl5.Text = word

                    If LangIsRightToLeft() Then
                        ctl5.RightToLeft = System.Windows.Forms.RightToLeft.Yes
                    End If

                ElseIf TypeOf (ctl) Is System.Windows.Forms.RichTextBox Then

                    Dim ctl7 As RichTextBox = CType(ctl, RichTextBox)
                    word = GetWording("Form" & inFormName & "_" & ctl7.Name, False)

                    If NoPvalueP Then
                        word = word.Replace("%value%", "")
                        word = word.Replace("%value1%", "")
                        word = word.Replace("%value2%", "")
                        word = word.Replace("%value3%", "")
                        word = word.Replace("%value4%", "")
                    End If

                    ctl7.Text = word

                    If LangIsRightToLeft() Then
                        ctl7.RightToLeft = System.Windows.Forms.RightToLeft.Yes
                    End If

                ElseIf TypeOf (ctl) Is System.Windows.Forms.CheckBox Then

                    Dim ctl8 As CheckBox = CType(ctl, CheckBox)
                    word = GetWording("Form" & inFormName & "_" & ctl8.Name, False)

                    If NoPvalueP Then
                        word = word.Replace("%value%", "")
                        word = word.Replace("%value1%", "")
                        word = word.Replace("%value2%", "")
                        word = word.Replace("%value3%", "")
                        word = word.Replace("%value4%", "")
                    End If

                    ctl8.Text = word

                    If LangIsRightToLeft() Then
                        ctl8.RightToLeft = System.Windows.Forms.RightToLeft.Yes
                    End If

                ElseIf TypeOf (ctl) Is System.Windows.Forms.RadioButton Then

                    Dim ctl9 As RadioButton = CType(ctl, RadioButton)
                    word = GetWording("Form" & inFormName & "_" & ctl9.Name, False)

                    If NoPvalueP Then
                        word = word.Replace("%value%", "")
                        word = word.Replace("%value1%", "")
                        word = word.Replace("%value2%", "")
                        word = word.Replace("%value3%", "")
                        word = word.Replace("%value4%", "")
                    End If

                    ctl9.Text = word

                    If LangIsRightToLeft() Then
                        ctl9.RightToLeft = System.Windows.Forms.RightToLeft.Yes
                    End If

                Else
                    ' Containers of any other type are searched recursively with the same form
                    ' name, so controls inside panels or group boxes use the same "Form<name>_"
                    ' keys.
                    If ctl.Controls.Count > 0 Then
                        ChangeFormLanguage(ctl, inFormName, NoPvalueP)
                    End If
                End If

            Catch ex As Exception
            End Try

        Next

    End Sub

    Public Function UrlEncodeWebAuthenString() As Object
        Dim tmpEncoded As Object = ""
        Try
            ' Any failure leaves the result as an empty string; the return type is Object, so
            ' callers receive a boxed String.
            tmpEncoded = System.Web.HttpUtility.UrlEncode(Me.GetWebAuthenString("", ""))
        Catch ex As Exception

        End Try
        Return tmpEncoded
    End Function

    Public Sub Faqlink(ByVal UrlEncodeWebAuthenString As String)

        Dim FaqLinkStr As String = GetWording("URL_Form_LinkLabel_FAQ_Registered", True)
        Dim extFaqLinkStr As String = ""

        ' The encoded web authentication string is added only when the configured FAQ link ends
        ' with "/?v=", compared case-insensitively. Otherwise the link opens as is. The parameter
        ' is not read.
        If FaqLinkStr.ToLower(CultureInfo.InvariantCulture).EndsWith("/?v=") Then
            extFaqLinkStr &= System.Web.HttpUtility.UrlEncode(Me.GetWebAuthenString("", ""))
        End If

        Try
            ' Opens the link with the system's default handler; a failure to launch is silently
            ' ignored.
            System.Diagnostics.Process.Start(FaqLinkStr & extFaqLinkStr)
        Catch ex As Exception
        End Try

    End Sub


    Public Sub ShowPC226Msgboc()
        Try
            ' Shows the status-226 wording as an information box; errors while fetching the
            ' wording or showing the box are swallowed.
            MsgBox(GetWording("Msg_NS_Status226", True), MsgBoxStyle.Information, GetWording("BrivetixStorageNewName", True))
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' 檢查檔名是否為照片
    ''' </summary>
    ''' <param name="filename">需要檢查的檔名字串</param>
    ''' <remarks>函式會建立檔名 toLower 後，前後加上 ","， 再搜尋 .Extension</remarks>
    Public Function IsPhotoFile(ByVal filename As String) As Boolean

        Dim myExt As String = ""

        If filename.IndexOf(".") < 0 Then
            '如果檔案名稱裡面沒有 "." 符號，直接判定不是照片
            Return False
        End If

        ' The extension is the text after the last dot, so "trip.photo.JPG" gives "JPG", and
        ' "name." gives an empty extension that matches nothing.
        myExt = CStr(filename.Split("."c).GetValue(filename.Split("."c).Length - 1))

        ' The commas around each entry prevent partial hits: ",pe," is not found, although "pe" is
        ' a substring of "jpeg".
        Dim PhotoExts As String = ",png,jpg,jpeg,bmp,tiff,tif,gif,cur,xbm,"

        If Not PhotoExts.IndexOf("," & myExt.ToLower(CultureInfo.InvariantCulture) & ",") < 0 Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' 檢查檔名是否為影片
    ''' </summary>
    ''' <param name="filename">需要檢查的檔名字串</param>
    ''' <remarks>函式會建立檔名 toLower 後，前後加上 ","， 再搜尋 .Extension</remarks>
    Public Function IsVideoFile(ByVal filename As String) As Boolean

        Dim myExt As String = ""

        If filename.IndexOf(".") < 0 Then
            '如果檔案名稱裡面沒有 "." 符號，直接判定不是影片
            Return False
        End If

        ' Same last-dot rule as IsPhotoFile; "clip.MKV" lowercases to ",mkv," and matches.
        myExt = CStr(filename.Split("."c).GetValue(filename.Split("."c).Length - 1))

        Dim VideoExts As String = ",avi,mp4,mpeg,mpg,m4v,mov,mkv,vob,vcd,svcd,rm,rmvb,divx,wmv,"

        If Not VideoExts.IndexOf("," & myExt.ToLower(CultureInfo.InvariantCulture) & ",") < 0 Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' 檢查檔名是否為文件檔
    ''' </summary>
    ''' <param name="filename">需要檢查的檔名字串</param>
    ''' <remarks>函式會建立檔名 toLower 後，前後加上 ","， 再搜尋 .Extension</remarks>
    Public Function IsTextFile(ByVal filename As String) As Boolean

        Dim myExt As String = ""

        If filename.IndexOf(".") < 0 Then
            '如果檔案名稱裡面沒有 "." 符號，直接判定不是文件檔
            Return False
        End If

        myExt = CStr(filename.Split("."c).GetValue(filename.Split("."c).Length - 1))

        ' Extensions are matched exactly, so "pptx" and "pps" do not count as text files while
        ' "ppts" does.
        Dim TextExts As String = ",txt,html,htm,xml,xls,ppt,doc,xlsx,ppts,docx,odt,ods,odp,pdf,epub,rtf,"

        If Not TextExts.IndexOf("," & myExt.ToLower(CultureInfo.InvariantCulture) & ",") < 0 Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' 檢查檔名是否為音樂檔
    ''' </summary>
    ''' <param name="filename">需要檢查的檔名字串</param>
    ''' <remarks>函式會建立檔名 toLower 後，前後加上 ","， 再搜尋 .Extension</remarks>
    Public Function IsSoundFile(ByVal filename As String) As Boolean

        Dim myExt As String = ""

        If filename.IndexOf(".") < 0 Then
            '如果檔案名稱裡面沒有 "." 符號，直接判定不是音樂檔
            Return False
        End If

        myExt = CStr(filename.Split("."c).GetValue(filename.Split("."c).Length - 1))

        ' A name such as "song.mp3.bak" is judged by "bak" only, so it is not a sound file.
        Dim SoundExts As String = ",cif,aif,aiff,wav,mp3,"

        If Not SoundExts.IndexOf("," & myExt.ToLower(CultureInfo.InvariantCulture) & ",") < 0 Then
            Return True
        End If

        Return False

    End Function

    Public Sub BigPacker_SendToPigpacker(ByVal BigPackerGuid As String, ByVal FilePath As String)

        Try

            ' Each file path is stored as a value name with empty data under the GUID's subkey, so
            ' queuing the same path twice leaves a single entry.
            Dim RK As RegistryKey = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BigPackerSetting\" & BigPackerGuid, RegistryKeyPermissionCheck.ReadWriteSubTree)
            RK.SetValue(FilePath, "")
            RK.Close()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' 取得 Bookmark 同步資料夾所記錄的上次/同步檔案，共5筆
    ''' </summary>
    Public ReadOnly Property BookMarkSyncFolderState_RecentSyncFiles() As String()
        Get
            Dim RK_1 As RegistryKey = Nothing
            Dim RK_2 As RegistryKey = Nothing
            Try
                ' Returns five slots read from values "0" to "4" under the "Files" subkey, with
                ' empty strings for missing or blank values. When either key is absent or reading
                ' fails, it returns a one-element array holding "", not five slots.
                RK_1 = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\RecentSyncBookmark", False)
                If RK_1 Is Nothing Then
                    Return "".Split(","c)
                End If
                RK_2 = RK_1.OpenSubKey("Files")
                If RK_2 Is Nothing Then
                    Return "".Split(","c)
                End If
                ' Splitting four commas gives exactly five empty strings, one per slot index 0 to
                ' 4.
                Dim tmpRV1() As String = ",,,,".Split(","c)
                For i As Integer = 0 To 4
                    Dim tmpV As String = ""
                    Try
                        tmpV = CStr(RK_2.GetValue(CStr(i)))
                    Catch ex As Exception

                    End Try
                    If Not (tmpV & "").Trim = "" Then
                        tmpRV1(i) = tmpV
                    End If
                Next
                Return tmpRV1
            Catch ex As Exception
                Return "".Split(","c)
            Finally
                ' The Finally closes both keys on every path, including the early returns.
                If RK_2 IsNot Nothing Then RK_2.Close()
                If RK_1 IsNot Nothing Then RK_1.Close()
            End Try
        End Get

    End Property


    Public Function ObsazaAES_StringDecrypt(ByVal inStr As String, Optional ByVal inKey As String = "") As String
        Dim tmpStr As String = ""
        ' Returns an empty string when inAES is Nothing or the call throws, so callers cannot tell
        ' a failure from an empty result.
        If Not inAES Is Nothing Then
            Try
                tmpStr = inAES.StringDecrypt(inStr, inKey)
            Catch ex As Exception
            End Try
        End If
        Return tmpStr
    End Function

    Public Function ObsazaAES_StringEncrypt(ByVal inStr As String, Optional ByVal inKey As String = "") As String
        Dim tmpStr As String = ""
        ' Same fallback as the decrypt wrapper: an empty string when inAES is Nothing or
        ' encryption throws.
        If Not inAES Is Nothing Then
            Try
                tmpStr = inAES.StringEncrypt(inStr, inKey)
            Catch ex As Exception
            End Try
        End If
        Return tmpStr
    End Function

    ''' <summary>The older name of ObsazaAES_StringDecrypt, under which the other parts call it.</summary>
    Public Function EcaremeAES_StringDecrypt(ByVal inStr As String, Optional ByVal inKey As String = "") As String
        ' Passes both arguments through unchanged, so it behaves exactly like
        ' ObsazaAES_StringDecrypt, including the empty-string result on failure.
        Return ObsazaAES_StringDecrypt(inStr, inKey)
    End Function

    ''' <summary>The older name of ObsazaAES_StringEncrypt, under which the other parts call it.</summary>
    Public Function EcaremeAES_StringEncrypt(ByVal inStr As String, Optional ByVal inKey As String = "") As String
        ' Passes both arguments through unchanged, so it behaves exactly like
        ' ObsazaAES_StringEncrypt.
        Return ObsazaAES_StringEncrypt(inStr, inKey)
    End Function


End Class
