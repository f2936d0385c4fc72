' Keeps the client's local SQLite bookkeeping for backup: per-chunk checksums of monitored files,
' the list of monitored entries, the queue of pending file events, and routines that recreate each
' of these tables. EventToMonitorList turns a watcher event name into an event number and
' resolves, or first creates, the entry's local ids, handing back eType, LID and PLID through
' ByRef arguments; EventToWorkingList takes the same kind of values, builds a WorkingListTable row
' from them and then removes the processed TempFileEventTable row. The query methods use the
' shared ExecuteScalar and ExecuteNonQuery helpers, while the rebuild routines take an ISqlite
' connection and fall back to ClientDB.
Option Strict Off
Option Explicit On
Imports SqliteShared
Imports System.Text
Imports System.Security.Cryptography
Imports log4net
Imports System.Net.Sockets
Imports System.IO
Imports System.Windows.Forms
Imports log4net.Repository
Imports System.Runtime.InteropServices
Imports System.Threading
Partial Public Class PublicFunction

#Region "Variable -- Public Variables"

#End Region
#Region "Variable -- Public Functions"


    ''' <summary>
    ''' Returns the stored checksum for one chunk (TrunkIndex) of a file, trimmed, or "" when fileID
    ''' is not numeric, nothing is found or the query throws; an error is logged rather than raised.
    ''' The &amp; "" turns a Nothing result into an empty string before Trim.
    ''' </summary>
    Public Function Backup_GetTrunkCheckSum(ByVal fileID As String, ByVal TrunkNum As Integer) As String

        Try
            ' fileID is spliced straight into the SQL text, so it must be numeric; TrunkNum is an
            ' Integer and needs no check.
            If IsNumeric(fileID) Then
                Backup_GetTrunkCheckSum = Trim((ExecuteScalar("Select Checksum From MonitorFileChecksumTable Where FileId = " & fileID & " And TrunkIndex = " & TrunkNum) & ""))
            Else
                Backup_GetTrunkCheckSum = ""
            End If
        Catch ex As Exception
            LogEvent("PublicFunction", "Backup_GetTrunkCheckSum Error:" & ex.Message, LogLevel.isError)
            Backup_GetTrunkCheckSum = ""
        End Try

    End Function

    ''' <summary>
    ''' Writes a chunk checksum as insert-or-update keyed on FileId and TrunkIndex, returning True
    ''' only when exactly one row was affected. Example: fileID "12", TrunkNum 3, checksum "4567"
    ''' with no row yet inserts (12, 4567, 3); a later call with "890" updates that row's Checksum
    ''' to 890.
    ''' </summary>
    Public Function Backup_SetTrunkCheckSum(ByVal fileID As String, ByVal TrunkNum As Integer, ByVal TrunkCheckSum As String) As Boolean
        Dim result As Boolean = False
        Try
            ' Both strings go unquoted into the SQL, so both must be numeric; otherwise False is
            ' returned without touching the table.
            If Not IsNumeric(fileID) Or Not IsNumeric(TrunkCheckSum) Then
                Return result
            End If
            ' An empty result (no row, or a blank stored value) chooses the insert; any non-empty
            ' value chooses the update.
            If CStr(ExecuteScalar("Select Checksum From MonitorFileChecksumTable Where FileId = " & fileID & " And TrunkIndex = " & TrunkNum) & "").Trim = "" Then
                If ExecuteNonQuery("Insert Into MonitorFileChecksumTable(FileId,Checksum,TrunkIndex) Values(" & fileID & "," & TrunkCheckSum & "," & TrunkNum & ")") = 1 Then
                    result = True
                Else
                    result = False
                End If
            Else
                ' If several rows share this FileId and TrunkIndex, the update changes all of
                ' them, the count is not 1 and the method reports False.
                If ExecuteNonQuery("Update MonitorFileChecksumTable Set Checksum = " & TrunkCheckSum & " Where FileId=" & fileID & " And TrunkIndex = " & TrunkNum) = 1 Then
                    result = True
                Else
                    result = False
                End If
            End If
        Catch ex As Exception
            ' After an error result stays False.
            LogEvent("PublicFunction", "Backup_SetTrunkCheckSum Error:" & ex.Message, LogLevel.isError)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds and runs one insert into WorkingListTable from an event's paths and local ids, then
    ''' deletes the matching TempFileEventTable row. Returns False with nothing written when the
    ''' entry type can't be found or any id lookup yields -1000; once the row is composed it returns
    ''' True whether or not the insert affects a row. rid is filled with the server ids of LID
    ''' before the move-only checks, so it may already be set when those return False.
    ''' </summary>
    Public Function EventToWorkingList(ByVal DoNowEventCount As Boolean, ByVal Id As String, ByVal eType As Integer, ByVal FPath As String, ByVal FOPath As String, ByVal LID As String, ByVal PLID As String, ByRef rid As ReturnId) As Boolean
        Dim result As Boolean

        result = True

        Dim NewSQL As New StringBuilder("Insert Into WorkingListTable(EventType,EntrytType,LocalEntryId,LocalEntryParent,EntryId,EntryParent,SrcPath,DestPath,LocalDestFolderId,Status) Values(")
        NewSQL.Append(CStr(eType))
        NewSQL.Append(",")

        ' EntrytType is 1 for a folder and 0 for a file, judged from what is on disk now.
        If System.IO.Directory.Exists(FPath) Then
            NewSQL.Append("1,")
        Else
            If IO.File.Exists(FPath) Then
                NewSQL.Append("0,")
            Else
                ' A path that no longer exists is accepted only for event type 4, where the type
                ' is read from the local database instead; -1 from that lookup means the entry is
                ' unknown and the method returns False.
                If eType = 4 Then
                    Dim Ftype As Integer
                    Ftype = Backup_GetFTypeFromLocalDB(FPath)
                    If Ftype = -1 Then
                        NewSQL = Nothing
                        Return False
                    Else
                        NewSQL.Append(Ftype)
                        NewSQL.Append(",")
                    End If
                Else
                    NewSQL = Nothing
                    Return False
                End If
            End If
        End If

        ' -1000 is treated as a missing id throughout this method. Option Strict Off lets the
        ' String ids be compared with a number here.
        If LID = -1000 Or PLID = -1000 Then
            NewSQL = Nothing
            Return False
        End If

        NewSQL.Append(LID)
        NewSQL.Append(",")
        NewSQL.Append(PLID)
        NewSQL.Append(",")

        ' The server-side ids of the entry and its parent fill EntryId and EntryParent.
        rid = Backup_GetFitemServerIDByLocalId(LID)

        NewSQL.Append(CStr(rid.ID))
        NewSQL.Append(",")
        NewSQL.Append(CStr(rid.PID))
        NewSQL.Append(",")
        NewSQL.Append("'")
        ' For event type 3 the paths swap roles: FOPath becomes SrcPath and FPath DestPath; every
        ' other type stores FPath as source and FOPath as destination. Single quotes are doubled
        ' so the paths stay inside the SQL string literals.
        If eType = 3 Then
            NewSQL.Append(FOPath.Replace("'", "''"))
        Else
            NewSQL.Append(FPath.Replace("'", "''"))
        End If
        NewSQL.Append("'")
        NewSQL.Append(",")
        NewSQL.Append("'")
        If eType = 3 Then
            NewSQL.Append(FPath.Replace("'", "''"))
        Else
            NewSQL.Append(FOPath.Replace("'", "''"))
        End If
        NewSQL.Append("'")
        NewSQL.Append(",")

        ' For type 3, LocalDestFolderId is found by resolving FOPath to its local id and that
        ' local id to its server id; -1000 in ID or PID at either step abandons the event. Other
        ' types store 0.
        If eType = 3 Then
            Dim rid2 As ReturnId
            rid2 = Backup_GetLocalIdByPath(FOPath)
            If rid2.ID = -1000 Or rid2.PID = -1000 Then
                NewSQL = Nothing
                Return False
            Else
                rid2 = Backup_GetFitemServerIDByLocalId(rid2.ID)
                If rid2.ID = -1000 Or rid2.PID = -1000 Then
                    NewSQL = Nothing
                    Return False
                Else
                    NewSQL.Append(rid2.ID)
                End If
            End If
        Else
            NewSQL.Append("0")
        End If

        NewSQL.Append(",")

        ' Status starts at 1 when DoNowEventCount is True and 6 otherwise.
        If DoNowEventCount = True Then
            NewSQL.Append("1")
        Else
            NewSQL.Append("6")
        End If
        NewSQL.Append(")")

        ' The temp event is deleted only after its working-list row was written, so a failed
        ' insert leaves it in TempFileEventTable; a non-numeric Id skips the delete.
        If ExecuteNonQuery(NewSQL.ToString) = 1 Then
            If IsNumeric(Id) Then
                ExecuteNonQuery("Delete From TempFileEventTable Where Id=" & Id)
            End If
        End If


        NewSQL = Nothing

        Return result
    End Function
    ''' <summary>
    ''' Maps a watcher event name to an event number and resolves the entry's local ids, adding a
    ''' MonitorListTable row for an entry that is not yet listed. Results come back only through the
    ''' ByRef arguments; the Boolean return value is never assigned, so it is always False.
    ''' </summary>
    Public Function EventToMonitorList(ByVal FWTYPE As String, ByVal FPath As String, ByVal FOPath As String, ByVal FNAME As String, ByRef eType As Integer, ByRef LID As String, ByRef PLID As String, ByRef raD As ReturnId) As Boolean
        Dim raS As ReturnId
        Dim Path2 As String = Trim(FPath)
        ' Changed maps to 1, Created 0, Deleted 4, Renamed 2, Move 3. An unmatched name leaves
        ' eType as the caller passed it, and the branch below is then chosen by that value.
        Select Case Trim(FWTYPE)
            Case Backup_W_Changed
                eType = 1
            Case Backup_W_Created
                eType = 0
            Case Backup_W_Deleted
                eType = 4
            Case Backup_W_Renamed
                eType = 2
            Case Backup_W_Move
                eType = 3
        End Select

        ' LID and PLID start as the local ids of the trimmed FPath, and raD always gets the same
        ' lookup.
        raS = Backup_GetLocalIdByPath(Path2)

        LID = raS.ID
        PLID = raS.PID

        raD = Backup_GetLocalIdByPath(Path2)

        ' A rename looks up the same trimmed FPath again, so LID and PLID keep the values just
        ' read.
        If eType = 2 Then
            raS = Backup_GetLocalIdByPath(Trim(FPath))
            LID = raS.ID
            PLID = raS.PID
        Else
            ' A delete returns the ids of FPath as they are, with no insert.
            If eType = 4 Then
                Exit Function
            Else
                ' For a move, LID and PLID are taken from FOPath instead.
                If eType = 3 Then
                    raS = Backup_GetLocalIdByPath(Trim(FOPath))
                    LID = raS.ID
                    PLID = raS.PID
                Else
                    Dim tempstr As String
                    ' Quotes in the display name are doubled before it is placed in the SQL
                    ' literals below.
                    tempstr = Trim(FNAME & "").Replace("'", "''")
                    Dim Boolen As Boolean = False
                    ' With SQLOnlyUseLower set, only a case-insensitive exact match on DisplayName
                    ' under parent PLID counts as already listed; otherwise a LIKE match counts
                    ' too, where % and _ in the name act as wildcards. Boolen ends True only when
                    ' nothing matched.
                    If SQLOnlyUseLower Then
                        If Trim(ExecuteScalar("Select Id From MonitorListTable Where LOWER(DisplayName) = '" & tempstr.ToLower & "' And LocalEntryParent=" & PLID) & "") = "" Then
                            Boolen = True
                        Else
                            Boolen = False
                        End If
                    Else
                        If Not Trim(ExecuteScalar("Select Id From MonitorListTable Where LOWER(DisplayName) = '" & tempstr.ToLower & "' And LocalEntryParent=" & PLID) & "") = "" Or Not Trim(ExecuteScalar("Select Id From MonitorListTable Where DisplayName Like '" & tempstr & "' And LocalEntryParent=" & PLID) & "") = "" Then
                            Boolen = False
                        Else
                            Boolen = True
                        End If
                    End If
                    If Boolen Then

                        Dim newinsertsql As New StringBuilder("Insert Into MonitorListTable(EntryType,FileSize,LocalEntryParent,EntryId,EntryParent,DisplayName,IsBackuped,LastModified) Values(")
                        Dim LaDatetime As Date
                        ' Folder: EntryType 1, FileSize 0 and the folder's write time; file:
                        ' EntryType 0 and its byte length; missing path: EntryType 0, FileSize
                        ' -1000 and the current time.
                        If System.IO.Directory.Exists(Path2) Then
                            newinsertsql.Append("1")
                            newinsertsql.Append(",")
                            Dim di As New IO.DirectoryInfo(Path2)
                            LaDatetime = di.LastWriteTime
                            newinsertsql.Append("0")
                        Else
                            If IO.File.Exists(Path2) Then
                                newinsertsql.Append("0")
                                newinsertsql.Append(",")
                                Dim fi As New IO.FileInfo(Path2)
                                LaDatetime = fi.LastWriteTime
                                newinsertsql.Append(fi.Length)
                                fi = Nothing
                            Else
                                newinsertsql.Append("0")
                                newinsertsql.Append(",")
                                LaDatetime = Now()
                                newinsertsql.Append("-1000")
                            End If
                        End If


                        ' EntryId and EntryParent are written as -1000 because the new entry has
                        ' no server ids yet, and IsBackuped starts at 0.
                        newinsertsql.Append(",")
                        newinsertsql.Append(PLID)
                        newinsertsql.Append(",")
                        newinsertsql.Append("-1000")
                        newinsertsql.Append(",")
                        newinsertsql.Append("-1000")
                        newinsertsql.Append(",")
                        newinsertsql.Append("'")
                        newinsertsql.Append(tempstr)
                        newinsertsql.Append("'")
                        newinsertsql.Append(",")
                        newinsertsql.Append("0")
                        newinsertsql.Append(",")
                        newinsertsql.Append("'")
                        ' The date is appended through its default string conversion, so
                        ' LastModified holds text in the current culture's format.
                        newinsertsql.Append(LaDatetime)
                        newinsertsql.Append("'")


                        newinsertsql.Append(")")

                        ' A locked database is tried again for up to 5 seconds; an insert that keeps
                        ' failing leaves LID as it was.
                        Dim tries As Integer = 0
                        While ExecuteNonQuery(newinsertsql.ToString) <> 1
                            tries += 1
                            If tries = 50 Then Exit Function
                            Thread.Sleep(100)
                        End While

                        newinsertsql = Nothing
                        Try
                            ' The new Id is read back by name and parent, first by
                            ' case-insensitive equality and then by LIKE; an exception here or in
                            ' the refresh is swallowed, leaving LID as it stands at that moment.
                            LID = Trim(ExecuteScalar("Select Id From MonitorListTable Where LOWER(DisplayName) = '" & tempstr.ToLower & "' And LocalEntryParent=" & PLID) & "")
                            If LID = "" Then
                                LID = Trim(ExecuteScalar("Select Id From MonitorListTable Where DisplayName Like '" & tempstr & "' And LocalEntryParent=" & PLID) & "")
                            End If
                            Backup_ReflashExplorer(Path2, True)
                        Catch ex As Exception

                        End Try

                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Recreates WorkingListTable empty; unless IsAllNewDB, the old table and every queued row are
    ''' dropped first. SQLiteCN is ByRef, so a caller's Nothing variable comes back holding
    ''' ClientDB. The function name serves as an error flag: any statement returning -1 sets it and
    ''' the last line inverts it, so True means no step returned -1.
    ''' </summary>
    Public Function ReBuildWorkinglistTable(Optional ByRef SQLiteCN As SqliteShared.ISqlite = Nothing, Optional ByVal IsAllNewDB As Boolean = False) As Boolean
        If SQLiteCN Is Nothing Then
            SQLiteCN = ClientDB
        End If
        ReBuildWorkinglistTable = False
        If Not IsAllNewDB Then
            If SQLiteCN.ExecuteNonQuery("DROP TABLE 'WorkingListTable'", False) = -1 Then ReBuildWorkinglistTable = True
        End If
        If SQLiteCN.ExecuteNonQuery("CREATE TABLE WorkingListTable ( Id INTEGER PRIMARY KEY AUTOINCREMENT, EventType INTEGER, EntrytType INTEGER, LocalEntryId INTEGER, LocalEntryParent INTEGER, EntryId INTEGER(8), EntryParent INTEGER(8), SrcPath VARCHAR(4000), DestPath VARCHAR(4000), LocalDestFolderId INTEGER, Status INTEGER )", False) = -1 Then ReBuildWorkinglistTable = True
        If SQLiteCN.ExecuteNonQuery("CREATE INDEX 'Worklist_Status' ON 'WorkingListTable'('Status' ASC)", False) = -1 Then ReBuildWorkinglistTable = True
        ReBuildWorkinglistTable = Not ReBuildWorkinglistTable
    End Function
    ''' <summary>
    ''' Same drop-and-create sequence for TempFileEventTable, so pending events are discarded.
    ''' </summary>
    Public Function ReBuildTempFileEventTable(Optional ByRef SQLiteCN As SqliteShared.ISqlite = Nothing, Optional ByVal IsAllNewDB As Boolean = False) As Boolean
        If SQLiteCN Is Nothing Then
            SQLiteCN = ClientDB
        End If
        ReBuildTempFileEventTable = False
        If Not IsAllNewDB Then
            If SQLiteCN.ExecuteNonQuery("DROP TABLE 'TempFileEventTable'", False) = -1 Then ReBuildTempFileEventTable = True
        End If
        If SQLiteCN.ExecuteNonQuery("CREATE TABLE TempFileEventTable ( Id INTEGER PRIMARY KEY AUTOINCREMENT, TimeTick INTEGER(8), FWType TEXT, FPath TEXT, FName TEXT, FOPath TEXT, FOName TEXT )", False) = -1 Then ReBuildTempFileEventTable = True
        ReBuildTempFileEventTable = Not ReBuildTempFileEventTable
    End Function
    ''' <summary>
    ''' Same drop-and-create sequence; every stored chunk checksum is lost, so
    ''' Backup_GetTrunkCheckSum returns "" for each chunk until it is written again.
    ''' </summary>
    Public Function ReBuildMonitorFileChecksumTable(Optional ByRef SQLiteCN As SqliteShared.ISqlite = Nothing, Optional ByVal IsAllNewDB As Boolean = False) As Boolean
        If SQLiteCN Is Nothing Then
            SQLiteCN = ClientDB
        End If
        ReBuildMonitorFileChecksumTable = False
        If Not IsAllNewDB Then
            If SQLiteCN.ExecuteNonQuery("DROP TABLE 'MonitorFileChecksumTable'", False) = -1 Then ReBuildMonitorFileChecksumTable = True
        End If
        If SQLiteCN.ExecuteNonQuery("CREATE TABLE MonitorFileChecksumTable ( Id INTEGER PRIMARY KEY AUTOINCREMENT, FileId INTEGER(8), Checksum INTEGER, TrunkIndex INTEGER )", False) = -1 Then ReBuildMonitorFileChecksumTable = True
        If SQLiteCN.ExecuteNonQuery("CREATE INDEX 'FileChecksum_FID' ON 'MonitorFileChecksumTable' ('FileId' ASC)", False) = -1 Then ReBuildMonitorFileChecksumTable = True
        ' The composite index on FileId and TrunkIndex matches the WHERE clause used by
        ' Backup_GetTrunkCheckSum and Backup_SetTrunkCheckSum.
        If SQLiteCN.ExecuteNonQuery("CREATE INDEX 'FileChecksum_FID_TrunkIndex' ON 'MonitorFileChecksumTable' ('FileId' ASC, 'TrunkIndex' ASC)", False) = -1 Then ReBuildMonitorFileChecksumTable = True
        ReBuildMonitorFileChecksumTable = Not ReBuildMonitorFileChecksumTable
    End Function
    ''' <summary>
    ''' Rebuilds MonitorListTable while keeping its data: rows are copied to a temp table, the
    ''' original is dropped and recreated, the rows are copied back and the temp table is dropped.
    ''' Rows with a null in any copied column are left out, and Id is not copied, so surviving rows
    ''' get newly assigned Ids. Each step runs even after an earlier one returned -1; the flag only
    ''' records it.
    ''' </summary>
    Public Function ReBuildMonitorListTable(Optional ByRef SQLiteCN As SqliteShared.ISqlite = Nothing, Optional ByVal IsAllNewDB As Boolean = False) As Boolean
        If SQLiteCN Is Nothing Then
            SQLiteCN = ClientDB
        End If
        ReBuildMonitorListTable = False
        If Not IsAllNewDB Then
            If SQLiteCN.ExecuteNonQuery("CREATE TABLE 'MonitorListTableTemp' ('Id' INTEGER PRIMARY KEY ,'EntryType' INTEGER,'FileSize' INTEGER,'LocalEntryParent' INTEGER,'EntryId' INTEGER,'EntryParent' INTEGER,'DisplayName' VARCHAR(400),'IsBackuped' INTEGER,'LastModified' VARCHAR(50))", False) = -1 Then ReBuildMonitorListTable = True
            If SQLiteCN.ExecuteNonQuery("INSERT INTO MonitorListTableTemp(EntryType, FileSize,LocalEntryParent,EntryId,EntryParent,DisplayName,IsBackuped,LastModified) SELECT EntryType, FileSize,LocalEntryParent,EntryId,EntryParent,DisplayName,IsBackuped,LastModified FROM MonitorListTable Where Not (EntryType Is Null Or FileSize Is Null Or LocalEntryParent Is Null Or EntryId Is Null Or EntryParent Is Null Or DisplayName Is Null Or IsBackuped Is Null Or LastModified Is Null)", False) = -1 Then ReBuildMonitorListTable = True
            If SQLiteCN.ExecuteNonQuery("DROP TABLE 'MonitorListTable'", False) = -1 Then ReBuildMonitorListTable = True
        End If
        ' With IsAllNewDB only this create runs, so the table is expected not to exist yet.
        If SQLiteCN.ExecuteNonQuery("CREATE TABLE 'MonitorListTable' ('Id' INTEGER PRIMARY KEY ,'EntryType' INTEGER,'FileSize' INTEGER,'LocalEntryParent' INTEGER,'EntryId' INTEGER,'EntryParent' INTEGER,'DisplayName' VARCHAR(400),'IsBackuped' INTEGER,'LastModified' VARCHAR(50))", False) = -1 Then ReBuildMonitorListTable = True
        If Not IsAllNewDB Then
            If SQLiteCN.ExecuteNonQuery("INSERT INTO MonitorListTable(EntryType, FileSize,LocalEntryParent,EntryId,EntryParent,DisplayName,IsBackuped,LastModified) SELECT EntryType, FileSize,LocalEntryParent,EntryId,EntryParent,DisplayName,IsBackuped,LastModified FROM MonitorListTableTemp Where Not (EntryType Is Null Or FileSize Is Null Or LocalEntryParent Is Null Or EntryId Is Null Or EntryParent Is Null Or DisplayName Is Null Or IsBackuped Is Null Or LastModified Is Null)", False) = -1 Then ReBuildMonitorListTable = True
            If SQLiteCN.ExecuteNonQuery("DROP TABLE 'MonitorListTableTemp'", False) = -1 Then ReBuildMonitorListTable = True
        End If
        ReBuildMonitorListTable = Not ReBuildMonitorListTable
    End Function
    ''' <summary>
    ''' Same copy-out, recreate, copy-back sequence for RuleTable; rows with a null FullPath are
    ''' discarded and Ids are reassigned.
    ''' </summary>
    Public Function ReBuildRuleTable(Optional ByRef SQLiteCN As SqliteShared.ISqlite = Nothing, Optional ByVal IsAllNewDB As Boolean = False) As Boolean
        If SQLiteCN Is Nothing Then
            SQLiteCN = ClientDB
        End If
        ReBuildRuleTable = False
        If Not IsAllNewDB Then
            If SQLiteCN.ExecuteNonQuery("CREATE TABLE RuleTableTemp(Id INTEGER PRIMARY KEY AUTOINCREMENT,FullPath VARCHAR(4000))", False) = -1 Then ReBuildRuleTable = True
            If SQLiteCN.ExecuteNonQuery("INSERT INTO RuleTableTemp(FullPath) SELECT FullPath FROM RuleTable Where Not FullPath Is Null", False) = -1 Then ReBuildRuleTable = True
            If SQLiteCN.ExecuteNonQuery("DROP TABLE 'RuleTable'", False) = -1 Then ReBuildRuleTable = True
        End If
        If SQLiteCN.ExecuteNonQuery("CREATE TABLE RuleTable(Id INTEGER PRIMARY KEY AUTOINCREMENT,FullPath VARCHAR(4000))", False) = -1 Then ReBuildRuleTable = True
        If Not IsAllNewDB Then
            If SQLiteCN.ExecuteNonQuery("INSERT INTO RuleTable(FullPath) SELECT FullPath FROM RuleTableTemp Where Not FullPath Is Null", False) = -1 Then ReBuildRuleTable = True
            If SQLiteCN.ExecuteNonQuery("DROP TABLE 'RuleTableTemp'", False) = -1 Then ReBuildRuleTable = True
        End If
        ReBuildRuleTable = Not ReBuildRuleTable
    End Function
    ''' <summary>
    ''' Same sequence for ExcludeRuleTable, with the local Re_Value as the error flag; a row missing
    ''' EntryType, FullPath or BelongToRuleId is dropped.
    ''' </summary>
    Public Function ReBuildExcludeRuleTable(Optional ByRef SQLiteCN As SqliteShared.ISqlite = Nothing, Optional ByVal IsAllNewDB As Boolean = False) As Boolean
        If SQLiteCN Is Nothing Then
            SQLiteCN = ClientDB
        End If
        Dim Re_Value As Boolean = False
        If Not IsAllNewDB Then
            If SQLiteCN.ExecuteNonQuery("CREATE TABLE 'ExcludeRuleTableTemp' ('Id' INTEGER PRIMARY KEY ,'EntryType' INTEGER,'FullPath' VARCHAR(4000),'BelongToRuleId' INTEGER)", False) = -1 Then Re_Value = True
            If SQLiteCN.ExecuteNonQuery("INSERT INTO ExcludeRuleTableTemp(EntryType,FullPath,BelongToRuleId) SELECT EntryType,FullPath,BelongToRuleId FROM ExcludeRuleTable Where Not (EntryType Is Null Or FullPath Is Null Or BelongToRuleId Is Null)", False) = -1 Then Re_Value = True
            If SQLiteCN.ExecuteNonQuery("DROP TABLE 'ExcludeRuleTable'", False) = -1 Then Re_Value = True
        End If
        If SQLiteCN.ExecuteNonQuery("CREATE TABLE 'ExcludeRuleTable' ('Id' INTEGER PRIMARY KEY ,'EntryType' INTEGER,'FullPath' VARCHAR(4000),'BelongToRuleId' INTEGER)", False) = -1 Then Re_Value = True
        If Not IsAllNewDB Then
            If SQLiteCN.ExecuteNonQuery("INSERT INTO ExcludeRuleTable(EntryType,FullPath,BelongToRuleId) SELECT EntryType,FullPath,BelongToRuleId FROM ExcludeRuleTableTemp Where Not (EntryType Is Null Or FullPath Is Null Or BelongToRuleId Is Null)", False) = -1 Then Re_Value = True
            If SQLiteCN.ExecuteNonQuery("DROP TABLE 'ExcludeRuleTableTemp'", False) = -1 Then Re_Value = True
        End If
        ReBuildExcludeRuleTable = Not Re_Value
    End Function
    ''' <summary>
    ''' Same sequence for PropertyTable; a row with a null Name or Value is dropped and Ids are
    ''' reassigned.
    ''' </summary>
    Public Function ReBuildPropertyTable(Optional ByRef SQLiteCN As SqliteShared.ISqlite = Nothing, Optional ByVal IsAllNewDB As Boolean = False) As Boolean
        If SQLiteCN Is Nothing Then
            SQLiteCN = ClientDB
        End If
        ReBuildPropertyTable = False
        If Not IsAllNewDB Then
            If SQLiteCN.ExecuteNonQuery("CREATE TABLE PropertyTableTemp( Id INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(511), Value VARCHAR(511))", False) = -1 Then ReBuildPropertyTable = True
            If SQLiteCN.ExecuteNonQuery("INSERT INTO PropertyTableTemp(Name,Value) SELECT Name,Value FROM PropertyTable Where Not (Name Is Null Or Value Is Null)", False) = -1 Then ReBuildPropertyTable = True
            If SQLiteCN.ExecuteNonQuery("DROP TABLE 'PropertyTable'", False) = -1 Then ReBuildPropertyTable = True
        End If
        If SQLiteCN.ExecuteNonQuery("CREATE TABLE PropertyTable( Id INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(511), Value VARCHAR(511))", False) = -1 Then ReBuildPropertyTable = True
        If Not IsAllNewDB Then
            If SQLiteCN.ExecuteNonQuery("INSERT INTO PropertyTable(Name,Value) SELECT Name,Value FROM PropertyTableTemp Where Not (Name Is Null Or Value Is Null)", False) = -1 Then ReBuildPropertyTable = True
            If SQLiteCN.ExecuteNonQuery("DROP TABLE 'PropertyTableTemp'", False) = -1 Then ReBuildPropertyTable = True
        End If
        ReBuildPropertyTable = Not ReBuildPropertyTable
    End Function


#End Region


End Class
