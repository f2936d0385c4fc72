' Gathers helper routines that support the client's backup, sync and collaboration features. They
' restart the Windows shell, read timer intervals and rule lists from per-user registry keys, and
' write a default sync-settings XML file. They also map local paths into a per-work mirror folder,
' classify a folder against the backup, sync, collaboration, team and business roots, and apply a
' language-dependent font to form controls. Most members work on values under the current user's
' registry, with rule keys nested under the ID returned by GetUID. Each rule writer first deletes
' every existing value, so afterwards the key holds exactly the set it was given.
Imports System.Threading
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports System.IO
Imports System.Net.Http
Imports System.Web
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.ServiceProcess
Imports System.Security.AccessControl
Imports System.Xml
Imports System.Drawing
Imports System.Windows.Forms
Imports ahSystem
Imports log4net
Imports log4net.Appender
Imports log4net.Layout
Imports weldeBex.SecurityFunction

Partial Public Class PublicFunction

    Public Overloads Function RestartExplorer() As Boolean
        Dim RestartByServiceName As Boolean = False
        Dim RestartExplorerPath As String = WorkFolder & "RestartExplorer.exe"

        ' The WMI route runs on major version 6 and later, or whenever RestartExplorer.exe is
        ' missing from WorkFolder. Only older systems that have the helper present take the Else
        ' branch.
        If Environment.OSVersion.Version.Major >= 6 Or Not File.Exists(RestartExplorerPath) Then

            Try
                ' Each process named Explorer.exe is terminated, and each Terminate call has its
                ' own Try so that one failure doesn't stop the rest.
                Dim tSearch = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_Process Where Name = 'Explorer.exe'")
                ' Passing an observer selects the asynchronous InvokeMethod overload, so the loop
                ' doesn't wait for each process to end.
                Dim tObserver = New System.Management.ManagementOperationObserver()

                For Each tObj As System.Management.ManagementObject In tSearch.Get()
                    Try
                        tObj.InvokeMethod(tObserver, "Terminate", Nothing)
                    Catch ex As Exception

                    End Try
                Next

            Catch ex As Exception

            End Try

            ' This is reached on major versions below 6 only when the helper file is missing. Here
            ' RunBrivetixStorage is called and the function returns True.
            If Environment.OSVersion.Version.Major < 6 Then
                RestartByServiceName = True
                RunBrivetixStorage()

                debugLog(debugType.Log_Info, "RestartExplorer Type 1")
            Else
                debugLog(debugType.Log_Info, "RestartExplorer Type 2")
            End If
        Else
            debugLog(debugType.Log_Info, "RestartExplorer Type 3")
            Try
                Dim OpenProcess As System.Diagnostics.Process = Nothing
                Dim OpenSI As New ProcessStartInfo(RestartExplorerPath)
                Try
                    ' The helper is shell-executed with a hidden window. If the launch throws,
                    ' OpenProcess stays Nothing and the wait loop below ends on its first pass.
                    OpenSI.UseShellExecute = True
                    OpenSI.WindowStyle = ProcessWindowStyle.Hidden
                    OpenSI.Verb = "open"
                    OpenProcess = Process.Start(OpenSI)
                Catch ex As Exception

                End Try

                Dim StartTime As Date = Now
                Dim DoneTime As Date = Now
                ' The loop polls every 500 ms until the helper exits. DoneTime only advances after
                ' a sleep, so the loop runs about 40 times at most. Any exception from HasExited,
                ' such as on a Nothing process, ends the wait at once.
                While DateDiff(DateInterval.Second, StartTime, DoneTime) < 20 '最多check 20秒
                    Try
                        Try
                            If OpenProcess.HasExited Then
                                Exit While
                            End If
                        Catch ex As Exception
                            Exit While
                        End Try
                        Threading.Thread.Sleep(500)
                        ' DoEvents keeps the calling UI thread pumping messages during the wait.
                        Application.DoEvents()
                        DoneTime = Now
                    Catch ex As Exception

                    End Try
                End While
                OpenSI = Nothing
                If OpenProcess IsNot Nothing Then OpenProcess.Dispose()
            Catch ex As Exception

            End Try
        End If
        ' The result is False for both the WMI path on newer systems and the helper path.
        Return RestartByServiceName
    End Function

    Public Property ApUpdate_ByPassVersion() As String
        Get
            ' The value is read as an empty string when it is absent.
            Return OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("PassUpdateVersion", "")
        End Get
        Set(ByVal value As String)
            OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", True).SetValue("PassUpdateVersion", value)
        End Set
    End Property

    ''' <summary>
    ''' A value that is non-numeric or not positive falls back to 86400000. For example "0" gives
    ''' 86400000, while "3600000" is returned as stored.
    ''' </summary>
    Public ReadOnly Property Timer_Dashboard_ApUpdate() As Integer
        Get
            Dim TimerDashboardUpdate As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("TimerDashboardUpdate", "86400000")
            If IsNumeric(TimerDashboardUpdate) Then
                If CInt(TimerDashboardUpdate) > 0 Then
                    Return TimerDashboardUpdate
                Else
                    Return 86400000
                End If
            Else
                Return 86400000
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same pattern with a fallback of 900000. For example "abc" gives 900000.
    ''' </summary>
    Public ReadOnly Property Timer_Dashboard_RssNews() As Integer
        Get
            Dim TimerDashboardRssNews As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("TimerDashboardRssNews", "900000")
            If IsNumeric(TimerDashboardRssNews) Then
                If CInt(TimerDashboardRssNews) > 0 Then
                    Return TimerDashboardRssNews
                Else
                    Return 900000
                End If
            Else
                Return 900000
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same pattern with a fallback of 5000. For example "-1" gives 5000.
    ''' </summary>
    Public ReadOnly Property Timer_Dashboard_Info() As Integer
        Get
            Dim TimerDashboardInfo As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("TimerDashboardInfo", "5000")
            If IsNumeric(TimerDashboardInfo) Then
                If CInt(TimerDashboardInfo) > 0 Then
                    Return TimerDashboardInfo
                Else
                    Return 5000
                End If
            Else
                Return 5000
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same pattern with a fallback of 60000. For example "120000" is returned unchanged.
    ''' </summary>
    Public ReadOnly Property Timer_Dashboard_RequestServerSizeInfo() As Integer
        Get
            Dim TimerDashboardRequestServerSizeInfo As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("TimerDashboardRequestServerSizeInfo", "60000")
            If IsNumeric(TimerDashboardRequestServerSizeInfo) Then
                If CInt(TimerDashboardRequestServerSizeInfo) > 0 Then
                    Return TimerDashboardRequestServerSizeInfo
                Else
                    Return 60000
                End If
            Else
                Return 60000
            End If
        End Get
    End Property

    ''' <summary>
    ''' Each value under the per-user CollaborationRule key is one rule. It is stored as a
    ''' semicolon-separated record in the field order that
    ''' Collaboration_SelectiveCollaboration_SetRuleS writes.
    ''' </summary>
    Public Function Collaboration_SelectiveCollaboration_GetRule() As List(Of AclReturn)
        Dim RuleString = New List(Of AclReturn)
        Dim BackupRuleRegistry As Microsoft.Win32.RegistryKey
        Try
            ' CreateSubKey creates the key when it is absent, so a fresh profile yields an empty
            ' list rather than an error.
            BackupRuleRegistry = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupSetting\SyncRule\CollaborationRule", RegistryKeyPermissionCheck.ReadWriteSubTree)

            Dim i As Integer
            Dim SE As String() = BackupRuleRegistry.GetValueNames()
            For i = 0 To SE.Length - 1
                Try

                    ' The trailing separator written by the setter adds one empty part. A full
                    ' record such as "u;42;1;Docs;0;a;b;7;x;m;n;" therefore splits into 12 parts,
                    ' and "1" at index 2 gives isFolder True.
                    Dim infos() As String = CStr(BackupRuleRegistry.GetValue(SE(i)) & "").Split(";"c)

                    Dim aclItem As New AclReturn
                    ' Indexes 0 to 4, 7 and 8 are read without a guard, so a record with fewer
                    ' than nine parts throws and the whole entry is skipped. Indexes 5, 6, 9 and
                    ' 10 each fail on their own.
                    aclItem.UserID = infos(0)
                    aclItem.EntryID = infos(1)
                    aclItem.isFolder = IIf(infos(2) = "1", True, False)
                    aclItem.RawEntryName = infos(3)

                    aclItem.IsPasswordAccess = IIf(infos(4) = "1", True, False)
                    Try
                        aclItem.NonMemberPrivilege = infos(5)
                    Catch ex As Exception

                    End Try
                    Try
                        aclItem.Privilege = infos(6)
                    Catch ex As Exception

                    End Try
                    aclItem.RootFolderID = infos(7)

                    aclItem.IsBulletin = infos(8)
                    Try
                        aclItem.MarkID = infos(9)
                    Catch ex As Exception

                    End Try
                    Try
                        aclItem.EntryNameOrAlias = infos(10)
                    Catch ex As Exception

                    End Try

                    RuleString.Add(aclItem)
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

        End Try
        If BackupRuleRegistry IsNot Nothing Then BackupRuleRegistry.Close()
        BackupRuleRegistry = Nothing
        Return RuleString
    End Function


    Public Function Collaboration_SelectiveCollaboration_SetRuleS(ByRef RuleString As List(Of AclReturn)) As Boolean

        Dim rValue As Boolean = True
        Dim BackupRuleRegistry = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupSetting\SyncRule\CollaborationRule", RegistryKeyPermissionCheck.ReadWriteSubTree)

        Dim i As Integer
        ' Every existing value is deleted first, so an empty list clears all collaboration rules
        ' and returns True.
        Dim SE As String() = BackupRuleRegistry.GetValueNames()
        For i = 0 To SE.Length - 1
            Try
                BackupRuleRegistry.DeleteValue(SE(i))
            Catch ex As Exception

            End Try
        Next

        Try
            If RuleString.Count = 0 Then
                rValue = True

                Exit Try
            End If

            For i = 0 To RuleString.Count - 1
                Dim RuleTxt As String = ""
                Try
                    ' The field order must match the indexes that
                    ' Collaboration_SelectiveCollaboration_GetRule parses. Booleans are written as
                    ' "1" or "0", and every field, including the last, ends with a semicolon.
                    RuleTxt = RuleTxt & RuleString(i).UserID & ";"
                    RuleTxt = RuleTxt & RuleString(i).EntryID & ";"
                    RuleTxt = RuleTxt & IIf(RuleString(i).isFolder, "1", "0") & ";"
                    RuleTxt = RuleTxt & RuleString(i).RawEntryName & ";"
                    RuleTxt = RuleTxt & IIf(RuleString(i).IsPasswordAccess, "1", "0") & ";"
                    RuleTxt = RuleTxt & RuleString(i).NonMemberPrivilege & ";"
                    RuleTxt = RuleTxt & RuleString(i).Privilege & ";"
                    RuleTxt = RuleTxt & RuleString(i).RootFolderID & ";"
                    RuleTxt = RuleTxt & RuleString(i).IsBulletin & ";"
                    RuleTxt = RuleTxt & RuleString(i).MarkID & ";"
                    RuleTxt = RuleTxt & RuleString(i).EntryNameOrAlias & ";"

                Catch ex As Exception

                End Try
                Try
                    ' The value name is the EntryID, so rules with the same EntryID collapse to
                    ' the last one written. A failed write sets the result to False, but the loop
                    ' still writes the remaining rules.
                    BackupRuleRegistry.SetValue(RuleString(i).EntryID, RuleTxt)
                Catch ex As Exception
                    rValue = False
                End Try

            Next
        Catch ex As Exception

        End Try
        If BackupRuleRegistry IsNot Nothing Then BackupRuleRegistry.Close()
        BackupRuleRegistry = Nothing
        Return rValue
    End Function
    Public Function GetDiskSizeMB(ByVal DiskLabel As String) As Long
        Dim TotalSizeMb As Long = 0

        Try
            Dim di As DriveInfo
            ' "c:\data" is upper-cased and cut to "C:\", and a single letter "D" becomes "D:\".
            ' Any other label is passed to GetDriveInfo as is.
            If DiskLabel.ToUpper.IndexOf(":\") = 1 Then
                di = My.Computer.FileSystem.GetDriveInfo(DiskLabel.ToUpper.Substring(0, 3))
            Else
                If DiskLabel.Length = 1 Then
                    di = My.Computer.FileSystem.GetDriveInfo(DiskLabel & ":\")
                Else
                    di = My.Computer.FileSystem.GetDriveInfo(DiskLabel)
                End If
            End If

            Dim rSize As Long = 0
            Try
                ' Dividing twice by 1024 converts bytes to MiB, and the Double result is rounded
                ' into the Long. For example 500107862016 bytes gives 476940. A drive that isn't
                ' ready throws here and gives 0.
                rSize = di.TotalSize / 1024 / 1024
            Catch ex As Exception
                rSize = 0
            End Try

            TotalSizeMb = rSize

        Catch ex As Exception

        End Try

        Return TotalSizeMb

    End Function
    ''' <summary>
    ''' Unsynced paths are stored as value names with empty data under UnSyncRule, so the rule list
    ''' is just the names.
    ''' </summary>
    Public Function Sync_SelectiveSync_GetRule() As ArrayList
        Dim RuleString As New ArrayList
        Dim BackupRuleRegistry As Microsoft.Win32.RegistryKey
        Try
            BackupRuleRegistry = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupRule\UnSyncRule", RegistryKeyPermissionCheck.ReadWriteSubTree)

            Dim i As Integer
            Dim SE As String() = BackupRuleRegistry.GetValueNames()
            For i = 0 To SE.Length - 1
                Try
                    RuleString.Add(SE(i))
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

        End Try
        If BackupRuleRegistry IsNot Nothing Then BackupRuleRegistry.Close()
        BackupRuleRegistry = Nothing
        Return RuleString
    End Function

    Public Function Sync_SelectiveSync_AddRule(ByRef RuleString As SortedList) As Boolean
        Dim rValue As Boolean = False
        Dim BackupRuleRegistry As Microsoft.Win32.RegistryKey
        BackupRuleRegistry = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupRule\UnSyncRule", RegistryKeyPermissionCheck.ReadWriteSubTree)
        Dim i As Integer
        ' The whole UnSyncRule set is replaced by first deleting every value.
        Dim SE As String() = BackupRuleRegistry.GetValueNames()
        For i = 0 To SE.Length - 1
            Try
                BackupRuleRegistry.DeleteValue(SE(i))
            Catch ex As Exception

            End Try
        Next

        Try
            If RuleString.Count = 0 Then
                rValue = True

                Exit Try
            End If

            For i = 0 To RuleString.Count - 1
                Dim key As String
                Try
                    ' Only entries whose SortedList value is False become rules. Keys are
                    ' lower-cased invariantly and trimmed, so "  D:\Work " is stored as "d:\work".
                    ' rValue is True for an empty list or after at least one write, and stays
                    ' False when every entry is True.
                    If Not RuleString.Item(RuleString.GetKey(i)) Then
                        key = RuleString.GetKey(i).ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim
                        BackupRuleRegistry.SetValue(key, "")
                        rValue = True
                    End If
                Catch ex As Exception

                End Try


            Next
        Catch ex As Exception

        End Try
        If BackupRuleRegistry IsNot Nothing Then BackupRuleRegistry.Close()
        BackupRuleRegistry = Nothing
        Return rValue
    End Function
    ''' <summary>
    ''' The key is normalised the same way Sync_SelectiveSync_AddRule stores it, so the lookup
    ''' matches. A missing value is ignored and gives False; True means the value was removed.
    ''' </summary>
    Public Function Sync_SelectiveSync_DeleteRule(ByRef RuleString As String) As Boolean
        Dim rValue As Boolean = False
        Dim BackupRuleRegistry As Microsoft.Win32.RegistryKey
        ' Because CreateSubKey is used, the key exists afterwards even if no rule was ever stored.
        BackupRuleRegistry = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupRule\UnSyncRule", RegistryKeyPermissionCheck.ReadWriteSubTree)
        Dim i As Integer
        Dim SE As String()
        Dim key As String
        key = RuleString.ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim
        Try
            BackupRuleRegistry.DeleteValue(key)
            rValue = True
        Catch ex As Exception

        End Try

        If BackupRuleRegistry IsNot Nothing Then BackupRuleRegistry.Close()
        BackupRuleRegistry = Nothing
        Return rValue
    End Function

    Public Sub SaveDefaultSyncSetting()
        Try
            ' Builds a profile root holding one normal element, which contains empty path and name
            ' elements. Setting XmlResolver to Nothing stops external resources from being
            ' resolved.
            Dim myObsazaSetting As New XmlDocument With {
                .XmlResolver = Nothing
            }
            Dim BaseNod As XmlElement
            BaseNod = myObsazaSetting.CreateElement("profile")
            myObsazaSetting.AppendChild(BaseNod)

            Dim UserSettingNode As XmlElement
            UserSettingNode = myObsazaSetting.CreateElement("normal")

            BaseNod.AppendChild(UserSettingNode)

            Dim MySetting As XmlElement

            MySetting = myObsazaSetting.CreateElement("path")
            MySetting.InnerText = ""
            UserSettingNode.AppendChild(MySetting)

            MySetting = myObsazaSetting.CreateElement("name")

            MySetting.InnerText = ""
            UserSettingNode.AppendChild(MySetting)

            ' UserSettingNode is already a child of BaseNod. AppendChild moves an existing node
            ' rather than copying it, so the document still holds a single normal element.
            BaseNod.AppendChild(UserSettingNode)

            Try
                ' The old file is deleted first, and a failed delete is ignored.
                File.Delete(SyncSettingPath)
            Catch ex As Exception

            End Try
            myObsazaSetting.Save(SyncSettingPath)
            myObsazaSetting = Nothing

            ' Backup_DBNeedReload is set only after Save succeeds, because an exception skips this
            ' line.
            Backup_DBNeedReload = True
        Catch ex As Exception

        End Try

    End Sub


    Public Function Backup_GetRealAWOPath(ByVal AwoPath As String, Optional FromParentfolder As Boolean = False) As String
        Dim rstr As String = ""


        Dim Path1 As String = AwoPath
        Try
            ' For a file, or when FromParentfolder is set, the containing folder is used. The
            ' drive colon is then dropped, so "D:\Docs\a.txt" becomes "D\Docs".
            If (FromParentfolder Or File.Exists(Path1)) Then
                Path1 = Path.GetDirectoryName(Path1).Replace(":\", "\")
            ElseIf Directory.Exists(Path1) Then
                Path1 = Path1.Replace(":\", "\")
            Else
                'Network disk or usbdisk without label?
                Path1 = Path1.Replace(":\", "\")
            End If
        Catch ex As Exception

        End Try

        Try
            ' The mirror root is the first three characters of the roaming AppData path, such as
            ' "C:\", followed by aws\WorkID\. Continuing the example with WorkID "7" gives
            ' "C:\aws\7\D\Docs".
            Dim AWSLocalMirrorRoot As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData).Substring(0, 3) & "aws\" & WorkID & "\"
            Path1 = AWSLocalMirrorRoot & Path1

        Catch ex As Exception

        End Try
        rstr = Path1
        Return rstr
    End Function

    Public Sub ClearMirrorFolder()
        Try
            ' With an empty WorkID the computed root would be the aws folder itself, so deletion
            ' is skipped.
            If (String.IsNullOrEmpty(WorkID)) Then

            Else

                debugLog(debugType.Log_Info, "ClearMirrorFolder Start!!")
                Dim AWSLocalMirrorRoot As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData).Substring(0, 3) & "aws\" & WorkID & "\"
                ' Recursively deletes the mirror tree that Backup_GetRealAWOPath maps into. The
                ' log line then records whether the folder is gone.
                Directory.Delete(AWSLocalMirrorRoot, True)
                debugLog(debugType.Log_Info, "ClearMirrorFolder End!! delete? " & Not (Directory.Exists(AWSLocalMirrorRoot)))

            End If
        Catch ex As Exception
            debugLog(debugType.Log_Error, "ClearMirrorFolder Err!!" & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Classifies a folder by prefix tests in both directions against each registry backup rule and
    ''' against the collaboration, team and business roots. An empty path returns a RuleType with no
    ''' flags set.
    ''' </summary>
    Public Function CheckPathRuleType(ByVal Folderpath As String) As RuleType
        Dim rovalue As New RuleType
        If Folderpath.Length > 0 Then
            Dim rule As String() = Nothing
            Dim isSync As Boolean = False
            Dim isBackup As Boolean = False
            Dim isCollaboration As Boolean = False
            Dim isTeam As Boolean = False

            ' A trailing backslash is added so that "D:\Work" doesn't match a rule such as
            ' "D:\Workshop\".
            If Not Folderpath.EndsWith("\") Then Folderpath = Folderpath & "\"
            Dim BackupRuleRegistry As Microsoft.Win32.RegistryKey = Nothing
            Try
                ' Each value name under BackupRule is a rule folder. The data "1" marks a sync
                ' rule, and any other data marks a backup rule.
                BackupRuleRegistry = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupRule", False)
                rule = BackupRuleRegistry.GetValueNames()
            Catch ex As Exception

            End Try
            If rule Is Nothing Then

            ElseIf rule.Length <> 0 Then
                Dim RuleFolder_i As String
                Dim FolderPath_i As String = Folderpath
                If Directory.Exists(FolderPath_i) Then
                    If Not FolderPath_i.EndsWith("\") Then FolderPath_i = FolderPath_i & "\"
                End If
                For Each RuleFolder_i In rule
                    Dim RuleFolder_i_Checked As String = RuleFolder_i
                    ' A rule name gets a trailing backslash only if that folder currently exists,
                    ' so a rule for a missing folder is compared as stored.
                    If Directory.Exists(RuleFolder_i_Checked) Then
                        If Not RuleFolder_i_Checked.EndsWith("\") Then RuleFolder_i_Checked = RuleFolder_i_Checked & "\"
                    End If

                    ' This is a case-insensitive prefix test. "d:\work\sub\" lies inside the rule
                    ' "D:\Work\" and sets isSync or isBackup, while the reverse test below sets
                    ' the Parent flags. A path equal to its rule sets both.
                    If FolderPath_i.ToLower(System.Globalization.CultureInfo.InvariantCulture).IndexOf(RuleFolder_i_Checked.ToLower(System.Globalization.CultureInfo.InvariantCulture)) = 0 Then
                        'Folderpath is include in rule
                        If BackupRuleRegistry.GetValue(RuleFolder_i) = "1" Then
                            rovalue.isSync = True
                            ' When several sync rules match, RulePath keeps the last one visited,
                            ' and either test can overwrite it.
                            rovalue.RulePath = RuleFolder_i_Checked
                        Else
                            rovalue.isBackup = True
                        End If
                    End If
                    If RuleFolder_i_Checked.ToLower(System.Globalization.CultureInfo.InvariantCulture).IndexOf(FolderPath_i.ToLower(System.Globalization.CultureInfo.InvariantCulture)) = 0 Then
                        'rule is child of folderpath
                        If BackupRuleRegistry.GetValue(RuleFolder_i) = "1" Then
                            rovalue.isSyncParent = True
                            rovalue.RulePath = RuleFolder_i_Checked
                        Else
                            rovalue.isBackupParent = True
                        End If
                    End If
                Next
            End If

            If BackupRuleRegistry IsNot Nothing Then BackupRuleRegistry.Close()
            ' The same two-way prefix test is repeated for the collaboration, team and business
            ' roots, each given a trailing backslash first.
            Dim CollFolder As String = Collaboration_MyCollaborationPath
            If Not CollFolder.EndsWith("\") Then CollFolder = CollFolder & "\"
            'Checking Folderpath is involve in Collaboration
            If Folderpath.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(CollFolder.ToLower(System.Globalization.CultureInfo.InvariantCulture)) Then
                rovalue.isCollaboration = True
            End If

            'Checking Folderpath include Collaboration
            If CollFolder.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(Folderpath.ToLower(System.Globalization.CultureInfo.InvariantCulture)) Then
                rovalue.isCollaborationParent = True
            End If

            Dim TeamFolder As String = TeamFolder_TeamFolderPath
            If Not TeamFolder.EndsWith("\") Then TeamFolder = TeamFolder & "\"
            If Folderpath.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(TeamFolder.ToLower(System.Globalization.CultureInfo.InvariantCulture)) Then
                rovalue.isTeam = True
            End If
            'Checking Folderpath include Team
            If TeamFolder.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(Folderpath.ToLower(System.Globalization.CultureInfo.InvariantCulture)) Then
                rovalue.isTeamParent = True
            End If

            ' For example the path "E:\" is a parent of a business root "E:\Biz\", so
            ' isBusinessParent is set.
            Dim BuildTeamFolder As String = Business_BusinessFolderPath
            If Not BuildTeamFolder.EndsWith("\") Then BuildTeamFolder = BuildTeamFolder & "\"
            'Checking Folderpath is involve in Business
            If Folderpath.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(BuildTeamFolder.ToLower(System.Globalization.CultureInfo.InvariantCulture)) Then
                rovalue.isBusiness = True
            End If

            'Checking Folderpath include Business
            If BuildTeamFolder.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(Folderpath.ToLower(System.Globalization.CultureInfo.InvariantCulture)) Then
                rovalue.isBusinessParent = True
            End If



        End If
        Return rovalue
    End Function

    Public Sub EnableBackupFolder(ByVal PCID As Integer, ByVal PCName As String)
        ' Turns on both the AWS and backup flags and records the PC folder ID and name.
        ' DisableBackupFolder resets the backup values but leaves AWS_Enable as it is.
        AWS_Enable = True
        Backup_Enable = True
        Backup_PCFolderID = PCID
        BackupFolderName = PCName


    End Sub
    Public Sub DisableBackupFolder()
        Backup_Enable = False
        BackupFolderName = ""
        ' Disabling resets the PC folder ID to -1000 and clears the folder name.
        Backup_PCFolderID = -1000
    End Sub

    Public Function GetFontNameByLanguageSet() As String
        ' Only the "zh-tw" language setting gets a fixed font name. Every other setting uses the
        ' family of the default Windows Forms control font.
        If GetLanguageSet = "zh-tw" Then
            Return "微軟正黑體"
        Else
            Return Control.DefaultFont.FontFamily.Name
        End If
    End Function

    Public Sub ChangeFormControlsToSystemDefaultFont(ByRef inForm As System.Windows.Forms.Control)
        Dim item As System.Windows.Forms.Control = Nothing
        For Each item In inForm.Controls
            Try
                ' Each control keeps its point size and style while only the family changes. The
                ' method then recurses depth-first into the control's children, and an error on
                ' one control skips it and its children but not its siblings.
                Dim _newFont As New Font(GetFontNameByLanguageSet, item.Font.SizeInPoints, item.Font.Style)
                item.Font = _newFont

                If item.Controls IsNot Nothing Then
                    ChangeFormControlsToSystemDefaultFont(item)
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub


End Class
