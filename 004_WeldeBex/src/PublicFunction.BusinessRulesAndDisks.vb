' Copies per-user client state between the current-user registry, under a key that includes
' GetUID, and the rest of the client. The state covers business rule entries from a server ACL
' list, popup and shortcut flags, the file currently being transferred, recent-file lists and
' selective-sync rules. Business_SetRuleToReg prunes rule subkeys missing from the list, writes
' one subkey per entry, then stores the list's change sequence. The parameterless
' Business_ClearRuleINReg wipes the Rule key and resets that sequence. Path helpers build a
' default local business folder beside the sync folder, and disk helpers scan drive letters C to Z
' for letters with no mounted root.
Imports System.IO
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.AccessControl
Imports log4net
Imports System.Runtime.InteropServices

Partial Public Class PublicFunction

    ''' <summary>
    ''' Only a state of "0" is acted on; any other state writes nothing and returns False. For an
    ''' accepted list, stale subkeys are pruned twice (by the clear call, then by the loop below),
    ''' each entry is written as a subkey named after its EntryNameOrAlias, and the change sequence
    ''' is recorded last.
    ''' </summary>
    Function Business_SetRuleToReg(ByVal ListAclReturn As ServerAPI.ListACLsReturn) As Boolean
        Business_SetRuleToReg = False
        If ListAclReturn.state = "0" Then
            ' That overload removes subkeys with DeleteSubKey, which throws on a subkey that has
            ' its own children. Its single Try ends the pass at the first throw, so the loop below
            ' repeats the pruning with DeleteSubKeyTree.
            Business_ClearRuleINReg(ListAclReturn)
            ' With an empty list no subkeys are written, but the change sequence below is still
            ' recorded.
            If ListAclReturn.AclLists_Count > 0 Then
                Dim RuleSubKey As Microsoft.Win32.RegistryKey
                Dim SubKey As Microsoft.Win32.RegistryKey
                RuleSubKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting\Business\Rule", True)
                ' A subkey survives only if some entry's EntryNameOrAlias equals its name exactly.
                For Each key As String In RuleSubKey.GetSubKeyNames
                    Dim isExist As Boolean = False
                    For Each AclReturn In ListAclReturn.AclLists
                        If AclReturn.EntryNameOrAlias = key Then
                            isExist = True
                            Exit For
                        End If
                    Next
                    If isExist = False Then
                        RuleSubKey.DeleteSubKeyTree(key)
                    End If
                Next

                For Each AclReturn In ListAclReturn.AclLists
                    ' CreateSubKey opens an existing subkey rather than replacing it, so values
                    ' already stored there, such as UnSyncBusinessRule, survive the refresh.
                    SubKey = RuleSubKey.CreateSubKey(AclReturn.EntryNameOrAlias, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                    ' The flag is set to "1" only when it is missing or empty, so a non-empty
                    ' value already stored is kept across repeated refreshes.
                    If SubKey.GetValue("UnSyncBusinessRule", "") = "" Then
                        SubKey.SetValue("UnSyncBusinessRule", "1")
                    End If
                    SubKey.SetValue("EntryNameOrAlias", AclReturn.EntryNameOrAlias)
                    SubKey.SetValue("EntryID", AclReturn.EntryID)
                    ' One string variable is reused for all three joined lists and is reset before
                    ' each one.
                    Dim ExtNegative_String As String = ""
                    Try
                        ExtNegative_String = ""
                        ' Each negative extension gets a "->" prefix and items are joined with
                        ' ":", so {"doc", "pdf"} becomes "->doc:->pdf". A Nothing list throws on
                        ' Count, and the catch leaves the value empty.
                        If AclReturn.ExtNegative.Count > 0 Then
                            For Each ExtNegative As String In AclReturn.ExtNegative
                                ExtNegative_String = ExtNegative_String & IIf(ExtNegative_String = "", "", ":") & "->" & ExtNegative
                            Next
                        End If
                    Catch ex As Exception
                    End Try
                    SubKey.SetValue("ExtNegative", ExtNegative_String)

                    Try
                        ExtNegative_String = ""
                        ' Same join as above with a "+>" prefix, so {"jpg", "png"} becomes
                        ' "+>jpg:+>png".
                        If AclReturn.ExtPositive.Count > 0 Then
                            For Each ExtPositive As String In AclReturn.ExtPositive
                                ExtNegative_String = ExtNegative_String & IIf(ExtNegative_String = "", "", ":") & "+>" & ExtPositive
                            Next
                        End If
                    Catch ex As Exception
                    End Try
                    SubKey.SetValue("ExtPositive", ExtNegative_String)

                    ' Numbers are stored as their ToString text, not as registry DWORD or QWORD
                    ' values.
                    SubKey.SetValue("FileSizeLimit", AclReturn.FileSizeLimit.ToString)

                    ' The Boolean is stored as the text "1" or "0".
                    SubKey.SetValue("isFolder", IIf(AclReturn.isFolder, "1", "0"))

                    SubKey.SetValue("Privilege", AclReturn.Privilege)
                    SubKey.SetValue("PrivilegeNonMember", AclReturn.NonMemberPrivilege)

                    ' In a .NET custom format, "/" and ":" are replaced by the current culture's
                    ' date and time separators, so the stored text can differ between machines.
                    SubKey.SetValue("projectexpiredtimea", AclReturn.projectexpiredtimea.ToString("yyyy/MM/dd HH:mm:ss"))

                    SubKey.SetValue("Quota", AclReturn.Quota.ToString)

                    SubKey.SetValue("QuotaUsed", AclReturn.QuotaUsed.ToString)
                    SubKey.SetValue("RawEntryName", AclReturn.RawEntryName)
                    SubKey.SetValue("RootFolderID", AclReturn.RootFolderID)

                    Try
                        ExtNegative_String = ""
                        ' Surrogates are joined with ";" and no prefix, so {"a", "b"} becomes
                        ' "a;b".
                        If AclReturn.Surrogates.Count > 0 Then
                            For Each Surrogate As String In AclReturn.Surrogates
                                ExtNegative_String = ExtNegative_String & IIf(ExtNegative_String = "", "", ";") & Surrogate
                            Next
                        End If
                    Catch ex As Exception
                    End Try
                    SubKey.SetValue("Surrogates", ExtNegative_String)


                    SubKey.SetValue("UserID", AclReturn.UserID)
                Next
            End If
            ' The list's sequence, which the tray's check compares with the server's next one.
            Business_RuleChangeSeq = ListAclReturn.ChangeSeqSetting

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' With state "0" this removes only subkeys whose names are not in the list. Any other state
    ''' falls through to a full wipe of the Rule key. All exceptions are swallowed.
    ''' </summary>
    Sub Business_ClearRuleINReg(ByVal ListAclReturn As ServerAPI.ListACLsReturn)
        Try
            If ListAclReturn.state = "0" Then
                Dim RuleSubKey As Microsoft.Win32.RegistryKey
                RuleSubKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting\Business\Rule", True)
                For Each key As String In RuleSubKey.GetSubKeyNames
                    Dim isExist As Boolean = False
                    For Each AclReturn In ListAclReturn.AclLists
                        If AclReturn.EntryNameOrAlias = key Then
                            isExist = True
                            Exit For
                        End If
                    Next
                    If isExist = False Then
                        ' DeleteSubKey throws on a subkey that has children. The outer catch then
                        ' stops the rest of this loop.
                        RuleSubKey.DeleteSubKey(key)
                    End If
                Next
            Else
                Business_ClearRuleINReg()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clears the stored change sequence before touching the registry, so the sequence is reset
    ''' even if the registry calls below throw.
    ''' </summary>
    Sub Business_ClearRuleINReg()
        Try
            Business_RuleChangeSeq = ""
            ' The Rule key is deleted with all its children and recreated empty. If Rule is absent
            ' the delete throws, the catch skips the recreate, and no Rule key is made here.
            OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting\Business", True).DeleteSubKeyTree("Rule")
            OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting\Business", True).CreateSubKey("Rule")
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Uses the MyBusinessFolderName private-client setting when it is non-empty. An empty setting
    ''' or an exception yields "Project Space".
    ''' </summary>
    Function GetPrivateClientLocalBusinessDefaultName() As String
        Dim str As String = ""
        Try
            str = GetPrivateClientSetting("MyBusinessFolderName")
            If str <> "" Then
                Return str
            End If
            Return "Project Space"
        Catch ex As Exception
        End Try
        Return "Project Space"

    End Function

    Function GetPrivateClientLocalBusinessDefaultPath() As String
        Dim strRootPath As String = ""
        If String.IsNullOrEmpty(GetUID) Then
            strRootPath = ""
            Return strRootPath
        End If
        ' Only the emptiness of the stored sync path is used. Both branches below replace its
        ' value.
        Dim MySyncFolderPath As String = MySyncFolderState_MySyncFolderPath
        If String.IsNullOrEmpty(MySyncFolderPath) Then
            Return strRootPath
        End If
        ' For a private client the sync path comes from the private-client default, with its
        ' "%value%" placeholder replaced by the UID on the next step.
        If IsPrivateClient Then
            MySyncFolderPath = GetPrivateClientLocalSynDefaultPath()
        End If
        If IsPrivateClient Then
            MySyncFolderPath = MySyncFolderPath.Replace("%value%", GetUID)
        Else
            MySyncFolderPath = GetSystemDefaultDisk() & ProductFullName & "\" & GetUID & "\MySyncFolder\"

        End If

        ' The trailing backslash is dropped first so that LastIndexOf finds the separator before
        ' the last folder name, not the one at the end.
        If MySyncFolderPath.EndsWith("\") Then
            MySyncFolderPath = MySyncFolderPath.Substring(0, MySyncFolderPath.Length - 1)
        End If
        MySyncFolderPath = MySyncFolderPath.Substring(0, MySyncFolderPath.LastIndexOf("\"))

        If MySyncFolderPath.EndsWith("\") = False Then
            MySyncFolderPath = MySyncFolderPath + "\"
        End If
        strRootPath = MySyncFolderPath & GetPrivateClientLocalBusinessDefaultName() & "\"

        Return strRootPath
    End Function

    ''' <summary>
    ''' The flag is stored inverted as HideMySyncFolderPopUP. Only "1" hides the popup, and showing
    ''' it writes "" instead of deleting the value. An exception while reading yields False, so the
    ''' popup is then treated as hidden.
    ''' </summary>
    Property ShowMySyncFolderPopUP As Boolean
        Get
            Try
                If OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting",
                         False).GetValue("HideMySyncFolderPopUP", "") = "1" Then
                    Return False
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting",
                         True).SetValue("HideMySyncFolderPopUP", IIf(value, "", "1"))
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Only a stored "1" reads as True. A missing value, "0" or an exception all read as False.
    ''' </summary>
    Property CreateMySyncFolderShortcut As Boolean
        Get
            Try
                If Not OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting",
                         False).GetValue("CreateMySyncFolderShortcut", "") = "1" Then
                    Return False
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                ' Nothing is written while the UID is empty, so no value lands under a key whose
                ' UID segment is blank.
                If Not String.IsNullOrEmpty(GetUID) Then
                    If value Then
                        OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting",
                         True).SetValue("CreateMySyncFolderShortcut", "1")
                    Else
                        OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting",
                         True).SetValue("CreateMySyncFolderShortcut", "0")
                    End If
                End If


            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This property and the next three read the FilePath, FileSize, ProcessedSize and Direction
    ''' values of the same key. Each returns "" or 0 when the read or the conversion throws.
    ''' </summary>
    ReadOnly Property MySyncFolderState_OnProcessingMySyncFolderFile As String
        Get
            Try
                Return OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\File\OnProcessingMySyncFolderFile",
                         False).GetValue("FilePath", "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    ReadOnly Property MySyncFolderState_OnProcessingMySyncFolderFileSize As Long
        Get
            Try
                ' GetValue returns an Object that is converted to Long on return. Data that does
                ' not convert throws inside the Try and yields 0.
                Return OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\File\OnProcessingMySyncFolderFile",
                         False).GetValue("FileSize", 0)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    ReadOnly Property MySyncFolderState_OnProcessingMySyncFolderFileProcessedSize As Long
        Get
            Try
                Return OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\File\OnProcessingMySyncFolderFile",
                         False).GetValue("ProcessedSize", 0)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the Direction text in lower case, not a Boolean. The invariant culture keeps the
    ''' lowering the same under every locale.
    ''' </summary>
    ReadOnly Property MySyncFolderState_OnProcessingMySyncFolderFile_isUpload As String
        Get
            Try
                Return CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\File\OnProcessingMySyncFolderFile",
                         False).GetValue("Direction", "")).ToLower(System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the data of each non-blank value under RecentSyncFiles\Files, in GetValueNames
    ''' order. An empty UID returns an empty list. If GetUID.Trim throws, the catch swallows it and
    ''' the read continues anyway.
    ''' </summary>
    ReadOnly Property MySyncFolderState_RecentSyncFiles As ArrayList
        Get
            Dim Result As New ArrayList
            Try

                If String.IsNullOrEmpty(GetUID.Trim) Then
                    Return Result
                End If
            Catch ex As Exception
            End Try
            Try
                Dim InstallSubKey As Microsoft.Win32.RegistryKey = Nothing
                Dim ExtSubKey As Microsoft.Win32.RegistryKey = Nothing
                Dim ExtName As String

                InstallSubKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\RecentSyncFiles", False)
                ' A missing parent key or Files subkey returns an empty list instead of throwing.
                If InstallSubKey Is Nothing Then Return Result
                ExtSubKey = InstallSubKey.OpenSubKey("Files")

                If ExtSubKey Is Nothing Then Return Result

                For Each ExtName In ExtSubKey.GetValueNames
                    Dim TempValue As String = ""
                    Try
                        ' Data that will not convert to a String is caught and treated as blank.
                        ' The If() on the next line also treats Nothing as blank.
                        TempValue = ExtSubKey.GetValue(ExtName)
                    Catch ex As Exception

                    End Try
                    If If(TempValue, "").Trim <> "" Then
                        Result.Add(TempValue)
                    End If

                Next
                Return Result

            Catch ex As Exception
                Return Result
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same read pattern as RecentSyncFiles but under RecentCollaborationFiles, without the
    ''' empty-UID check.
    ''' </summary>
    ReadOnly Property CollaborationState_RecentCollaborationFiles As ArrayList
        Get
            Dim Result As New ArrayList
            Try


                Dim InstallSubKey As Microsoft.Win32.RegistryKey = Nothing
                Dim ExtSubKey As Microsoft.Win32.RegistryKey = Nothing
                Dim ExtName As String

                InstallSubKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\RecentCollaborationFiles", False)
                If InstallSubKey Is Nothing Then Return Result
                ExtSubKey = InstallSubKey.OpenSubKey("Files")

                If ExtSubKey Is Nothing Then Return Result

                For Each ExtName In ExtSubKey.GetValueNames
                    Dim TempValue As String = ""
                    Try
                        TempValue = ExtSubKey.GetValue(ExtName)
                    Catch ex As Exception

                    End Try
                    If If(TempValue, "").Trim <> "" Then
                        Result.Add(TempValue)
                    End If

                Next
                Return Result

            Catch ex As Exception
                Return Result
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same read pattern under RecentTeamFiles, without the empty-UID check.
    ''' </summary>
    ReadOnly Property TeamFolderState_RecentTeamFiles As ArrayList
        Get
            Dim Result As New ArrayList
            Try


                Dim InstallSubKey As Microsoft.Win32.RegistryKey = Nothing
                Dim ExtSubKey As Microsoft.Win32.RegistryKey = Nothing
                Dim ExtName As String

                InstallSubKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\RecentTeamFiles", False)
                If InstallSubKey Is Nothing Then Return Result
                ExtSubKey = InstallSubKey.OpenSubKey("Files")

                If ExtSubKey Is Nothing Then Return Result

                For Each ExtName In ExtSubKey.GetValueNames
                    Dim TempValue As String = ""
                    Try
                        TempValue = ExtSubKey.GetValue(ExtName)
                    Catch ex As Exception

                    End Try
                    If If(TempValue, "").Trim <> "" Then
                        Result.Add(TempValue)
                    End If

                Next
                Return Result

            Catch ex As Exception
                Return Result
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same read pattern under RecentBusinessFiles, without the empty-UID check.
    ''' </summary>
    ReadOnly Property Business_RecentBusinessFiles As ArrayList
        Get
            Dim Result As New ArrayList
            Try


                Dim InstallSubKey As Microsoft.Win32.RegistryKey = Nothing
                Dim ExtSubKey As Microsoft.Win32.RegistryKey = Nothing
                Dim ExtName As String

                InstallSubKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\RecentBusinessFiles", False)
                If InstallSubKey Is Nothing Then Return Result
                ExtSubKey = InstallSubKey.OpenSubKey("Files")

                If ExtSubKey Is Nothing Then Return Result

                For Each ExtName In ExtSubKey.GetValueNames
                    Dim TempValue As String = ""
                    Try
                        TempValue = ExtSubKey.GetValue(ExtName)
                    Catch ex As Exception

                    End Try
                    If If(TempValue, "").Trim <> "" Then
                        Result.Add(TempValue)
                    End If

                Next
                Return Result

            Catch ex As Exception
                Return Result
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same read pattern under RecentBackupFiles, without the empty-UID check.
    ''' </summary>
    ReadOnly Property MySyncFolderState_RecentBackupFiles As ArrayList
        Get
            Dim Result As New ArrayList
            Try


                Dim InstallSubKey As Microsoft.Win32.RegistryKey = Nothing
                Dim ExtSubKey As Microsoft.Win32.RegistryKey = Nothing
                Dim ExtName As String

                InstallSubKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\RecentBackupFiles", False)
                If InstallSubKey Is Nothing Then Return Result
                ExtSubKey = InstallSubKey.OpenSubKey("Files")

                If ExtSubKey Is Nothing Then Return Result

                For Each ExtName In ExtSubKey.GetValueNames
                    Dim TempValue As String = ""
                    Try
                        TempValue = ExtSubKey.GetValue(ExtName)
                    Catch ex As Exception

                    End Try
                    If If(TempValue, "").Trim <> "" Then
                        Result.Add(TempValue)
                    End If

                Next
                Return Result

            Catch ex As Exception
                Return Result
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Each rule is stored as a value name with empty data under SelectiveSyncRule. Setting the
    ''' property replaces the whole set, and reading it returns every non-blank name.
    ''' </summary>
    Property MySyncFolder_SelectiveSyncRule As ArrayList
        Get
            Dim Result As New ArrayList
            Try
                Dim InstallSubKey As Microsoft.Win32.RegistryKey = Nothing
                Dim ExtName As String = ""
                InstallSubKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\SelectiveSyncRule", False)

                If InstallSubKey Is Nothing Then Return Result

                ' Rules are the value names under SelectiveSyncRule (the setter writes them so), and
                ' blank names are dropped.
                For Each ExtName In InstallSubKey.GetValueNames
                    Dim TempValue As String = ""
                    Try
                        TempValue = ExtName
                    Catch ex As Exception

                    End Try
                    If If(TempValue, "").Trim <> "" Then
                        Result.Add(TempValue)
                    End If

                Next
            Catch ex As Exception
            End Try
            Return Result
        End Get
        Set(value As ArrayList)
            Try

                Dim ExcludeFolders_SubKey As Microsoft.Win32.RegistryKey = Nothing
                ExcludeFolders_SubKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\SelectiveSyncRule", True)
                If ExcludeFolders_SubKey Is Nothing Then
                    Exit Property
                Else
                    Dim ExName As String
                    ' All existing values are deleted first, so assigning an empty list clears
                    ' every rule. A failed delete is skipped and the loop moves on to the next
                    ' value.
                    For Each ExName In ExcludeFolders_SubKey.GetValueNames
                        Try
                            ExcludeFolders_SubKey.DeleteValue(ExName)
                        Catch ex As Exception
                        End Try
                    Next
                End If
                ' A Nothing list throws here, after the deletes, and the catch leaves the rules
                ' cleared.
                If value.Count = 0 Then
                    Exit Property
                End If
                For n = 0 To value.Count - 1
                    ' Each item is trimmed, and a Nothing item becomes "" through the
                    ' concatenation. An empty name writes the key's default value, which the
                    ' getter drops as blank. Duplicate items overwrite the same value, so each
                    ' appears only once.
                    ExcludeFolders_SubKey.SetValue(Trim(value.Item(n) & ""), "")
                Next

            Catch ex As Exception
            End Try
        End Set
    End Property


    ''' <summary>
    ''' Takes the first three characters of the system folder path when ":\" appears after its first
    ''' character, so "C:\Windows\system32" gives "C:\". Otherwise, or on an exception, the result
    ''' stays the lowercase "c:\".
    ''' </summary>
    Public Function GetSystemDefaultDisk() As String
        GetSystemDefaultDisk = "c:\"
        Dim DefaultDisk As String = ""
        Try
            DefaultDisk = Environment.GetFolderPath(Environment.SpecialFolder.System)
            If DefaultDisk.IndexOf(":\") > 0 Then
                GetSystemDefaultDisk = DefaultDisk.Substring(0, 3)
            End If
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Returns the first letter from C to Z, with a colon (for example "E:"), that has no drive
    ''' behind it. A letter counts as free when no DriveInfo comes back, when its DriveType is
    ''' NoRootDirectory, or when the lookup throws. When every letter is taken the result is "B:".
    ''' </summary>
    Function GetSystemFreeDiskID() As String

        Dim DefaultDisk As String = "CDEFGHIJKLMNOPQRSTUVWXYZ"
        For n = 0 To DefaultDisk.Length - 1
            Try
                ' A DriveInfo object can exist for an unmapped letter, which is why its DriveType
                ' is also checked.
                Dim driveFreeSpace As System.IO.DriveInfo = My.Computer.FileSystem.GetDriveInfo(DefaultDisk.Substring(n, 1) & ":\")

                If driveFreeSpace Is Nothing Then
                    Return DefaultDisk.Substring(n, 1) & ":"
                End If

                If driveFreeSpace.DriveType = IO.DriveType.NoRootDirectory Then
                    Return DefaultDisk.Substring(n, 1) & ":"
                End If
            Catch ex As Exception
                Return DefaultDisk.Substring(n, 1) & ":"
            End Try

        Next
        Return "B:"
    End Function

    Function GetSystemFreeDiskIDArray() As String()

        ' Applies the same free-letter test to every letter from C to Z and collects all the free
        ' ones, in alphabetical order.
        Dim DefaultDisk As String = "CDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim FreeDisk As String = ""
        Dim n As Integer
        For n = 0 To DefaultDisk.Length - 1
            Try
                Dim driveFreeSpace As System.IO.DriveInfo = My.Computer.FileSystem.GetDriveInfo(DefaultDisk.Substring(n, 1) & ":\")
                If driveFreeSpace Is Nothing Then
                    FreeDisk = FreeDisk & DefaultDisk.Substring(n, 1)
                Else

                    If driveFreeSpace.DriveType = IO.DriveType.NoRootDirectory Then
                        FreeDisk = FreeDisk & DefaultDisk.Substring(n, 1)
                    End If
                End If
            Catch ex As Exception
                FreeDisk = FreeDisk & DefaultDisk.Substring(n, 1)
            End Try

        Next
        ' One entry per free letter: free letters "XYZ" give {"X:", "Y:", "Z:"}.
        Dim strDisk(FreeDisk.Length - 1) As String
        For n = 0 To FreeDisk.Length - 1
            strDisk(n) = FreeDisk.Substring(n, 1) & ":"
        Next

        Return strDisk
    End Function


End Class
