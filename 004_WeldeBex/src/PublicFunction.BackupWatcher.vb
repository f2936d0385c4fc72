' Gathers the backup feature's settings, paths and helper actions on the shared PublicFunction
' partial class. Most values live in the PropertyTable of the current database, reached through
' ExecuteScalar, ExecuteNonQuery, GetSettingValue and SetSettingValue. A few others go to the
' per-user store or the registry. The database paths move client.db and client.db1 into a folder
' under roaming AppData on NT 6 and later, so later reads find them there. CopySettingFromDBtoDB1
' mirrors the settings tables from the first file into the second, and RunUploader starts the
' separate uploader executable when it is not already running.
Imports System.IO
Imports Microsoft.Win32
Imports SqliteShared
Partial Public Class PublicFunction

    ''' <summary>
    ''' Lazily filled cache of local fixed drives, built from WMI Win32_LogicalDisk rows whose
    ''' DriveType is 3. Entries are trimmed and lowercased device IDs, for example "c:".
    ''' </summary>
    Public ReadOnly Property Backup_LocalDisk() As ArrayList
        Get
            If LocalDiskAL Is Nothing Then
                LocalDiskAL = New ArrayList
            End If
            ' An empty list means nothing has been collected yet, so a failed or empty WMI query
            ' is retried on the next read. A machine with no matching drives also queries again
            ' every time.
            If LocalDiskAL.Count = 0 Then
                Try
                    Dim wmi_query As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_LogicalDisk")
                    For Each wmi_item As System.Management.ManagementObject In wmi_query.Get()
                        Try
                            ' A row whose DriveType cannot be converted only skips that drive; the
                            ' inner Try keeps the scan going.
                            If CUInt(wmi_item("DriveType")).ToString = "3" Then
                                LocalDiskAL.Add(Trim(wmi_item("DeviceID") & "").ToLower)
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                    wmi_query = Nothing
                Catch ex As Exception

                End Try
            End If
            Return LocalDiskAL
        End Get
    End Property
    ''' <summary>
    ''' Read-and-clear handoff: the getter returns the stored value and then blanks the setting, so
    ''' a second read returns "" until something sets it again.
    ''' </summary>
    Public Property Backup_PopSetBackupItem() As String
        Get
            Dim result As String = GetSettingValue(SetPopSetBackupItem, "")
            SetSettingValue(SetPopSetBackupItem, "")
            Return result
        End Get
        Set(ByVal value As String)
            SetSettingValue(SetPopSetBackupItem, value)
        End Set
    End Property
    ''' <summary>
    ''' Same read-and-clear pattern as Backup_PopSetBackupItem, but for cancel requests. Each value
    ''' set is delivered to one reader.
    ''' </summary>
    Public Property Backup_PopCancelBackupItem() As String
        Get
            Dim result As String = GetSettingValue(SetPopCancelBackupItem, "")
            SetSettingValue(SetPopCancelBackupItem, "")
            Return result
        End Get
        Set(ByVal value As String)
            SetSettingValue(SetPopCancelBackupItem, value)
        End Set
    End Property
    ''' <summary>
    ''' Plain pass-through setting; unlike the Pop properties, reading does not clear it.
    ''' </summary>
    Public Property Backup_NowBackupAction() As String
        Get
            Return GetSettingValue("NowBackupAction", "")
        End Get
        Set(ByVal value As String)
            SetSettingValue("NowBackupAction", value)
        End Set
    End Property
    ''' <summary>
    ''' One-shot flag stored as the existence of a 'Status200' row. Setting True inserts a row
    ''' stamped with Now, and reading True deletes it, so only the first read after a set sees True.
    ''' </summary>
    Public Property Backup_Status200() As Boolean
        Get
            ' Any non-blank Id means the row exists; a missing row comes back as Nothing and
            ' becomes "" through the & "" concatenation.
            If Trim(ExecuteScalar("Select Id From PropertyTable Where Name='Status200'") & "") <> "" Then
                Backup_Status200 = True
                ExecuteNonQuery("Delete From PropertyTable Where Name = 'Status200'")
            Else
                Backup_Status200 = False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ExecuteNonQuery("Insert Into PropertyTable(Name,Value) Values('Status200','" & Now() & "')")
            Else
                ExecuteNonQuery("Delete From PropertyTable Where Name = 'Status200'")
            End If
        End Set
    End Property

    ''' <summary>
    ''' True when MonitorListTable has at least one row; limit 1 keeps the query from scanning the
    ''' whole table.
    ''' </summary>
    Public ReadOnly Property Backup_MonitorListHasSomething() As Boolean
        Get
            If Trim(ExecuteScalar("Select Id From MonitorListTable limit 1") & "") <> "" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Property Backup_ErrorCount() As Integer
        Get
            Return BackupErrorCount
        End Get
        Set(ByVal value As Integer)
            BackupErrorCount = value
        End Set
    End Property
    Public ReadOnly Property Backup_SettingAPPath() As String
        Get
            Return WorkFolder & "BackupSetting.exe"
        End Get
    End Property
    ''' <summary>
    ''' The getter returns "" when no row exists. The setter keeps at most one row through the rules
    ''' below.
    ''' </summary>
    Public Property BackupFolderName() As String
        Get
            Dim result As String
            result = Trim(ExecuteScalar("Select Value From PropertyTable Where Name='" & SetBackupFolderName & "'") & "")
            Return result
        End Get
        Set(ByVal value As String)
            ' A blank or whitespace value removes the setting instead of storing an empty string.
            If value.Trim = "" Then
                ExecuteNonQuery("Delete From PropertyTable Where Name = '" & SetBackupFolderName & "'")
            Else
                ' Existence is tested by the stored value, so a row holding only spaces counts as
                ' missing and a second row would be inserted.
                If Trim(ExecuteScalar("Select Value From PropertyTable Where Name = '" & SetBackupFolderName & "'") & "") = "" Then
                    ExecuteNonQuery("Insert Into PropertyTable(Name,Value) Values('" & SetBackupFolderName & "','" & value.Replace("'", "''") & "')")
                Else
                    ExecuteNonQuery("Update PropertyTable Set Value='" & value.Replace("'", "''") & "' Where Name='" & SetBackupFolderName & "'")
                End If
            End If
        End Set
    End Property
#Region "Common Action"
    Public ReadOnly Property PC_Name() As String
        Get
            Dim oShell As New ShellApi
            Dim result As String = oShell.GetComputerNameFromAPI()
            oShell = Nothing
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Two- or three-letter tags naming kinds of watcher events. Their values are fixed strings, so
    ''' code comparing tags depends on them staying unchanged.
    ''' </summary>
    Public ReadOnly Property Backup_W_Changed() As String
        Get
            Return "Ch"
        End Get
    End Property
    Public ReadOnly Property Backup_W_Created() As String
        Get
            Return "Cr"
        End Get
    End Property
    Public ReadOnly Property Backup_W_Deleted() As String
        Get
            Return "De"
        End Get
    End Property
    Public ReadOnly Property Backup_W_Error() As String
        Get
            Return "Er"
        End Get
    End Property
    Public ReadOnly Property Backup_W_Renamed() As String
        Get
            Return "Re"
        End Get
    End Property
    Public ReadOnly Property Backup_W_Move() As String
        Get
            Return "Mv"
        End Get
    End Property
    Public ReadOnly Property Backup_W_DoNow() As String
        Get
            Return "Now"
        End Get
    End Property
    Public ReadOnly Property Backup_DB_ChangeNotify_FileName() As String
        Get
            Return "cdb.ch"
        End Get
    End Property
    ''' <summary>
    ''' Ensures one uploader process is running. It returns True if one already exists or was
    ''' started, False if the process lookup failed or starting threw. Registry flags are written
    ''' after a start, and their failure is ignored.
    ''' </summary>
    Public Function RunUploader() As Boolean
        Dim allupload As Process() = Nothing
        Try
            ' If GetProcessesByName throws, allupload stays Nothing and the method falls through
            ' to return False without trying to start anything.
            allupload = Process.GetProcessesByName("BrivetixStorageUploader")
        Catch ex As Exception

        End Try
        If Not allupload Is Nothing Then
            If allupload.Length > 0 Then
                Return True
            Else
                Try
                    Dim pi As New ProcessStartInfo(WorkFolder & "BrivetixStorageUploader.exe")
                    Dim My_USERID As String = Me.USERID
                    Dim My_userPassword As String = Me.userPassword
                    Dim CRijndael As New CRijndael
                    Dim iPC_ID = GetPC_ID()
                    ' Credentials stored as "Encrypt:<data>" are passed twice through
                    ' StringDecrypt, the first time with the PC ID from GetPC_ID. Any other form
                    ' is passed through unchanged.
                    If My_USERID.Split(":").GetValue(0) = "Encrypt" Then
                        My_USERID = CRijndael.StringDecrypt(CRijndael.StringDecrypt(My_USERID.Split(":").GetValue(1), iPC_ID), "")
                        If My_USERID = "" Then
                            My_USERID = "User_Name_Decrypt_Fail"
                        End If
                    End If
                    ' The password follows the same rule as the user ID. An empty decrypt result
                    ' is replaced by a marker string, so the argument list never holds an empty
                    ' token.
                    If My_userPassword.Split(":").GetValue(0) = "Encrypt" Then
                        My_userPassword = CRijndael.StringDecrypt(CRijndael.StringDecrypt(My_userPassword.Split(":").GetValue(1), iPC_ID), "")
                        If My_userPassword = "" Then
                            My_userPassword = "User_Password_Decrypt_Fail"
                        End If
                    End If
                    CRijndael = Nothing
                    ' Arguments are space-separated: user ID, password, a folder name from
                    ' GetWording, and Now.Ticks. A value containing spaces would shift the
                    ' positions the uploader sees.
                    pi.Arguments = " " & My_USERID & " " & My_userPassword & " " & GetWording("UploadToBrivetixStorage_FolderName") & " " & Now.Ticks
                    pi.UseShellExecute = True
                    pi.Verb = "open"
                    Process.Start(pi)
                    pi = Nothing
                    Try
                        ' OpenSubKey returns Nothing for a missing key, so SetValue then throws.
                        ' The surrounding Try ignores this, and the start still counts as success.
                        Using rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\Uploader", True)
                            rk.SetValue("KEY", "YOUR_UPLOADER_KEY")
                        End Using
                        Using rkYo As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore", True)
                            rkYo.SetValue("UploaderEnable", "1")
                            rkYo.SetValue("UploaderStatus", "1")
                        End Using
                    Catch ex As Exception

                    End Try
                Catch ex As Exception
                    Return False
                End Try
            End If
            ' Reached after a successful start; the earlier branch already returned True when a
            ' process was running.
            allupload = Nothing
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Path of client.db. On NT 6 and later the file lives in TempFolder, which is under roaming
    ''' AppData, and is created there once on first access.
    ''' </summary>
    Public ReadOnly Property Backup_DB_Path() As String
        Get
            If Environment.OSVersion.Platform = PlatformID.Win32NT And Environment.OSVersion.Version.Major >= 6 Then
                Try
                    ' Migration order: a copy at the AppData root (UploaderFolder) is moved in by
                    ' copy then delete. Otherwise the copy shipped in WorkFolder is copied.
                    ' Nothing happens if TempFolder already has the file.
                    If Not File.Exists(TempFolder & "client.db") Then
                        If File.Exists(UploaderFolder & "client.db") Then
                            File.Copy(UploaderFolder & "client.db", TempFolder & "client.db", True)
                            File.Delete(UploaderFolder & "client.db")
                        Else
                            File.Copy(WorkFolder & "client.db", TempFolder & "client.db", True)
                        End If
                    End If
                Catch ex As Exception

                End Try
                ' The path is returned even when the copy failed, so callers must still check
                ' File.Exists, as CopySettingFromDBtoDB1 does.
                Return TempFolder & "client.db"
            Else
                Return WorkFolder & "client.db"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Rebuilds PropertyTable, RuleTable and ExcludeRuleTable in client.db1 from client.db.
    ''' Destination rows are deleted first, then each source row is inserted with single quotes
    ''' doubled. Each read of Backup_DB_Path or Backup_DBBack_Path repeats the folder migration
    ''' check.
    ''' </summary>
    Public Sub CopySettingFromDBtoDB1()
        Dim oDB As ISqlite
        Dim oDBBack As ISqlite
        Dim oSqlite As SqliteS = Nothing
        oDB = Nothing
        Dim oSqliteBack As SqliteS = Nothing
        oDBBack = Nothing
        Dim dt As DataTable
        Dim i As Integer
        Try
            ' Both connections were just set to Nothing, so a fresh SqliteS is always created for
            ' each file. A file is opened only if it exists.
            If oSqlite Is Nothing Or oDB Is Nothing Then
                oSqlite = New SqliteS
                oDB = oSqlite
                If File.Exists(Backup_DB_Path) Then
                    oDB.OpenDB(Backup_DB_Path, False)
                End If
            End If
            If oSqliteBack Is Nothing Or oDBBack Is Nothing Then
                oSqliteBack = New SqliteS
                oDBBack = oSqliteBack
                If File.Exists(Backup_DBBack_Path) Then
                    oDBBack.OpenDB(Backup_DBBack_Path, False)
                End If
            End If
            ' Without a source file nothing is deleted or copied. A missing client.db1 is not
            ' caught here; its queries then fail and are swallowed.
            If oDBBack Is Nothing Or oDB Is Nothing Or Not File.Exists(Backup_DB_Path) Then
                Exit Try
            End If
            ' Clearing before copying makes the destination an exact mirror, so rows removed from
            ' the source disappear from client.db1.
            oDBBack.ExecuteNonQuery("Delete From PropertyTable", False)
            oDBBack.ExecuteNonQuery("Delete From RuleTable", False)
            oDBBack.ExecuteNonQuery("Delete From ExcludeRuleTable", False)
            Try
                dt = oDB.ExecuteQuery("Select * From PropertyTable", False)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For i = 0 To dt.Rows.Count - 1
                        oDBBack.ExecuteNonQuery("Insert Into PropertyTable(Name,Value) Values('" & Trim(dt.Rows(i)("Name") & "").Replace("'", "''") & "','" & Trim(dt.Rows(i)("Value") & "").Replace("'", "''") & "')", False)
                    Next
                End If
                dt = oDB.ExecuteQuery("Select * From RuleTable", False)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For i = 0 To dt.Rows.Count - 1
                        oDBBack.ExecuteNonQuery("Insert Into RuleTable(FullPath) Values('" & Trim(dt.Rows(i)("FullPath") & "").Replace("'", "''") & "')", False)
                    Next
                End If
                dt = oDB.ExecuteQuery("Select * From ExcludeRuleTable", False)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For i = 0 To dt.Rows.Count - 1
                        ' EntryType and BelongToRuleId are inserted unquoted as numbers, so they
                        ' must be numeric. An empty value yields invalid SQL, and that exception
                        ' stops the remaining copying.
                        oDBBack.ExecuteNonQuery("Insert Into ExcludeRuleTable(EntryType,FullPath,BelongToRuleId) Values(" & Trim(dt.Rows(i)("EntryType") & "") & ",'" & Trim(dt.Rows(i)("FullPath") & "").Replace("'", "''") & "'," & Trim(dt.Rows(i)("BelongToRuleId") & "") & ")", False)
                    Next
                End If
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try
        ' Closing runs outside the main Try, so connections are closed even when copying failed.
        ' Each close step has its own Try.
        Try
            oDB.CloseDB()
            oDBBack.CloseDB()
        Catch ex As Exception

        End Try
        Try
            oSqlite.CloseDB()
            oSqliteBack.CloseDB()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same location and migration rules as Backup_DB_Path, applied to client.db1.
    ''' </summary>
    Public ReadOnly Property Backup_DBBack_Path() As String
        Get
            If Environment.OSVersion.Platform = PlatformID.Win32NT And Environment.OSVersion.Version.Major >= 6 Then
                Try
                    If Not File.Exists(TempFolder & "client.db1") Then
                        If File.Exists(UploaderFolder & "client.db1") Then
                            File.Copy(UploaderFolder & "client.db1", TempFolder & "client.db1", True)
                            File.Delete(UploaderFolder & "client.db1")
                        Else
                            File.Copy(WorkFolder & "client.db1", TempFolder & "client.db1", True)
                        End If
                    End If
                Catch ex As Exception

                End Try
                Return TempFolder & "client.db1"
            Else
                Return WorkFolder & "client.db1"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Scratch folder "BS_Temp" under TempFolder on NT 6 and later, or under WorkFolder otherwise.
    ''' It is created on demand and returned without a trailing backslash.
    ''' </summary>
    Public ReadOnly Property Backup_TempFolderPath() As String
        Get
            If Environment.OSVersion.Platform = PlatformID.Win32NT And Environment.OSVersion.Version.Major >= 6 Then
                Try
                    If Not Directory.Exists(TempFolder & "BS_Temp") Then
                        Directory.CreateDirectory(TempFolder & "BS_Temp")
                    End If
                Catch ex As Exception
                    ' "" signals that the folder could not be created, so callers must check for
                    ' an empty result before building paths from it.
                    Return ""
                End Try
                Return TempFolder & "BS_Temp"
            Else
                Try
                    If Not Directory.Exists(WorkFolder & "BS_Temp") Then
                        Directory.CreateDirectory(WorkFolder & "BS_Temp")
                    End If
                Catch ex As Exception
                    Return ""
                End Try
                Return WorkFolder & "BS_Temp"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Chunk size of 16 KiB: 1024 * 16 = 16384 bytes.
    ''' </summary>
    Public ReadOnly Property Backup_TrunkSize() As Long
        Get
            Return 1024 * 16
        End Get
    End Property
    ''' <summary>
    ''' Larger chunk size of 256 KiB: 1024 * 256 = 262144 bytes.
    ''' </summary>
    Public ReadOnly Property Backup_TrunkSize256() As Long
        Get
            Return 1024 * 256
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Per-installation GUID kept in PropertyTable under 'ComputerSeq'. It is generated on first
    ''' use, or replaced when GetNewID is True.
    ''' </summary>
    Public ReadOnly Property Backup_ComputerSeq(Optional ByVal GetNewID As Boolean = False) As String
        Get
            ' Blocks the calling thread, polling once per second, for as long as WaitForCHeck is
            ' True. It never times out.
            Do While WaitForCHeck
                System.Threading.Thread.Sleep(1000)
            Loop
            Dim ComputerSeq As String = Trim(ExecuteScalar("Select Value From PropertyTable Where Name = 'ComputerSeq'") & "")
            ' An empty value means no row yet, so the new GUID is inserted; otherwise the existing
            ' row is updated. Either way the caller receives the new GUID.
            If GetNewID Or ComputerSeq = "" Then
                Dim LastVal As String = System.Guid.NewGuid.ToString
                If ComputerSeq = "" Then
                    ExecuteNonQuery("Insert Into PropertyTable(Name,Value) Values('ComputerSeq','" & LastVal & "')")
                Else
                    ExecuteNonQuery("Update PropertyTable Set Value = '" & LastVal & "' Where Name = 'ComputerSeq'")
                End If
                Return LastVal
            Else
                Return ComputerSeq
            End If
        End Get
    End Property
    Public ReadOnly Property Backup_RootFolderID() As String
        Get
            Return "system.backup.root"
        End Get
    End Property
    ''' <summary>
    ''' True while any MonitorListTable row still has IsBackuped=0, meaning some queued item has not
    ''' been backed up.
    ''' </summary>
    Public ReadOnly Property Backup_Backuping() As Boolean
        Get
            If Trim(ExecuteScalar("Select Id From MonitorListTable Where IsBackuped=0 limit 1") & "") <> "" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Stored as "1" or "0" in the current user's BACKUP_SETTING values. A missing or any other
    ''' value reads as False.
    ''' </summary>
    Public Property Backup_Enable() As Boolean
        Get
            Return GetCurrentUserValue(BACKUP_SETTING, "BackupEnable", "") = "1"
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SetCurrentUserValue(BACKUP_SETTING, "BackupEnable", "1")
            Else
                SetCurrentUserValue(BACKUP_SETTING, "BackupEnable", "0")
            End If
        End Set
    End Property
    Public ReadOnly Property Backup_UploaderStatus() As String
        Get
            Return GetSettingValue(Backup_UpaderStatusName, "")
        End Get
    End Property
    ''' <summary>
    ''' Same "1"/"0" encoding as Backup_Enable, but kept through GetSettingValue rather than the
    ''' per-user store.
    ''' </summary>
    Public Property Backup_UploaderEnable() As Boolean
        Get
            Return GetSettingValue(Backup_UploaderEnableName, "") = "1"
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SetSettingValue(Backup_UploaderEnableName, "1")
            Else
                SetSettingValue(Backup_UploaderEnableName, "0")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns -1000 when the stored value is missing or not numeric, so callers can test for that
    ''' sentinel.
    ''' </summary>
    Public Property Backup_PCFolderID() As Integer
        Get
            Dim result As String = ExecuteScalar("Select Value From PropertyTable where Name='" & Backup_PCFolderIDName & "'")
            If IsNumeric(result) Then
                Return CInt(result)
            Else
                Return -1000
            End If
        End Get
        Set(ByVal value As Integer)
            ' A missing row comes back as Nothing, which VB compares equal to "", so the first set
            ' inserts and later sets update.
            If ExecuteScalar("Select Value From PropertyTable where Name='" & Backup_PCFolderIDName & "'") = "" Then
                ExecuteNonQuery("Insert Into PropertyTable(Name,Value) Values('" & Backup_PCFolderIDName & "','" & value & "')")
            Else
                ExecuteNonQuery("Update PropertyTable Set Value='" & value & "' Where Name='" & Backup_PCFolderIDName & "'")
            End If
        End Set
    End Property
    Public Property Backup_UserID() As String
        Get
            Return USERID
        End Get
        Set(ByVal value As String)
            USERID = value
        End Set
    End Property
    Public Property Backup_UserPW() As String
        Get
            Return userPassword
        End Get
        Set(ByVal value As String)
            userPassword = value
        End Set
    End Property
    ''' <summary>
    ''' Runs only when HKLM has no YoStore PATH value. It creates the key chain, then copies each
    ''' value found under the Wow6432Node copy into the native key.
    ''' </summary>
    Private Sub FixX64RegKeyInstallError()
        Dim YoStoreRegKeyP As String = ""
        Try
            YoStoreRegKeyP = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("PATH", "")
        Catch ex As Exception

        End Try
        ' Runs only when HKLM\SOFTWARE\OBSAZA\OmniStore\YoStore has no PATH value. Each key
        ' level is created in its own Try, so one failure does not stop the later steps.
        If YoStoreRegKeyP = "" Then
            Try
                Registry.LocalMachine.OpenSubKey("SOFTWARE", True).CreateSubKey("OBSAZA")
            Catch ex As Exception

            End Try
            Try
                Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA", True).CreateSubKey("OmniStore")
            Catch ex As Exception

            End Try
            Try
                Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore", True).CreateSubKey("YoStore")
            Catch ex As Exception

            End Try
            Dim OmniStoreRegKey As RegistryKey = Nothing
            Dim YoStoreRegKey As RegistryKey = Nothing
            Try
                ' Opened read-only; if this key is missing, OmniStoreRegKey stays Nothing and no
                ' values are copied.
                OmniStoreRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\OBSAZA\OmniStore\YoStore")
            Catch ex As Exception

            End Try
            Try
                YoStoreRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore", True)
            Catch ex As Exception

            End Try
            Dim i As Integer
            If OmniStoreRegKey IsNot Nothing Then
                ' If opening the target key failed, YoStoreRegKey is Nothing and each SetValue
                ' throws inside the per-value Try. Those values are skipped.
                For i = 0 To OmniStoreRegKey.ValueCount - 1
                    Dim val As String = ""
                    Try
                        ' Each pass re-reads the name list by index, so order follows
                        ' GetValueNames; a missing value is copied as "".
                        val = OmniStoreRegKey.GetValueNames.GetValue(i)
                        YoStoreRegKey.SetValue(val, OmniStoreRegKey.GetValue(OmniStoreRegKey.GetValueNames.GetValue(i), ""))
                    Catch ex As Exception

                    End Try
                Next
            End If
            If OmniStoreRegKey IsNot Nothing Then
                OmniStoreRegKey.Close()
                OmniStoreRegKey = Nothing
            End If
            If YoStoreRegKey IsNot Nothing Then
                YoStoreRegKey.Close()
                YoStoreRegKey = Nothing
            End If
        End If

    End Sub
#Region "Language"
    ''' <summary>
    ''' Computed lazily. If LanguageSetCheck_ForServer leaves iLanguageSetForServer empty, the check
    ''' runs again on the next read.
    ''' </summary>
    Public ReadOnly Property LanguageSetForServer() As String
        Get
            If iLanguageSetForServer = "" Then
                LanguageSetCheck_ForServer()
            End If
            Return iLanguageSetForServer
        End Get
    End Property
#End Region
#Region "UploadFolder"

    ''' <summary>
    ''' Roaming AppData plus a product folder name from GetWording, always ending in a backslash.
    ''' The folder itself is not created here.
    ''' </summary>
    Public ReadOnly Property TempFolder() As String
        Get
            Dim Folder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
            ' Guarantees exactly one separator before the appended name, whether or not
            ' GetFolderPath already ends with one.
            If Not Folder.EndsWith("\") Then
                Folder += "\"
            End If
            Folder += GetWording("BrivetixStorageNewName") & "\"
            Return Folder
        End Get
    End Property
    ''' <summary>
    ''' Root of roaming AppData with a trailing backslash. The database paths treat it as the older
    ''' location to migrate files from.
    ''' </summary>
    Public ReadOnly Property UploaderFolder() As String
        Get
            Dim Folder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
            If Not Folder.EndsWith("\") Then
                Folder += "\"
            End If
            Return Folder
        End Get
    End Property
#End Region
End Class
