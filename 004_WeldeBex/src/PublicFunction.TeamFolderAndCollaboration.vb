' Stores per-user team-folder, sync-folder, collaboration, overlay-icon and IE-bookmark settings
' in the current user's registry, under a key that includes GetUID. Team-folder exclusion rules
' are kept as value names with empty data under BackupRule\UnSyncTeamRule:
' TeamFolder_SelectiveSync_GetRule reads them, AddRule replaces the whole set, and DeleteRule
' removes one. Scalar settings are string values under BackupSetting, reached through
' OpenCurrentUserReg. Most getters catch errors and return False or "" instead of throwing. The
' sync-folder and collaboration path getters fill in a default when nothing is set and write it
' back, so reading them can change the registry.
Option Strict Off
Option Explicit On

Imports System.Security.Cryptography
Imports System.IO

Partial Public Class PublicFunction

    ''' <summary>
    ''' Only the value names matter, because each rule is a name with empty data. CreateSubKey
    ''' creates the key if it is missing, so the first call returns an empty list rather than
    ''' failing. Any exception ends the read and returns whatever names were collected so far.
    ''' </summary>
    Public Function TeamFolder_SelectiveSync_GetRule() As ArrayList
        Dim result As New ArrayList
        Dim user_reg As Microsoft.Win32.RegistryKey
        Try
            user_reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupRule\UnSyncTeamRule", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            Dim i As Integer
            Dim sets As String()
            sets = user_reg.GetValueNames()
            For i = 0 To sets.Length - 1
                Try
                    result.Add(sets(i))
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

        End Try
        ' user_reg is still Nothing if CreateSubKey threw, which is why it is tested before Close.
        If user_reg IsNot Nothing Then user_reg.Close()
        user_reg = Nothing

        Return result
    End Function

    ''' <summary>
    ''' Replaces every stored rule with the keys of RuleString whose value converts to False; keys
    ''' whose value is True are dropped. Opening the key and the clearing loop are outside any Try,
    ''' so errors there reach the caller. The result is True when the list is empty (everything
    ''' cleared) or when at least one rule was written. Example: {"Docs ": False, "b": True} clears
    ''' the old set, stores the single name "docs", and returns True. A non-empty list where every
    ''' value is True returns False and leaves no rules.
    ''' </summary>
    Public Function TeamFolder_SelectiveTeamFolder_AddRule(ByRef RuleString As SortedList) As Boolean
        Dim result As Boolean = False
        Dim user_reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupRule\UnSyncTeamRule", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        Dim i As Integer
        Dim sets As String()
        '刪掉所有規則
        sets = user_reg.GetValueNames()
        ' Each value is deleted inside its own Try, so one failure does not stop the rest. Any
        ' value that fails to delete stays in the key and is still read back as a rule.
        For i = 0 To sets.Length - 1
            Try
                user_reg.DeleteValue(sets(i))
            Catch ex As Exception

            End Try
        Next

        Try
            ' An empty list means "remove all", which the loop above has already done, so the
            ' method reports success and stops here.
            If RuleString.Count = 0 Then
                result = True
                '代表全部移除完成
                user_reg.Close()
                Return result
            End If
            For i = 0 To RuleString.Count - 1
                Try
                    ' CBool on an item that cannot convert throws. The inner Catch then skips only
                    ' that key and the loop carries on.
                    If CBool(RuleString.Item(RuleString.GetKey(i))) = False Then
                        ' The key is lowercased with the invariant culture and trimmed, the same
                        ' normalization DeleteRule uses, so the two methods agree on value names.
                        ' With Option Strict Off the ToLower call is late-bound, so a key that is
                        ' not a string throws and is skipped.
                        Dim tmp_string As String = CStr(RuleString.GetKey(i).ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim)
                        '代表要存
                        user_reg.SetValue(tmp_string, "")
                        result = True
                    End If
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

        End Try
        user_reg.Close()
        user_reg = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Normalizes the name the same way AddRule does, so "Docs " removes the stored "docs".
    ''' DeleteValue throws when the name is absent, so removing a rule that does not exist returns
    ''' False. Opening the key is not inside the Try.
    ''' </summary>
    Public Function TeamFolder_SelectiveTeamFolder_DeleteRule(ByRef RuleString As String) As Boolean
        Dim result As Boolean = False
        Dim user_reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupRule\UnSyncTeamRule", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        Dim i As Integer
        Dim sets As String()
        Dim tmp_string As String = CStr(RuleString.ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim)
        '要刪掉這規則
        Try
            user_reg.DeleteValue(tmp_string)
            result = True
        Catch ex As Exception

        End Try
        If user_reg IsNot Nothing Then user_reg.Close()
        user_reg = Nothing
        Return result
    End Function

    ''' <summary>
    ''' The setting is stored as the string "1" or "0". A missing value, any other string, or a
    ''' failure to open the key all read as False.
    ''' </summary>
    Public Property TeamFolder_TeamFolderEnabled As Boolean
        Get
            Try
                Dim tmp_Team_FolderEnabled As String = CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("MyTeamFolderEnabled", ""))
                If tmp_Team_FolderEnabled = "1" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                If Value = True Then
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MyTeamFolderEnabled", "1")
                Else
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MyTeamFolderEnabled", "0")
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored string, or "" when it is missing or the key cannot be read. The setter
    ''' stores the value unchanged and ignores write failures.
    ''' </summary>
    Public Property TeamFolder_TeamFolderUserID As String
        Get
            Try
                Dim tmp_TeamFolder_UserID As String = CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("MyTeamFolderUID", ""))
                Return tmp_TeamFolder_UserID
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MyTeamFolderUID", Value)
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same contract as TeamFolder_TeamFolderUserID, but for the MyTeamFolderID value.
    ''' </summary>
    Public Property TeamFolder_TeamFolderID As String
        Get
            Try
                Dim tmp_TeamFolder_ID As String = CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("MyTeamFolderID", ""))
                Return tmp_TeamFolder_ID
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MyTeamFolderID", Value)
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' The getter adds a trailing backslash to any non-blank path and then collapses every doubled
    ''' backslash. Example: stored "D:\\Team" becomes "D:\\Team\", then "D:\Team\". A leading "\\"
    ''' UNC prefix is collapsed in the same way.
    ''' </summary>
    Public Property TeamFolder_TeamFolderPath As String
        Get
            Try
                Dim tmp_TeamFolder_Path As String = CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("MyTeamFolderPath", ""))
                If tmp_TeamFolder_Path.Trim.Length > 0 And Not tmp_TeamFolder_Path.EndsWith("\") Then
                    tmp_TeamFolder_Path = tmp_TeamFolder_Path & "\"
                End If
                tmp_TeamFolder_Path = tmp_TeamFolder_Path.Replace("\\", "\")
                Return tmp_TeamFolder_Path
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' The setter collapses doubled backslashes but does not add the trailing
                ' backslash; the getter adds it on read.
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MyTeamFolderPath", Value.Replace("\\", "\"))
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same read and write rules as TeamFolder_TeamFolderPath, applied to the MyTeamFolderOldPath
    ''' value.
    ''' </summary>
    Public Property TeamFolder_TeamFolderOldPath As String
        Get
            Try
                Dim tmp_TeamFolder_OldPath As String = CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("MyTeamFolderOldPath", ""))
                If tmp_TeamFolder_OldPath.Trim.Length > 0 And Not tmp_TeamFolder_OldPath.EndsWith("\") Then
                    tmp_TeamFolder_OldPath = tmp_TeamFolder_OldPath & "\"
                End If
                tmp_TeamFolder_OldPath = tmp_TeamFolder_OldPath.Replace("\\", "\")
                Return tmp_TeamFolder_OldPath
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MyTeamFolderOldPath", Value.Replace("\\", "\"))
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' The getter adds a trailing backslash to any non-blank path. Unlike the team-folder paths,
    ''' neither the getter nor the setter collapses doubled backslashes.
    ''' </summary>
    Public Property MySyncFolderState_OldMySyncFolderPath As String
        Get
            Try
                Dim tmp_MySyncFolderOldPath As String = CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("OldMySyncFolderPath", ""))
                If tmp_MySyncFolderOldPath.Trim.Length > 0 And Not tmp_MySyncFolderOldPath.EndsWith("\") Then
                    tmp_MySyncFolderOldPath = tmp_MySyncFolderOldPath & "\"
                End If
                Return tmp_MySyncFolderOldPath
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("OldMySyncFolderPath", Value)
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Resolves the sync folder through a fallback chain: MySyncFolderPath, then MainSyncFolder,
    ''' then OldMySyncFolderPath, then a default built from the system disk. Whichever fallback is
    ''' chosen is written back to MySyncFolderPath, so later reads stop at the first step. Example:
    ''' MySyncFolderPath is empty and MainSyncFolder is "E:\Sync", so the getter returns "E:\Sync\"
    ''' and stores that string.
    ''' </summary>
    Public Property MySyncFolderState_MySyncFolderPath As String
        Get
            Try
                Dim tmp_MySyncFolderPath As String = ""
                Dim tmp_MySyncFolder As String = ""
                Dim tmp_MySyncFolderOldPath As String = ""
                tmp_MySyncFolderPath = CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("MySyncFolderPath", ""))
                If tmp_MySyncFolderPath.Trim.Length > 0 And Not tmp_MySyncFolderPath.EndsWith("\") Then
                    tmp_MySyncFolderPath = tmp_MySyncFolderPath & "\"
                End If
                ' This test uses IsNullOrEmpty without trimming. A stored value made only of
                ' spaces skips every fallback and is returned as it is, with no backslash added.
                If String.IsNullOrEmpty(tmp_MySyncFolderPath) Then
                    tmp_MySyncFolder = CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("MainSyncFolder", ""))
                    If tmp_MySyncFolder.Trim.Length > 0 And Not tmp_MySyncFolder.EndsWith("\") Then
                        tmp_MySyncFolder = tmp_MySyncFolder & "\"
                    End If
                End If
                If String.IsNullOrEmpty(tmp_MySyncFolderPath) And String.IsNullOrEmpty(tmp_MySyncFolder) Then
                    tmp_MySyncFolderOldPath = CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("OldMySyncFolderPath", ""))
                    If tmp_MySyncFolderOldPath.Trim.Length > 0 And Not tmp_MySyncFolderOldPath.EndsWith("\") Then
                        tmp_MySyncFolderOldPath = tmp_MySyncFolderOldPath & "\"
                    End If
                End If
                ' Each debugLog call has its own Try, so a logging failure cannot abort the
                ' fallback chain.
                If String.IsNullOrEmpty(tmp_MySyncFolderPath) Then
                    Try
                        debugLog(debugType.Log_Info, "MySyncFolderState_MySyncFolderPath MySyncFolderPath is null")
                    Catch ex As Exception

                    End Try
                    If String.IsNullOrEmpty(tmp_MySyncFolder) Then
                        Try
                            debugLog(debugType.Log_Info, "MySyncFolderState_MySyncFolderPath MainSyncFolder is null")
                        Catch ex As Exception

                        End Try
                        If String.IsNullOrEmpty(tmp_MySyncFolderOldPath) Then
                            Try
                                debugLog(debugType.Log_Info, "MySyncFolderState_MySyncFolderPath OldMySyncFolderPath is null")
                            Catch ex As Exception

                            End Try
                            ' The default is built from GetSystemDefaultDisk, ProductFullName and
                            ' TempUID. It is used only when all three registry values are empty.
                            tmp_MySyncFolderPath = GetSystemDefaultDisk() & ProductFullName & "\" & TempUID & "\MySyncFolder\"
                            OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MySyncFolderPath", tmp_MySyncFolderPath)
                        Else
                            tmp_MySyncFolderPath = tmp_MySyncFolderOldPath
                            OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MySyncFolderPath", tmp_MySyncFolderPath)
                        End If
                    Else
                        tmp_MySyncFolderPath = tmp_MySyncFolder
                        OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MySyncFolderPath", tmp_MySyncFolderPath)
                    End If
                End If

                ' Any exception, including one thrown while writing a fallback back to the
                ' registry, makes the getter return "".
                Return tmp_MySyncFolderPath
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' The setter stores the value exactly as given, with no trailing-backslash or
                ' doubled-backslash handling.
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MySyncFolderPath", Value)
            Catch ex As Exception

            End Try
        End Set
    End Property
#Region "Collaboration"
    ''' <summary>
    ''' Returns True only when the collaboration folder exists on disk and inPath starts with its
    ''' path, compared case-insensitively. The base path normally ends in a backslash, so the folder
    ''' path written without that final backslash does not match. A Nothing inPath throws, because
    ''' nothing here catches it.
    ''' </summary>
    Public Function Collaboration_IsUnderCollaboratino(ByVal inPath As String) As Boolean
        Dim Result As Boolean = False
        If System.IO.Directory.Exists(GetMainCollaborationPath()) Then
            If inPath.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(GetMainCollaborationPath().ToLower(System.Globalization.CultureInfo.InvariantCulture)) Then
                Result = True
            End If
        Else
            Result = False
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Returns the stored collaboration path. If the stored value is blank, it builds a default
    ''' from GetSystemDefaultDisk, ProductFullName and GetUID and persists it. With an empty UID it
    ''' returns "" and writes nothing. It does not create the folder, so
    ''' Collaboration_IsUnderCollaboratino stays False until something else creates it.
    ''' </summary>
    Public Function GetMainCollaborationPath() As String
        Dim Result As String = ""
        Try
            Dim tmp_CollaborationPath As String = Collaboration_MyCollaborationPath
            If tmp_CollaborationPath.Trim = "" Then
                Dim tmp_CollaborationDrive As String = ""
                Dim tmp_CurrUID As String = GetUID
                If Not String.IsNullOrEmpty(tmp_CurrUID) Then
                    tmp_CollaborationDrive = GetSystemDefaultDisk() & ProductFullName & "\" & tmp_CurrUID & "\Collaboration\"
                    Result = tmp_CollaborationDrive
                    Collaboration_MyCollaborationPath = tmp_CollaborationDrive
                Else
                End If
            Else
                Result = tmp_CollaborationPath
            End If
        Catch ex As Exception

        End Try
        Return Result
    End Function
    ''' <summary>
    ''' The getter adds a trailing backslash to any non-blank stored value. The setter writes the
    ''' value unchanged and ignores failures.
    ''' </summary>
    Public Property Collaboration_MyCollaborationPath As String
        Get
            Try
                Dim tmp_CollaborationPath As String = CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("MyCollaborationPath", ""))
                If tmp_CollaborationPath.Trim.Length > 0 And Not tmp_CollaborationPath.EndsWith("\") Then
                    tmp_CollaborationPath = tmp_CollaborationPath & "\"
                End If
                Return tmp_CollaborationPath
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MyCollaborationPath", Value)
            Catch ex As Exception

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Same read and write rules as Collaboration_MyCollaborationPath, applied to the
    ''' MyCollaborationOldPath value.
    ''' </summary>
    Public Property Collaboration_MyCollaborationOldPath As String
        Get
            Try
                Dim tmp_CollaborationPath As String = CStr(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("MyCollaborationOldPath", ""))
                If tmp_CollaborationPath.Trim.Length > 0 And Not tmp_CollaborationPath.EndsWith("\") Then
                    tmp_CollaborationPath = tmp_CollaborationPath & "\"
                End If
                Return tmp_CollaborationPath
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("MyCollaborationOldPath", Value)
            Catch ex As Exception

            End Try
        End Set
    End Property
#End Region

#Region "系統設定，隱藏共用樹狀檔案管理介面及檔案 icon 記號"
    ''' <summary>
    ''' Hidden means the stored value is "1". Turning the option off writes an empty string rather
    ''' than deleting the value. The late-bound comparison with "1" reads a missing value as "",
    ''' which gives False.
    ''' </summary>
    Public Property HideSyncOverlayIcon As Boolean
        Get
            Try
                If OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("HideSyncOverlayIcon", "") = "1" Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Try
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("HideSyncOverlayIcon", "1")
                Catch ex As Exception

                End Try
            Else
                Try
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("HideSyncOverlayIcon", "")
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property
#End Region

#Region "同步其他應用程式書籤"
    ''' <summary>
    ''' The option counts as on when IE_FAVORITES under SyncRule\Misc holds any non-empty string.
    ''' The getter opens the key with CreateSubKey, so simply reading the option creates the key
    ''' when it is missing.
    ''' </summary>
    Public Property Sync_SyncBookMark_IE As Boolean
        Get
            Dim Result As Boolean = False
            Dim user_reg As Microsoft.Win32.RegistryKey
            Try
                user_reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupSetting\SyncRule\Misc", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)

                If user_reg Is Nothing Then
                    Result = False
                Else
                    If user_reg.GetValue("IE_FAVORITES", "") = "" Then
                        Result = False
                    Else
                        Result = True
                    End If
                End If
            Catch ex As Exception
                Result = False
            End Try

            ' user_reg is still Nothing if CreateSubKey threw, so it is tested before Close.
            If user_reg IsNot Nothing Then user_reg.Close()
            user_reg = Nothing

            Return Result
        End Get
        Set(ByVal Value As Boolean)
            ' Turning the option on writes the value name as its own data, which makes it
            ' non-empty for the getter.
            If Value Then
                Try
                    Dim user_reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupSetting\SyncRule\Misc", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                    user_reg.SetValue("IE_FAVORITES", "IE_FAVORITES")
                    user_reg.Close()
                    user_reg = Nothing
                Catch ex As Exception

                End Try
            Else
                Try
                    Dim user_reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupSetting\SyncRule\Misc", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                    ' Passing False means a value that is already absent is not an error, so
                    ' turning the option off twice succeeds quietly.
                    user_reg.DeleteValue("IE_FAVORITES", False)
                    user_reg.Close()
                    user_reg = Nothing
                Catch ex As Exception

                End Try
            End If
        End Set
    End Property

#End Region
End Class
