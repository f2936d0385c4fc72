' Keeps shared SQLite connections to a main client database and to a backup copy of it, and
' maintains backup rules, exclude rules and monitoring tables in that database. Creating an
' instance opens the connections through NewClientDB unless told not to. If the main file cannot
' be opened, a one-shot timer calls NewClientDB again after a second. A freshly opened main file
' is integrity-checked; a damaged one is set aside, replaced by the backup file and reopened. The
' rule methods read and rewrite rows through ExecuteQuery, ExecuteNonQuery and ExecuteScalar,
' doubling single quotes in text before building SQL.
Imports SqliteShared


Partial Public Class PublicFunction
    Private PWD As String = "XPPublicFunction"
    Private NotCallByObsazaAP As Boolean = True
    Friend Shared ClientDBI As SqliteS
    Friend Shared ClientDB As ISqlite
    Friend Shared ClientDBI_B As SqliteS
    Friend Shared ClientDB_B As ISqlite
    Private SQLOnlyUseLower As Boolean = True
    Public Const BACKUP_SERVICE As String = "TorviNia"
    Public Const BACKUP_SETTING As String = "Software\OBSAZA\OmniStore\YoStore\BackupSetting"
    Public Const BACKUP_NOW As String = "Software\OBSAZA\OmniStore\YoStore\BackupNow"
    Public Const BACKUP_STAT As String = "Software\OBSAZA\OmniStore\YoStore\Stat"
    Friend Shared Language_String As New Hashtable
    Friend Shared LanguageSet As String = ""
    Friend Shared logitLevel As Integer = -1
    Public Shared Event LogEventR As LogEventREventHandler
#Region " General Variable And Constructor"
    ''' <summary>
    ''' Only the exact value 200809170900 clears NotCallByObsazaAP. A non-numeric InAtt makes CLng
    ''' throw, so the constructor fails. Passing NotOpenDB = True skips opening the database
    ''' entirely.
    ''' </summary>
    Public Sub New(ByVal InAtt As String, Optional NotOpenDB As Boolean = False)
        If CLng(InAtt) = 200809170900 Then
            NotCallByObsazaAP = False
        Else
            NotCallByObsazaAP = True
        End If
        If NotOpenDB = True Then

        Else
            NewClientDB()
        End If
    End Sub
#Region "API call"
    Public Declare Function GetSystemDefaultLangID Lib "kernel32" () As Short
#End Region

#Region "private used variable"
    ''' <summary>
    ''' Retries NewClientDB: each time the main handle stays Nothing, the timer is set to fire once
    ''' after one second, and its Elapsed handler runs on a thread-pool thread.
    ''' </summary>
    Private WithEvents DBTimer As New System.Timers.Timer
    Private inDB_IS_OPEN As Boolean = False
    ''' <summary>
    ''' Set only around the integrity check inside NewClientDB and cleared right after it.
    ''' </summary>
    Private WaitForCHeck As Boolean = False
    ''' <summary>
    ''' Shared like the handles it guards, so NewClientDB runs one call at a time across all
    ''' instances.
    ''' </summary>
    Private Shared ReadOnly DBLock As New Object
#End Region

#Region "Public Variable"
    Private strWorkFolder As String = ""
    Private RegInLocalMachine As Boolean = False
    Private logit As Boolean
    Private TopLeaveID As String = ""
    Private mEncryptedFolderName As String = ""
    Private mShareDFolderName As String = ""
    Private mDownloadCenterFolderName As String = ""
    Private mHomeRootName As String = ""
    Private InUseObsazaAES As Boolean = True
    Private iLanguageSetForServer As String = ""
    Private iMaxFileSize As Long = 0
    Private BackupErrorCount As Integer = 0
#End Region

