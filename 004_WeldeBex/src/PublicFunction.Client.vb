Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>
''' The PublicFunction members the client (001) calls that the other 004 files lack: its settings,
''' the engine's state it shows (values the engine writes under the names read here), and the
''' other forms in which it calls existing members.
''' </summary>
Partial Public Class PublicFunction

#Region "Enums"
    ''' <summary>How the stored session was signed in. SAML sign-in stores 4, OpenID 5.</summary>
    Public Enum NATT_Login_Mode
        Normal = 0
        KeyCloak_Token = 1
        NatExp_Login = 2
        KeyCloak_Login = 3
        SG_URL = 4
        SG_URL_Rem = 5
        ' The names the password sign-in stores: a private client signs in at its gateway.
        PublicClient = Normal
        PrivateClient = SG_URL
    End Enum

    ''' <summary>
    ''' The file-extension change warning. Disable and Enable keep the "0"/"1" the setting held as a
    ''' Boolean; Check waits for the package to include detection, which then makes it Normal.
    ''' </summary>
    Public Enum FileExtChangeWarningrETURN
        Disable = 0
        Enable = 1
        Normal = 2
        Check = 3
        NoCheck = 4
    End Enum

    ''' <summary>The engine's BackupScanStatus/BackupEventStatus: "0" idle, "1" working.</summary>
    Public Enum BackupStatus
        none = 0
    End Enum

    ''' <summary>The engine's SyncScanStatus/SyncEventStatus: "0" idle, "1" working.</summary>
    Public Enum SyncStatus
        none = 0
        Running = 1
    End Enum

    Public Enum ScanFolderStatus
        Running = SyncStatus.Running
    End Enum

    Public Enum GetRuleList_RuleType
        BackupRule
        BackupOnlyRule
    End Enum
#End Region

#Region "Settings"
    Private Const USER_KEY As String = "SOFTWARE\OBSAZA\OmniStore\YoStore\"

    Private Function GetUserValue(ByVal SubKey As String, ByVal Name As String, ByVal IfNull As String) As String
        Return GetCurrentUserValue(USER_KEY & GetUID & SubKey, Name, IfNull)
    End Function

    Private Sub SetUserValue(ByVal SubKey As String, ByVal Name As String, ByVal Value As String)
        SetCurrentUserValue(USER_KEY & GetUID & SubKey, Name, Value)
    End Sub

    ''' <summary>Pauses the engine's sync (BackupSetting DisableSync "1").</summary>
    Public Property DisableSync() As Boolean
        Get
            Return GetUserValue("\BackupSetting", "DisableSync", "") = "1"
        End Get
        Set(ByVal value As Boolean)
            SetUserValue("\BackupSetting", "DisableSync", If(value, "1", "0"))
        End Set
    End Property

    Public Property DisableSyncAutomation() As Boolean
        Get
            Return GetUserValue("\BackupSetting", "DisableSyncAutomation", "") = "1"
        End Get
        Set(ByVal value As Boolean)
            SetUserValue("\BackupSetting", "DisableSyncAutomation", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>True when backups run on the schedule rather than continuously.</summary>
    Public Property DisableBackupAutomation() As Boolean
        Get
            Return GetUserValue("\BackupSetting", "DisableBackupAutomation", "") = "1"
        End Get
        Set(ByVal value As Boolean)
            SetUserValue("\BackupSetting", "DisableBackupAutomation", If(value, "1", "0"))
        End Set
    End Property

    Public ReadOnly Property Backup_ComputerNickname() As String
        Get
            Return GetUserValue("\BackupSetting", "ComputerNickname", "")
        End Get
    End Property

    ''' <summary>The extensions the backup skips, joined by Backup_ExcludeFileType_SplitChar.</summary>
    Public Property Backup_ExcludeFileType() As String
        Get
            Return GetUserValue("\BackupSetting", "ExcludeFileType", "")
        End Get
        Set(ByVal value As String)
            SetUserValue("\BackupSetting", "ExcludeFileType", value)
        End Set
    End Property

    ''' <summary>The separator the engine splits ExcludeFileType on.</summary>
    Public ReadOnly Property Backup_ExcludeFileType_SplitChar() As Char
        Get
            Return "|"c
        End Get
    End Property

    Public Property SyncOnly() As Boolean
        Get
            Return GetSettingValue("SyncOnly", "") = "1"
        End Get
        Set(ByVal value As Boolean)
            SetSettingValue("SyncOnly", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>The engine's upload limit; 2000 means unlimited.</summary>
    Public Property UploadSpeedInKbps() As Integer
        Get
            Dim v As String = GetSettingValue("UploadSpeedInKbps", "2000")
            Return If(IsNumeric(v), CInt(v), 2000)
        End Get
        Set(ByVal value As Integer)
            SetSettingValue("UploadSpeedInKbps", value.ToString)
        End Set
    End Property

    ''' <summary>The language the user chose ("" = the system's), e.g. "zh-tw".</summary>
    Public Property UserLanguage() As String
        Get
            Return GetSettingValue("UserLanguage", "")
        End Get
        Set(ByVal value As String)
            SetSettingValue("UserLanguage", value)
        End Set
    End Property

    ''' <summary>Whether the client starts with Windows (its entry in the user's Run key).</summary>
    Public Property AP_AutoRunInStart() As Boolean
        Get
            Try
                Return Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run").GetValue(ProductFullName, "") <> ""
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                Dim run As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
                If value Then
                    run.SetValue(ProductFullName, """" & Application.ExecutablePath & """")
                Else
                    run.DeleteValue(ProductFullName, False)
                End If
            Catch ex As Exception
                debugLog2("PublicFunction", "AP_AutoRunInStart Error:" & ex.Message, LogLevel.isError)
            End Try
        End Set
    End Property

    Public Property NATT_LoginMode() As NATT_Login_Mode
        Get
            Dim v As String = GetSettingValue("NATT_LoginMode", "0")
            Return If(IsNumeric(v), CType(CInt(v), NATT_Login_Mode), NATT_Login_Mode.Normal)
        End Get
        Set(ByVal value As NATT_Login_Mode)
            SetSettingValue("NATT_LoginMode", CInt(value).ToString)
        End Set
    End Property

    ''' <summary>The Keycloak server of the Google / Facebook sign-in, read as servicePortalURL is; "" when none is set.</summary>
    Public ReadOnly Property Keycloak_URL() As String
        Get
            Return GetSettingValue("keycloakURL", "")
        End Get
    End Property

    ''' <summary>The client id that sign-in names at the Keycloak server, "" when none is stored.</summary>
    Public ReadOnly Property Keycloak_ClientID() As String
        Get
            Return GetSettingValue("keycloakClientID", "")
        End Get
    End Property

    ''' <summary>The client's names of the sign-in values ServerAPI stores (OpenID*, LastToken).</summary>
    Public Property NATT_RegReflashTicket() As String
        Get
            Return OpenID2_RequestReflashToekn
        End Get
        Set(ByVal value As String)
            OpenID2_RequestReflashToekn = value
        End Set
    End Property

    Public WriteOnly Property NATT_KeyCloakLoginReturn() As String
        Set(ByVal value As String)
            OpenID_KeyCloakLoginReturn = value
        End Set
    End Property

    Public WriteOnly Property NATT_LastToken() As String
        Set(ByVal value As String)
            LastToken = value
        End Set
    End Property

    Public ReadOnly Property NATT_RequestTokenReturn() As String
        Get
            Return OpenID_RequestReturn
        End Get
    End Property

    ''' <summary>"F" when the engine's sign-in failed.</summary>
    Public ReadOnly Property NATT_ServiceLoginStatus() As String
        Get
            Return GetSettingValue("NATT_ServiceLoginStatus", "")
        End Get
    End Property

    Public ReadOnly Property LastAAAReturn() As String
        Get
            Return GetSettingValue("LastAAAReturn", "")
        End Get
    End Property

    Public ReadOnly Property LastAAAReturnP() As String
        Get
            Return GetSettingValue("LastAAAReturnP", "")
        End Get
    End Property

    ''' <summary>The last self-activation answer, stored encrypted.</summary>
    Public Property IsSelfactivatable_Return() As String
        Get
            Return GetSettingValue("IsSelfactivatable_Return", "")
        End Get
        Set(ByVal value As String)
            SetSettingValue("IsSelfactivatable_Return", value)
        End Set
    End Property

    ''' <summary>The client version the server refused (403), "" when none.</summary>
    Public Property PC_Client_Need_Update() As String
        Get
            Return GetSettingValue("PC_Client_Need_Update", "")
        End Get
        Set(ByVal value As String)
            SetSettingValue("PC_Client_Need_Update", value)
        End Set
    End Property

    Public WriteOnly Property OOBE_First_Had() As Boolean
        Set(ByVal value As Boolean)
            SetSettingValue("OOBE_First_Had", If(value, "1", "0"))
        End Set
    End Property

    Public WriteOnly Property LabTestMode() As Boolean
        Set(ByVal value As Boolean)
            SetSettingValue("LabTestMode", If(value, "1", "0"))
        End Set
    End Property

    Public ReadOnly Property DontDisplayReminder() As Boolean
        Get
            Return GetSettingValue("DontDisplayReminder", "") = "1"
        End Get
    End Property

    ''' <summary>A request for a full scan, taken once by the tray.</summary>
    Public Property AWSService_FullScanStart() As Boolean
        Get
            Return GetSettingValue("AWSService_FullScanStart", "") = "1"
        End Get
        Set(ByVal value As Boolean)
            SetSettingValue("AWSService_FullScanStart", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>Asks the overlay icons of every folder to be cleared.</summary>
    Public WriteOnly Property OverlayIconClearAll() As Boolean
        Set(ByVal value As Boolean)
            SetSettingValue("OverlayIconClearAll", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>Whether this run has checked the stored gateway once.</summary>
    Public HadCheckSGExist As Boolean = False

    Public ReadOnly Property IsProxy() As Boolean
        Get
            Return UseProxy <> "N"
        End Get
    End Property
#End Region

#Region "The engine's state"
    ''' <summary>The engine found a file over the package's size limit (221).</summary>
    Public ReadOnly Property PC221() As Boolean
        Get
            Return GetSettingValue("PC221", "") = "1"
        End Get
    End Property

    ''' <summary>The server refused a backup (226).</summary>
    Public ReadOnly Property PC226() As Boolean
        Get
            Return GetSettingValue("PC226", "") = "1"
        End Get
    End Property

    Public ReadOnly Property EXP226() As Boolean
        Get
            Return GetSettingValue("EXP226", "") = "1"
        End Get
    End Property

    ''' <summary>A group (project) space ran out (242).</summary>
    Public ReadOnly Property Storage_SpaceRunOff_isG() As Boolean
        Get
            Return GetSettingValue("PC242", "") = "1"
        End Get
    End Property

    Public ReadOnly Property Sync_SyncEventStatus() As Integer
        Get
            Return StatValue("", "SyncEventStatus")
        End Get
    End Property

    Public ReadOnly Property Sync_SyncScanStatus() As Integer
        Get
            Return StatValue("", "SyncScanStatus")
        End Get
    End Property

    Public ReadOnly Property Sync_LastSyncTime() As String
        Get
            Return SyncLastSyncTime
        End Get
    End Property

    Private Function StatValue(ByVal SubKey As String, ByVal Name As String) As Integer
        Dim v As String = GetUserValue("\Stat" & SubKey, Name, "0")
        Return If(IsNumeric(v), CInt(v), 0)
    End Function

    ''' <summary>The state of one collaboration folder, kept under Stat\&lt;its server id&gt;.</summary>
    Public Function get_Collaboration_LastSyncTime(ByVal ServerID As String) As String
        Return GetUserValue("\Stat\" & ServerID, "LastSyncTime", "")
    End Function

    Public Function get_Collaboration_SyncEventStatus(ByVal ServerID As String) As String
        Return StatValue("\" & ServerID, "SyncEventStatus").ToString
    End Function

    Public Function get_Collaboration_SyncScanStatus(ByVal ServerID As String) As String
        Return StatValue("\" & ServerID, "SyncScanStatus").ToString
    End Function

    Public Function get_Collaboration_ERR224(ByVal ServerID As String) As Boolean
        Return GetUserValue("\Stat\" & ServerID, "ERR224", "") = "1"
    End Function

    Public Function get_Collaboration_ERR230(ByVal ServerID As String) As Boolean
        Return GetUserValue("\Stat\" & ServerID, "ERR230", "") = "1"
    End Function

    ''' <summary>The change sequence the engine synced MySyncFolder at; "" makes it scan again.</summary>
    Public WriteOnly Property Sync_MySyncFolder_ChangeSeq() As String
        Set(ByVal value As String)
            SetUserValue("\ChangeSeq", "MySyncFolder", value)
        End Set
    End Property

    ''' <summary>The change sequence of a folder the engine syncs, by its name.</summary>
    Public Sub set_Sync_ChangeSeq_ByPath(ByVal FolderPath As String, ByVal Value As String)
        SetUserValue("\ChangeSeq", FolderPath, Value)
    End Sub

    ''' <summary>Whether this PC is backing up.</summary>
    Public ReadOnly Property Backup_PCIsBackuping() As Boolean
        Get
            Return Backup_Enable
        End Get
    End Property

    Public ReadOnly Property APP_Function_Collaboration_Enable() As Boolean
        Get
            Return Not IsPrivateClient OrElse GetPrivateClientCollaborationEnable
        End Get
    End Property

    ''' <summary>A private client's switch (WizLoginOK "YES") for the wizard's sign-in page.</summary>
    Public ReadOnly Property GetPrivateClientShowWizLoginOK() As Boolean
        Get
            Return GetPrivateClientSetting("WizLoginOK") = "YES"
        End Get
    End Property

    ''' <summary>The synced wording, with the last sync time when WithTime.</summary>
    Public Function GetHadSyncDownWording(Optional ByVal WithTime As Boolean = True) As String
        Dim s As String = GetWording("webstorage_status_synced")
        If WithTime AndAlso Sync_LastSyncTime <> "" Then s &= " " & Sync_LastSyncTime
        Return s
    End Function
#End Region

#Region "Backup rules"
    ''' <summary>The rules of RuleTable; it holds backup rules only, so both kinds list them all.</summary>
    Public Function Backup_GetRuleListFromRuletable(ByVal RuleType As GetRuleList_RuleType) As SortedList
        Return Backup_GetRuleListFromRuletable()
    End Function

    ''' <summary>
    ''' Adds a backup rule to RuleTable and to the BackupRule key the engine reads ("0" = back up).
    ''' False when it is not stored.
    ''' </summary>
    Public Function Backup_AddRule(ByVal RuleString As String) As Boolean
        Try
            Backup_FixPath(RuleString)
            Dim rules As New SortedList
            For Each r As String In Backup_GetRuleListFromRuletable().Values
                rules.Add(rules.Count, r)
            Next
            rules.Add(rules.Count, RuleString)
            Backup_SetRule(rules)
            SetUserValue("\BackupRule", RuleString, "0")
            Return rules.ContainsValue(RuleString.ToUpper)
        Catch ex As Exception
            debugLog2("PublicFunction", "Backup_AddRule Error:" & ex.Message, LogLevel.isError)
            Return False
        End Try
    End Function

    ''' <summary>Takes a backup rule ("0") out of the BackupRule key the engine reads.</summary>
    Private Sub Backup_DelEngineRule(ByVal RuleString As String)
        If GetUserValue("\BackupRule", RuleString, "") <> "0" Then Exit Sub
        Try
            OpenCurrentUserReg(USER_KEY & GetUID & "\BackupRule", True).DeleteValue(RuleString, False)
        Catch ex As Exception
            debugLog2("PublicFunction", "Backup_DelEngineRule Error:" & ex.Message, LogLevel.isError)
        End Try
    End Sub

    ''' <summary>Whether the path lies on a fixed local disk.</summary>
    Public Function Backup_IsLocalDiskPath(ByVal inPath As String) As Boolean
        Try
            Dim root As String = Path.GetPathRoot(inPath)
            Return root <> "" AndAlso New DriveInfo(root).DriveType = DriveType.Fixed
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The overlay icons are drawn by the shell from the engine's state, so adding or clearing one
    ''' refreshes the folder in the shell.
    ''' </summary>
    Public Sub MirrorFileOP_AddFolderOverlayIcon(ByVal FolderPath As String)
        Backup_ReflashExplorer(FolderPath, False)
    End Sub

    Public Sub MirrorFileOP_ClearFolderOverlayIcon(ByVal FolderPath As String)
        Backup_ReflashExplorer(FolderPath, False)
    End Sub

    ''' <summary>Refreshes a folder and its parent in the shell; "" refreshes every folder.</summary>
    Public Sub Backup_ClearAllSubOIconAWO(ByVal FolderPath As String, ByVal ReflashParent As Boolean)
        Backup_ReflashExplorer(FolderPath, ReflashParent)
    End Sub

    ''' <summary>Removes this product's entries (Sync_&lt;WorkID&gt;_*) from the overlay icon key.</summary>
    Public Sub OverlayIcon_ClearRegOverlayIconData_This()
        Try
            Dim key As RegistryKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OverlayIcon\", True)
            For Each name As String In key.GetValueNames()
                If name.StartsWith("Sync_" & WorkID & "_") Then key.DeleteValue(name)
            Next
            For Each name As String In key.GetSubKeyNames()
                If name.StartsWith("Sync_" & WorkID & "_") Then key.DeleteSubKeyTree(name)
            Next
        Catch ex As Exception
            debugLog2("PublicFunction", "OverlayIcon_ClearRegOverlayIconData_This Error:" & ex.Message, LogLevel.isError)
        End Try
    End Sub
#End Region

#Region "Processes"
    ''' <summary>
    ''' Starts the engine (ServiceAPFileName in WorkFolder); ReStart stops a running one first, else
    ''' a running one is kept. A launcher named like the engine without .exe (Mono's runtime, so that
    ''' the process carries the engine's name) runs it when present.
    ''' </summary>
    Public Sub RunBackupService(ByVal ReStart As Boolean)
        Try
            If ReStart Then
                KillRunningAWSservice()
            ElseIf Process.GetProcessesByName(ServiceAPFileNameWithoutDotEXE).Length > 0 Then
                Exit Sub
            End If
            Dim launcher As String = WorkFolder & ServiceAPFileNameWithoutDotEXE
            Dim p As New ProcessStartInfo(WorkFolder & ServiceAPFileName)
            If File.Exists(launcher) Then p = New ProcessStartInfo(launcher, ServiceAPFileName)
            p.WorkingDirectory = WorkFolder.TrimEnd("\"c)
            p.UseShellExecute = False
            Process.Start(p)
        Catch ex As Exception
            debugLog2("PublicFunction", "RunBackupService Error:" & ex.Message, LogLevel.isError)
        End Try
    End Sub

    Public Sub KillAllProcess_OldVersion(ByVal ProcessName As String)
        For Each p As Process In Process.GetProcessesByName(ProcessName)
            Try
                p.Kill()
            Catch ex As Exception
                debugLog2("PublicFunction", "KillAllProcess_OldVersion Error:" & ex.Message, LogLevel.isError)
            End Try
        Next
    End Sub

    ''' <summary>Forgets what the sign-in stored, each part when its flag is set.</summary>
    Public Sub LogOut_HandleAction(ByVal ClearUserID As Boolean, ByVal ClearPassword As Boolean, ByVal ClearHomeCloud As Boolean, ByVal ClearTickets As Boolean)
        If ClearUserID Then USERID = ""
        If ClearPassword Then userPassword = ""
        If ClearHomeCloud AndAlso HomeCloud_IsHomeCloud Then
            HomeCloud_Accesscode = ""
            HomeCloud_AreaGuid = ""
        End If
        If ClearTickets Then
            NATT_RegReflashTicket = ""
            NATT_KeyCloakLoginReturn = ""
            NATT_LastToken = ""
        End If
    End Sub
#End Region

#Region "Network"
    Private LastConnectionToWWW As Boolean? = Nothing

    ''' <summary>The result of the last IsConnectionToWWW; checks CheckUrl when none was made yet.</summary>
    Public Function LastConnectionToWWWStatus(Optional ByVal CheckUrl As String = "") As Boolean
        If Not LastConnectionToWWW.HasValue Then IsConnectionToWWW(CheckUrl)
        Return LastConnectionToWWW.Value
    End Function

    Public Function get_LastConnectionToWWWStatus() As Boolean
        Return LastConnectionToWWWStatus("")
    End Function

    ''' <summary>Clears a stored gateway that holds an error mark or no host.</summary>
    Public Sub Clear_ErrEmpty_RegkeyServiceGatewayURL()
        Dim url As String = RegkeyServiceGatewayURL.Trim
        If url = "ERR" OrElse url.TrimEnd("/"c).EndsWith(":") Then RegkeyServiceGatewayURL = ""
    End Sub

    ''' <summary>A handler with the proxy of the settings: "N" none, "A" the system's, else ProxyUrl.</summary>
    Public Function GetHttpClientHandler_Proxy() As HttpClientHandler
        Dim handler As New HttpClientHandler
        If UseProxy = "N" Then
            handler.UseProxy = False
        ElseIf UseProxy = "A" Then
            handler.Proxy = WebRequest.DefaultWebProxy
        ElseIf ProxyUrl <> "" Then
            Dim proxy As WebProxy = If(IsNumeric(ProxyPort), New WebProxy(ProxyUrl, CInt(ProxyPort)), New WebProxy(ProxyUrl))
            If ProxyUID <> "" Then proxy.Credentials = New NetworkCredential(ProxyUID, ProxyPassword)
            handler.Proxy = proxy
        Else
            handler.UseProxy = False
        End If
        Return handler
    End Function
#End Region

#Region "Pictures, fonts, names"
    ''' <summary>The server folder MySyncFolder lies in: the user's root, "0".</summary>
    Public ReadOnly Property FolderID_SyncFolder() As String
        Get
            Return "0"
        End Get
    End Property

    ''' <summary>The folder of the product's pictures (WorkFolder\PIC\).</summary>
    Public ReadOnly Property PicResxPath() As String
        Get
            Return WorkFolder & "PIC\"
        End Get
    End Property

    ''' <summary>The product's name as the user sees it (wording BrivetixStorageNewName).</summary>
    Public ReadOnly Property ProductUIFullName() As String
        Get
            Dim n As String = GetWording("BrivetixStorageNewName")
            Return If(n = "", ProductFullName, n)
        End Get
    End Property

    ''' <summary>An icon read from a file, without keeping the file open.</summary>
    Public Function FileToIconResx(ByVal FilePath As String) As Icon
        Return New Icon(New MemoryStream(File.ReadAllBytes(FilePath)))
    End Function

    Public Function FileToImageResx(ByVal FilePath As String) As Image
        Return Image.FromStream(New MemoryStream(File.ReadAllBytes(FilePath)))
    End Function

    ''' <summary>The system's font scale: its DPI over 96.</summary>
    Public Function GetOperatingSystemFontRate() As Single
        Try
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return g.DpiX / 96.0F
            End Using
        Catch ex As Exception
            Return 1
        End Try
    End Function

    ''' <summary>Each country code with its name as "NativeName(DisplayName)"; the code when unknown.</summary>
    Public Function GetCountryDisplayName(ByVal Countries As SortedList) As SortedList
        Dim names As New SortedList
        For Each code As Object In Countries.Keys
            Try
                Dim r As New RegionInfo(CStr(code))
                names(code) = r.NativeName & "(" & r.DisplayName & ")"
            Catch ex As Exception
                names(code) = CStr(code)
            End Try
        Next
        Return names
    End Function
#End Region

#Region "Other call forms"
    <DllImport("kernel32", EntryPoint:="WritePrivateProfileStringW", SetLastError:=True, CharSet:=CharSet.Unicode, ExactSpelling:=True)>
    Public Shared Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    End Function

    Public Overloads Sub debugLog(ByVal LogFrom As String, ByVal LogMsg As String, ByVal LogLevel As LogLevel)
        debugLog2(LogFrom, LogMsg, LogLevel)
    End Sub

    ''' <summary>For the signed-in user.</summary>
    Public Function CheckFunctionWizardHadRun(ByVal RegKeyName As String, ByVal FunctionName As String) As Boolean
        Return CheckFunctionWizardHadRun(RegKeyName, FunctionName, "")
    End Function

    ''' <summary>ToLocal gives the local time instead of UTC.</summary>
    Public Function GetDatetimeFromSecond(ByVal Insecond As Long, ByVal ToLocal As Boolean) As DateTime
        Return If(ToLocal, GetDatetimeFromSecond(Insecond).ToLocalTime, GetDatetimeFromSecond(Insecond))
    End Function

    Public Sub SetBackup_DBNeedReload(ByVal value As Boolean)
        Backup_DBNeedReload = value
    End Sub

    Public Sub SetBusiness_IsBusinessAccount(ByVal value As Boolean)
        Business_IsBusinessAccount = value
    End Sub
#End Region

End Class