#Region "Backup Variable"
    Private BackupNowList As System.Collections.ArrayList
    Private Const Backup_HasBackupNowName As String = "HasBackupNowItem"
    Dim eMagic_ReGetIdPwdName As String = "ext"
    Dim SetStopNowUpAction As String = "StopNowUpAction"
    Dim SetShowUpdateLogin As String = "ShowUpdateLogin"
    Dim SetSpaceUsed As String = "SpaceUsed"
    Dim SetUploadToPath As String = "UploadToPath"
    Dim LocalDiskAL As System.Collections.ArrayList
    Dim SetPopSetBackupItem As String = "PopSetBackupItem"
    Dim SetPopCancelBackupItem As String = "PopCancelBackupItem"
    Dim SetBackupFolderName As String = "BackupFolderName"
    Private Backup_RootFolderIDName As String = "RootFolderID"
    Private Backup_EnableName As String = "Enable"
    Private Backup_UpaderStatusName As String = "UploaderStatus"
    Private Backup_UploaderEnableName As String = "UploaderEnable"
    Private Backup_PCFolderIDName As String = "PCFolderID"
    Private Backup_UserIDName As String = "UserID"
    Private Backup_UserPWName As String = "UserPW"
#End Region


#End Region

#Region " Database Functions"
    Private Sub DBTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles DBTimer.Elapsed
        NewClientDB()
    End Sub

    ''' <summary>
    ''' Looks only at the main pair; the backup handles may be Nothing while this reports True.
    ''' </summary>
    Public ReadOnly Property DB_IS_OPEN() As Boolean
        Get
            If ClientDBI Is Nothing Or ClientDB Is Nothing Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Opens the main and the backup database into the Shared handles, which all instances use.
    ''' When the main file is newly opened, its integrity is checked and a damaged file is replaced
    ''' from the backup copy, which is then opened as it is. Any other caller waits while that check is running.
    ''' </summary>
    Public Sub NewClientDB(Optional ByVal Restored As Boolean = False)
        SyncLock DBLock
        While WaitForCHeck
            System.Threading.Thread.Sleep(1000)
        End While
        ' DBC ends at 2 only when this call found the main handles empty and OpenDB returned
        ' normally. A first call with the file present goes 0, 1, 2 and triggers the check. A
        ' later call with the handles already set stays at 0 and skips it.
        Dim DBC As Integer = 0
        Try
            If ClientDBI Is Nothing Or ClientDB Is Nothing Then
                ClientDBI = New SqliteS
                ClientDB = ClientDBI
                If System.IO.File.Exists(Backup_DB_Path) Then
                    ClientDB.OpenDB(Backup_DB_Path, False)
                    DBC += 1
                Else
                    ClientDB = Nothing
                    ClientDBI = Nothing
                End If
            End If
        Catch e As Exception
            ClientDB = Nothing
            ClientDBI = Nothing
        Finally
            ' The handle is Nothing when the main file was missing or failed to open. That case schedules a
            ' retry in one second instead of failing.
            If ClientDBI Is Nothing Then
                If DBTimer Is Nothing Then DBTimer = New System.Timers.Timer
                DBTimer.Interval = 1000
                DBTimer.AutoReset = False
                DBTimer.Enabled = True
                DBTimer.Start()
            Else
                If DBC = 1 Then DBC += 1
            End If
        End Try
        Try
            ' Errors opening the backup file are discarded. A missing backup file leaves both
            ' backup handles Nothing, so a later call tries again.
            If ClientDBI_B Is Nothing Or ClientDB_B Is Nothing Then
                ClientDBI_B = New SqliteS
                ClientDB_B = ClientDBI_B
                If System.IO.File.Exists(Backup_DBBack_Path) Then
                    ClientDB_B.OpenDB(Backup_DBBack_Path, False)
                Else
                    ClientDB_B = Nothing
                    ClientDBI_B = Nothing
                End If
            End If
        Catch e As Exception

        Finally

        End Try
        ' Restored is True only on the nested reopen below, which keeps a restored file from being
        ' checked and restored a second time.
        If DBC = 2 And Not Restored Then
            WaitForCHeck = True
            Try
                Call DatabaseErrorHandlePreWork()
            Catch
            End Try
        End If
        ' Reached even when the pre-work threw, because its exceptions are swallowed just above.
        WaitForCHeck = False
        ' After a restore, the pre-work has cleared both handles. Reopening here loads the
        ' restored file without restoring it again, since the backup is the same file.
        If DBC = 2 Then
            If (ClientDBI Is Nothing) And (ClientDBI_B Is Nothing) Then
                ' SyncLock uses Monitor, which lets the same thread enter again, so this nested
                ' call inside the lock does not block.
                NewClientDB(True)
            End If
        End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns True right away when SQLite reports "ok", and False when the backup file is missing. Otherwise it closes the main handle and
    ''' keeps a timestamped copy of the damaged file. It then deletes the main file and copies the
    ''' backup file over it.
    ''' </summary>
    Private Function DatabaseErrorHandlePreWork() As Boolean
        Dim Result As Boolean = True
        ' Appending "" turns a Nothing result into text. A failed query therefore fails the "ok"
        ' test and is handled like a damaged file.
        Dim IntegrityCheckRS As String = Trim(ExecuteScalar("PRAGMA integrity_check(100)") & "").ToLower
        If IntegrityCheckRS = "ok" Then
            Return Result
        End If
        ' Without a backup file nothing is closed or replaced, and the damaged main file stays
        ' open.
        If Not System.IO.File.Exists(Backup_DBBack_Path) Then Return False
        
        Try
            ' Clearing these names later tells NewClientDB that the main file must be reopened.
            ClientDB.CloseDB()
            ClientDB = Nothing
            ClientDBI.CloseDB()
            ClientDBI = Nothing
        Catch e As Exception

        End Try
        Dim newFileName As String = ""
        Dim tc As Integer
        newFileName = GetParentPathFromPath(Backup_DB_Path)
        ' The name is "ClientDB." plus fourteen digits of year, month, day, hour, minute and
        ' second. For a parent of "C:\Data" it gives "C:\Data\ClientDB.<digits>". A parent that
        ' already ends in "\" gets no second separator.
        newFileName &= IIf(newFileName.EndsWith("\"), "", "\") & "ClientDB." & Format(Now, "yyyyMMddHHmmss")
        ' This first copy has no Try, so an exception leaves the function at once and reaches
        ' NewClientDB, which discards it.
        System.IO.File.Copy(Backup_DB_Path, newFileName)
        tc = 0
        ' The loop gives up once tc passes 300, after about 30 seconds of 100 ms waits. It returns
        ' False before anything has been deleted.
        While System.IO.File.Exists(newFileName) = False
            tc += 1
            Try
                System.IO.File.Copy(Backup_DB_Path, newFileName)
            Catch e As Exception
            End Try
            System.Threading.Thread.Sleep(100)
            If tc > 300 Then Result = False : Exit Function
        End While
        Try
            ' Deleted once here and again after the backup handles close. Failures are ignored
            ' because the final copy overwrites the target anyway.
            System.IO.File.Delete(Backup_DB_Path)
        Catch e As Exception

        End Try
        Try
            ' Clearing the backup pair as well leaves both pairs Nothing, which is the condition
            ' NewClientDB checks before reopening.
            ClientDB_B.CloseDB()
            ClientDBI_B.CloseDB()
            ClientDB_B = Nothing
            ClientDBI_B = Nothing
        Catch e As Exception

        End Try
        Try
            System.IO.File.Delete(Backup_DB_Path)
        Catch e As Exception

        End Try
        Try
            ' Apart from the copy timeout, a failure of this overwrite is the only thing that
            ' makes the result False.
            System.IO.File.Copy(Backup_DBBack_Path, Backup_DB_Path, True)
        Catch e As Exception
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Rebuilds seven tables on CDB and reopens the backup connection. It then copies
    ''' PropertyTable, RuleTable and ExcludeRuleTable rows from the backup into CDB; the other four
    ''' rebuilt tables are not refilled. Each copy step runs only while no earlier step has failed,
    ''' and any rebuild failure or insert returning -1 makes the result False.
    ''' </summary>
    Private Function DatabaseErrorHandle(ByVal CDB As ISqlite) As Boolean
        Dim Result As Boolean = True
        If Not ReBuildPropertyTable(CDB, True) Then Result = False
        If Not ReBuildRuleTable(CDB, True) Then Result = False
        If Not ReBuildExcludeRuleTable(CDB, True) Then Result = False
        If Not ReBuildMonitorListTable(CDB, True) Then Result = False
        If Not ReBuildMonitorFileChecksumTable(CDB, True) Then Result = False
        If Not ReBuildWorkinglistTable(CDB, True) Then Result = False
        If Not ReBuildTempFileEventTable(CDB, True) Then Result = False
        Try
            ' The backup connection is closed and opened again before its tables are read.
            ClientDB_B.CloseDB()
            ClientDB_B = Nothing
            ClientDBI_B.CloseDB()
            ClientDBI_B = Nothing
        Catch e As Exception

        End Try
        Try
            If ClientDBI_B Is Nothing Or ClientDB_B Is Nothing Then
                ClientDBI_B = New SqliteS
                ClientDB_B = ClientDBI_B
                If System.IO.File.Exists(Backup_DBBack_Path) Then
                    ClientDB_B.OpenDB(Backup_DBBack_Path, False)
                Else
                    ClientDB_B = Nothing
                    ClientDBI_B = Nothing
                End If
            End If
        Catch e As Exception

        Finally

        End Try
        If Result Then
            Dim PropertyTableDT As DataTable = ClientDB_B.ExecuteQuery("Select * From PropertyTable")
            Dim i As Integer
            If Not PropertyTableDT Is Nothing Then
                If PropertyTableDT.Rows.Count > 0 Then
                    For i = 0 To PropertyTableDT.Rows.Count - 1
                        ' Name and Value are trimmed and have their quotes doubled before
                        ' insertion.
                        If CDB.ExecuteNonQuery("Insert Into PropertyTable(Name,Value) Values('" & Trim(PropertyTableDT.Rows(i).Item("Name") & "").Replace("'", "''") & "','" & Trim(PropertyTableDT.Rows(i).Item("Value") & "").Replace("'", "''") & "')") = -1 Then Result = False
                    Next
                End If
            End If
        End If
        If Result Then
            Dim RuleTableDT As DataTable = ClientDB_B.ExecuteQuery("Select * From RuleTable")
            Dim i As Integer
            If Not RuleTableDT Is Nothing Then
                If RuleTableDT.Rows.Count > 0 Then
                    For i = 0 To RuleTableDT.Rows.Count - 1
                        ' Only FullPath is copied; the Id in CDB comes from the insert itself.
                        If CDB.ExecuteNonQuery("Insert Into RuleTable(FullPath) Values('" & Trim(RuleTableDT.Rows(i).Item("FullPath") & "").Replace("'", "''") & "')") = -1 Then Result = False
                    Next
                End If
            End If
        End If
        If Result Then
            Dim ExcludeRuleTableDT As DataTable = ClientDB_B.ExecuteQuery("Select * From ExcludeRuleTable")
            Dim i As Integer
            If Not ExcludeRuleTableDT Is Nothing Then
                If ExcludeRuleTableDT.Rows.Count > 0 Then
                    For i = 0 To ExcludeRuleTableDT.Rows.Count - 1
                        ' EntryType and BelongToRuleId go into the SQL text unquoted, as numbers;
                        ' FullPath is quoted.
                        If CDB.ExecuteNonQuery("Insert Into ExcludeRuleTable(EntryType,FullPath,BelongToRuleId) Values(" & Trim(ExcludeRuleTableDT.Rows(i).Item("EntryType") & "") & ",'" & Trim(ExcludeRuleTableDT.Rows(i).Item("FullPath") & "").Replace("'", "''") & "'," & Trim(ExcludeRuleTableDT.Rows(i).Item("BelongToRuleId") & "") & ")") = -1 Then Result = False

                    Next
                End If
            End If
        End If
        Return Result
    End Function

#End Region

#Region "Start Backup System"
    Public Sub Backup_CloseAndReOpenDB()
        ' Calls OpenDB again on the existing main handle, passing True where NewClientDB passes
        ' False. Nothing happens when the handle is Nothing.
        If Not ClientDB Is Nothing Then ClientDB.OpenDB(Backup_DB_Path, True)
    End Sub

    Public Sub Backup_ClearBackupRegistry()

    End Sub

    ''' <summary>
    ''' Each delete has its own Try, so one failing table does not stop the others. RuleTable and
    ''' ExcludeRuleTable are left as they are.
    ''' </summary>
    Public Sub Backup_ClearBackupDB()
        Try : ExecuteNonQuery("Delete From MonitorFileChecksumTable") : Catch ex As Exception : End Try
        Try : ExecuteNonQuery("Delete From MonitorListTable") : Catch ex As Exception : End Try
        Try : ExecuteNonQuery("Delete From TempFileEventTable") : Catch ex As Exception : End Try
        Try : ExecuteNonQuery("Delete From WorkingListTable") : Catch ex As Exception : End Try
    End Sub

    ''' <summary>
    ''' The path is normalised before the lookup: "C:\Data\" becomes "C:\Data" and then "C\Data",
    ''' and any single quote is doubled.
    ''' </summary>
    Public Function Backup_GetFTypeFromLocalDB(ByVal Path As String) As Integer
        Dim s As String = Path
        If s.EndsWith("\") Then s = s.Substring(0, s.Length - 1)
        s = s.Replace(":", "")
        s = s.Replace("'", "''")
        Dim LocalFileID As Long = 0

        LocalFileID = Backup_GetLocalIdByPath(s).ID

        If CStr(LocalFileID) = "" Then Return -1

        Dim EntryType As String
        EntryType = Trim(ExecuteScalar("Select EntryType From MonitorListTable Where Id=" & LocalFileID) & "")
        ' Returns the stored EntryType, or -1 when the query gives no numeric value.
        If IsNumeric(EntryType) Then Return CInt(EntryType)
        Return -1
    End Function

    Public Function Backup_GetBackupFileInfo() As String
        ' Joins two per-user values under BACKUP_STAT with a colon, for example "12:4096".
        Backup_GetBackupFileInfo = GetCurrentUserValue(BACKUP_STAT, "TotalFiles", "") & ":" & GetCurrentUserValue(BACKUP_STAT, "TotalSize", "")
    End Function

    Public Function Backup_GetNotBackupFileInfo() As String
        ' With TotalFiles 10, ProcessedFiles 4, TotalSize 1000 and ProcessedSize 400, the result
        ' is "6:600".
        Dim noF As Long = Long.Parse(GetCurrentUserValue(BACKUP_STAT, "TotalFiles", "")) - Long.Parse(GetCurrentUserValue(BACKUP_STAT, "ProcessedFiles", ""))
        Dim noS As Long = Long.Parse(GetCurrentUserValue(BACKUP_STAT, "TotalSize", "")) - Long.Parse(GetCurrentUserValue(BACKUP_STAT, "ProcessedSize", ""))
        Backup_GetNotBackupFileInfo = noF & ":" & noS
    End Function

    ''' <summary>
    ''' Keyed by the id column, so entries come back in id order. An exception returns whatever was
    ''' added before it.
    ''' </summary>
    Public Function Backup_GetRuleListFromRuletable() As SortedList
        Backup_GetRuleListFromRuletable = New SortedList
        Dim BackupRuleTable As DataTable = Nothing
        Dim RuleRow As DataRow
        Try
            BackupRuleTable = ExecuteQuery("Select id,FullPath From RuleTable")
            If Not BackupRuleTable Is Nothing Then
                If BackupRuleTable.Rows.Count > 0 Then
                    For Each RuleRow In BackupRuleTable.Rows
                        Backup_GetRuleListFromRuletable.Add(RuleRow.Item(0), Trim(RuleRow.Item(1) & ""))
                    Next
                End If
                RuleRow = Nothing
            End If
            BackupRuleTable.Dispose()
            BackupRuleTable = Nothing
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' A BelongToRuleId of -1 selects exclude paths for all rules. Paths are lower-cased and
    ''' appended to ra, which is created if Nothing.
    ''' </summary>
    Public Sub Backup_GetExcludeRuleFromByRuleId(ByVal BelongToRuleId As Integer, ByRef ra As ArrayList)
        Dim BackupRuleTable As DataTable = Nothing
        If BelongToRuleId = -1 Then
            BackupRuleTable = ExecuteQuery("Select FullPath From ExcludeRuleTable")
        Else
            BackupRuleTable = ExecuteQuery("Select FullPath From ExcludeRuleTable Where BelongToRuleId = " & BelongToRuleId)
        End If
        If ra Is Nothing Then ra = New ArrayList
        Dim RuleRow As DataRow
        If Not BackupRuleTable Is Nothing Then
            If BackupRuleTable.Rows.Count > 0 Then
                For Each RuleRow In BackupRuleTable.Rows
                    ra.Add(Trim(RuleRow.Item(0) & "").ToLower)
                Next
            End If
            RuleRow = Nothing
        End If
        ' The "xyz:\" entry is added only when ra is still empty. Callers therefore always receive
        ' at least one item.
        If ra.Count = 0 Then ra.Add("xyz:\")
    End Sub

    ''' <summary>
    ''' Runs in three steps. First, table rows whose path is missing from RuleList
    ''' (case-insensitive) are deleted with their exclude rows. Next, list paths missing from the
    ''' table are inserted. Finally, RuleList is refilled as Id to upper-case path. Example: table
    ''' {1:"C:\a", 2:"D:\b"} and list {"c:\A", "E:\c"} delete row 2, insert "E:\c", and leave
    ''' {1:"C:\A", n:"E:\C"}, where n is the new id.
    ''' </summary>
    Public Function Backup_SetRule(ByRef RuleList As SortedList) As Boolean
        Dim Result As Boolean = True
        Dim psr As String = ""
        Dim BackupRuleTable As DataTable = Nothing
        Dim RuleStringExits As Boolean
        Dim i As Integer
        Dim RuleRow As DataRow

        'Delete not needed Rule
        Try
            BackupRuleTable = ExecuteQuery("Select FullPath,Id From RuleTable")
        Catch e As Exception

        End Try
        Try
            If Not BackupRuleTable Is Nothing Then
                If BackupRuleTable.Rows.Count > 0 Then
                    For Each RuleRow In BackupRuleTable.Rows
                        RuleStringExits = False
                        For i = 0 To RuleList.Count - 1
                            psr = RuleList.GetByIndex(i)
                            If psr.ToLower = CStr(RuleRow.Item(0) & "").ToLower Then RuleStringExits = True
                        Next
                        If Not RuleStringExits Then
                            ExecuteNonQuery("Delete from ExcludeRuleTable Where BelongToRuleId = " & RuleRow.Item(1))
                            ExecuteNonQuery("Delete from RuleTable Where Id = " & RuleRow.Item(1))
                        End If
                    Next
                End If
                RuleRow = Nothing
            End If
        Catch e As Exception

        End Try
        'insert needed Rule
        For i = 0 To RuleList.Count - 1
            ' The comparison uses the table snapshot taken before the deletions. Rows deleted
            ' there were not in the list, so they cannot match here.
            RuleStringExits = False
            Try
                If Not BackupRuleTable Is Nothing Then
                    If BackupRuleTable.Rows.Count > 0 Then
                        For Each RuleRow In BackupRuleTable.Rows
                            psr = RuleList.GetByIndex(i)
                            If CStr(RuleRow.Item(0) & "").ToLower = psr.ToLower Then RuleStringExits = True
                        Next
                    End If
                    RuleRow = Nothing
                End If
            Catch e As Exception

            End Try
            If Not RuleStringExits Then
                psr = RuleList.GetByIndex(i)
                ' Only the inserted text goes through Backup_FixPath; the comparisons above use
                ' the list value as given.
                Backup_FixPath(psr)
                Try
                    If ExecuteNonQuery("Insert Into RuleTable(FullPath) Values('" & psr.Replace("'", "''") & "')") = -1 Then Result = False
                Catch e As Exception
                    Result = False
                End Try

            End If
        Next
        If Not BackupRuleTable Is Nothing Then BackupRuleTable.Dispose()
        BackupRuleTable = Nothing
        'Load New Rulelist
        Try
            BackupRuleTable = ExecuteQuery("Select FullPath,Id From RuleTable")
        Catch e As Exception

        End Try
        ' The caller's list is replaced in place, so after this call its keys are RuleTable ids.
        If Not RuleList Is Nothing Then RuleList.Clear()
        Try
            If Not BackupRuleTable Is Nothing Then
                If BackupRuleTable.Rows.Count > 0 Then
                    For Each RuleRow In BackupRuleTable.Rows
                        RuleList.Add(RuleRow.Item(1), Trim(RuleRow.Item(0) & "").ToUpper)
                    Next
                End If
                RuleRow = Nothing
            End If
        Catch e As Exception

        End Try
        If Not BackupRuleTable Is Nothing Then
            BackupRuleTable.Dispose()
            BackupRuleTable = Nothing
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Exclude rows are deleted before the rule rows, because their subquery finds the rule ids
    ''' through RuleTable. Two matches are tried: exact lower-case equality, and LIKE.
    ''' </summary>
    Public Function Backup_DelRule(ByRef RuleString As String) As Boolean
        Backup_FixPath(RuleString)
        Backup_DelEngineRule(RuleString)
        ExecuteNonQuery("Delete from ExcludeRuleTable Where BelongToRuleId In (Select Id From RuleTable Where LOWER(FullPath) = '" & RuleString.ToLower.Replace("'", "''") & "')")
        ' SQLite LIKE ignores ASCII case. % and _ in the path are escaped, so they match only
        ' themselves.
        ExecuteNonQuery("Delete from ExcludeRuleTable Where BelongToRuleId In (Select Id From RuleTable Where FullPath Like '" & LikeEscape(RuleString) & "' ESCAPE '|')")
        ExecuteNonQuery("Delete from RuleTable Where LOWER(FullPath) = '" & RuleString.ToLower.Replace("'", "''") & "'")
        ExecuteNonQuery("Delete from RuleTable Where FullPath Like '" & LikeEscape(RuleString) & "' ESCAPE '|'")
    End Function

    ''' <summary>
    ''' Removes exclude entries whose path equals RuleString after Backup_FixPath, tested by
    ''' lower-case equality and by escaped LIKE.
    ''' </summary>
    Public Function Backup_ExcludeRule(ByRef RuleString As String) As Boolean
        Backup_FixPath(RuleString)
        ExecuteNonQuery("Delete from ExcludeRuleTable Where LOWER(FullPath) = '" & RuleString.ToLower.Replace("'", "''") & "'")
        ExecuteNonQuery("Delete from ExcludeRuleTable Where FullPath Like '" & LikeEscape(RuleString) & "' ESCAPE '|'")
    End Function

    ''' <summary>
    ''' "|" is doubled first, so the escapes added after it are not doubled again. For example,
    ''' "C:\my_dir\50%" becomes "C:\my|_dir\50|%". The quote doubling is for the SQL text literal,
    ''' not for LIKE.
    ''' </summary>
    Private Function LikeEscape(ByVal s As String) As String
        Return s.Replace("|", "||").Replace("%", "|%").Replace("_", "|_").Replace("'", "''")
    End Function

#End Region

End Class
