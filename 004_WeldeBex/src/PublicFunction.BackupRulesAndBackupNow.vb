' Maintains backup rules, exclusion rules and "backup now" requests in a local database, and maps
' paths to entries of a local monitor tree. Rules are full paths in RuleTable, and exclusions sit
' in ExcludeRuleTable, tied to a rule by BelongToRuleId. MonitorListTable is a tree in which each
' row has a DisplayName and a LocalEntryParent, and 0 marks a drive root. Backup_GetLocalIdByPath
' walks down that tree one path segment at a time, and Backup_GetPathByLocalId walks back up it.
' Most paths pass through Backup_FixPath before they are stored, and SQL text is built by
' concatenation with single quotes doubled.
Imports System.IO

Partial Public Class PublicFunction

    ''' <summary>
    ''' Turns a path into an exclusion when it lies inside an existing rule, and otherwise deletes
    ''' the rule via Backup_DelRule. Either way it then purges pending events, working-list rows and
    ''' the monitor-tree row for that path. The result is only assigned in the delete branch, so the
    ''' exclusion branch returns False.
    ''' </summary>
    Public Function Backup_DelRuleOrAddToExcludeRule(ByRef RuleString As String) As Boolean
        Dim RetRuleId As String

        ' RuleString is ByRef, so the caller also receives the normalized path.
        Backup_FixPath(RuleString)
        'Check is include exist In rule
        RetRuleId = Trim(ExecuteScalar("Select Id From RuleTable Where LOWER(FullPath) = '" & RuleString.ToLower.Replace("'", "''") & "'") & "")
        ' The exact, case-insensitive match found nothing, so a second lookup uses Like, which
        ' matches as a pattern rather than by plain equality.
        If RetRuleId = "" Then
            'Check it can be modify to a rule
            RetRuleId = Trim(ExecuteScalar("Select Id From RuleTable Where FullPath Like '" & RuleString.Replace("'", "''") & "'") & "")
        End If
        ' This branch runs only when the path is not itself a rule but lies inside one. When no
        ' rule matched and the path is also outside every rule, the Else branch still calls
        ' Backup_DelRule.
        If RetRuleId = "" And Backup_IsInRule(RuleString, False) Then
            'Else find the parent rule of this rule
            RetRuleId = Trim(ExecuteScalar("Select Id,'" & RuleString.Replace("'", "''") & "' as A1 From RuleTable Where A1 Like FullPath || '\%' Or A1=FullPath limit 1") & "")

            ' EntryType is 1 for a folder and 0 for a file. When the path exists as neither on
            ' disk, no exclusion row is written.
            If System.IO.Directory.Exists(RuleString) Then
                'Exclude the folder
                ExecuteNonQuery("Insert Into ExcludeRuleTable(EntryType,FullPath,BelongToRuleId) Values(1,'" & RuleString.Replace("'", "''") & "'," & RetRuleId & ")")
            ElseIf System.IO.File.Exists(RuleString) Then
                'Exclude the file
                ExecuteNonQuery("Insert Into ExcludeRuleTable(EntryType,FullPath,BelongToRuleId) Values(0,'" & RuleString.Replace("'", "''") & "'," & RetRuleId & ")")
            End If

        Else
            Backup_DelRuleOrAddToExcludeRule = Backup_DelRule(RuleString)
        End If

        '删除待处理事件和待处理队列
        Try
            ' Removes queued events whose new or old path is this path, first by case-insensitive
            ' equality and then by Like. Errors are swallowed so the later cleanup steps still
            ' run.
            ExecuteNonQuery("Delete From TempFileEventTable Where LOWER(FPath) = '" & RuleString.ToLower.Replace("'", "''") & "' Or LOWER(FOPath) = '" & RuleString.ToLower.Replace("'", "''") & "'")
            ExecuteNonQuery("Delete From TempFileEventTable Where FPath Like '" & RuleString.Replace("'", "''") & "' Or FOPath Like '" & RuleString.Replace("'", "''") & "'")
        Catch ex As Exception
        End Try
        Try
            ' Applies the same two-step removal to queued work items, matching either the source
            ' or the destination path.
            ExecuteNonQuery("Delete From WorkingListTable Where LOWER(SrcPath) = '" & RuleString.ToLower.Replace("'", "''") & "' Or LOWER(DestPath) = '" & RuleString.ToLower.Replace("'", "''") & "'")
            ExecuteNonQuery("Delete From WorkingListTable Where SrcPath Like '" & RuleString.Replace("'", "''") & "' Or DestPath Like '" & RuleString.Replace("'", "''") & "'")
        Catch ex As Exception
        End Try

        Try
            ' A path not found in the tree comes back with ID -1000, which the greater-than-zero
            ' check below skips. Only the row for the path itself is deleted, not its descendants.
            RetRuleId = Backup_GetLocalIdByPath(RuleString).ID
            If IsNumeric(RetRuleId) = True Then
                If CInt(RetRuleId) > 0 Then
                    ExecuteNonQuery("Delete From MonitorListTable Where Id = " & RetRuleId)
                    Backup_ReflashExplorer(RuleString, True)
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns True for paths that should not be backed up: system, temporary and Office lock names
    ''' and locations. A path missing from disk returns True at once unless IsDel is set. With IsDel
    ''' set, the name stays empty, so only the path-based checks below can match.
    ''' </summary>
    Public Function Backup_IsExcludeFileList(ByVal Path As String, Optional ByVal IsDel As Boolean = False) As Boolean
        Dim Retrun_Value As Boolean = False
        Dim Des_Value As String = ""
        Dim Path_Value As String = ""
        Dim Windows_Path As String
        Dim FileInfo_DesValue As IO.FileInfo
        Dim DirInfo_DesValue As IO.DirectoryInfo

        ' The path is lowercased once for every path comparison below; the file name is lowercased
        ' later.
        Path_Value = Path.ToLower

        Try
            If IO.File.Exists(Path) Then
                FileInfo_DesValue = New IO.FileInfo(Path)
                Des_Value = FileInfo_DesValue.Name
                FileInfo_DesValue = Nothing
            ElseIf IO.Directory.Exists(Path) Then
                DirInfo_DesValue = New IO.DirectoryInfo(Path)
                Des_Value = DirInfo_DesValue.Name
                DirInfo_DesValue = Nothing
            Else
                If IsDel = False Then
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try

        ' Derives the Windows folder from the system folder. For example, "C:\Windows\System32"
        ' becomes "c:\windows\system32", then "c:\windows\" after the Replace calls, and
        ' "c:\windows" once the trailing backslash is trimmed.
        Windows_Path = Environment.GetFolderPath(Environment.SpecialFolder.System)
        Try
            Windows_Path = Windows_Path.ToLower
            Windows_Path = Windows_Path.Replace("system32", "").Replace("system", "")
            While Windows_Path.EndsWith("\")
                Windows_Path = Windows_Path.Substring(0, Windows_Path.Length - 1)
            End While
        Catch ex As Exception
        End Try

        If Path_Value <> "" Then
            Des_Value = Des_Value.ToLower
            ' Shortcuts are excluded by their full path, so this check works even when the name is
            ' empty.
            If Path_Value.EndsWith(".lnk") Then
                Return True
            End If
            If Des_Value = "desktop.ini" Then
                Return True
            ElseIf Des_Value.IndexOf("~$") = 0 Then
                If Des_Value.EndsWith(".doc") Then
                    Return True
                ElseIf Des_Value.EndsWith("vsd") Then
                    Return True
                ElseIf Des_Value.EndsWith("xls") Then
                    Return True
                ElseIf Des_Value.EndsWith("ppt") Then
                    Return True
                ElseIf Des_Value.EndsWith(".docx") Then
                    Return True
                ElseIf Des_Value.EndsWith("xlsx") Then
                    Return True
                ElseIf Des_Value.EndsWith("pptx") Then
                    Return True
                End If
            ElseIf Des_Value.IndexOf("~wrl") = 0 Then
                If Des_Value.EndsWith(".tmp") Then
                    Return True
                End If
            ElseIf Des_Value.IndexOf("~wrd") = 0 Then
                If Des_Value.EndsWith(".tmp") Then
                    Return True
                End If
            ElseIf Des_Value.IndexOf("ppt") = 0 Then
                If Des_Value.EndsWith(".tmp") Then
                    Return True
                End If
            ElseIf Des_Value = "Thumbs.db".ToLower Then
                Return True
            ElseIf Des_Value = "Hiberfil.sys".ToLower Then
                Return True
            ElseIf Des_Value = "Pagefile.sys".ToLower Then
                Return True
            End If
            ' A result greater than 0 means the segment appears after the start, as in
            ' "c:\recycler\x", where the index is 2. The Windows folder check below requires index
            ' 0, so only paths that start with it match.
            If Path_Value.IndexOf("\recycler") > 0 Then
                Return True
            ElseIf Path_Value.IndexOf("\recycled") > 0 Then
                Return True
            ElseIf Path_Value.IndexOf(Windows_Path.ToLower) = 0 Then
                Return True
            ElseIf Path_Value.IndexOf(Environment.GetFolderPath(Environment.SpecialFolder.InternetCache)) = 0 Then
                Return True
            ElseIf Path_Value.IndexOf("\Local Settings\History".ToLower) > 0 Then
                Return True
            ElseIf Path_Value.IndexOf("\IIS Temporary Compressed Files".ToLower) > 0 Then
                Return True
            ElseIf Path_Value.IndexOf("\Office Web Pages".ToLower) > 0 Then
                Return True
            ElseIf Path_Value.IndexOf("\System Volume Information".ToLower) > 0 Then
                Return True
            ElseIf Path_Value.IndexOf("\Local Settings\Temp".ToLower) > 0 Then
                Return True
            ElseIf Path_Value.IndexOf("\Temporary Internet Files".ToLower) > 0 Then
                Return True
            ElseIf Path_Value.IndexOf("C:\WINDOWS".ToLower) >= 0 Then
                Return True
            ElseIf Path_Value.IndexOf(Environment.GetFolderPath(Environment.SpecialFolder.System).ToLower) >= 0 Then
                Return True
            ElseIf Path_Value.IndexOf(Environment.GetFolderPath(Environment.SpecialFolder.InternetCache).ToLower) >= 0 Then
                Return True
            ElseIf Path_Value.IndexOf(Environment.GetFolderPath(Environment.SpecialFolder.Templates).ToLower) >= 0 Then
                Return True
            End If
        End If

        ' Retrun_Value is never changed, so the function returns False when no check matched.
        Return Retrun_Value
    End Function

    ''' <summary>
    ''' Adds the path as a backup rule unless it is excluded or already covered by a rule, and
    ''' deletes rules nested inside it. The function never assigns its result, so it returns False.
    ''' </summary>
    Public Function Backup_SetRule(ByRef RuleString As String) As Boolean
        Dim FolderDesktopRuleList As DataTable = Nothing
        Dim RuleStringHasContinue As Boolean
        Dim RulePath As String
        Dim tRow As DataRow

        If Backup_IsExcludeFileList(RuleString, False) = True Then Exit Function

        'Get All Rules
        Try
            FolderDesktopRuleList = ExecuteQuery("Select FullPath,Id From RuleTable")
        Catch ex As Exception
        End Try

        Try
            If FolderDesktopRuleList Is Nothing = False Then
                If FolderDesktopRuleList.Rows.Count > 0 Then
                    For Each tRow In FolderDesktopRuleList.Rows
                        ' Each existing rule falls into one of three cases. If it is the same
                        ' path, or it contains the new path, the new path is already covered. If
                        ' it lies inside the new path, it is deleted: for example, existing
                        ' "c:\a\b" starts with new "c:\a\", so the existing rule is removed.
                        If ((tRow(0) & "").ToLower = RuleString.ToLower) Then
                            RuleStringHasContinue = True
                        ElseIf RuleString.ToLower.IndexOf((tRow(0) & "").ToLower & "\") = 0 Then
                            RuleStringHasContinue = True
                        ElseIf (tRow(0) & "").ToLower.IndexOf(RuleString.ToLower & "\") = 0 Then
                            Try
                                ExecuteNonQuery("Delete From RuleTable Where Id=" & (tRow(1) & ""))
                            Catch ex As Exception
                            End Try
                            RuleStringHasContinue = False
                        End If
                    Next
                End If
                tRow = Nothing
            End If
        Catch ex As Exception
        End Try

        RulePath = RuleString
        If RuleStringHasContinue = False Then
            ' Only the inserted copy is normalized; the comparisons above use RuleString as passed
            ' in.
            Backup_FixPath(RulePath)

            Try
                ExecuteNonQuery("Insert Into RuleTable(FullPath) Values('" & RulePath.Replace("'", "''") & "')")
            Catch ex As Exception
            End Try
        End If

    End Function

    ''' <summary>
    ''' Syncs the exclusions of rule RuleID to RuleList, whose keys are paths and whose values are
    ''' EntryType codes. Stored rows whose path is not a key are deleted, and keys with no stored
    ''' row are inserted.
    ''' </summary>
    Public Function Backup_SetExcludeRule(ByVal RuleList As SortedList, ByVal RuleID As Integer) As Boolean
        Dim ExcludeRuleList As DataTable = Nothing
        Dim RuleHasEx As Boolean
        Dim I As Integer
        Dim FPath As String
        Dim tRow As DataRow

        'Get the exclude rules of this rule
        ExcludeRuleList = ExecuteQuery("Select FullPath,Id From ExcludeRuleTable Where BelongToRuleId=" & RuleID)

        If ExcludeRuleList Is Nothing = False Then
            If ExcludeRuleList.Rows.Count > 0 Then
                For Each tRow In ExcludeRuleList.Rows
                    If RuleList.ContainsKey(tRow(0)) = True Then

                    Else
                        ExecuteNonQuery("Delete from ExcludeRuleTable Where Id = " & tRow(1))
                    End If
                Next
            End If
            tRow = Nothing
        End If

        For I = 0 To RuleList.Count - 1
            RuleHasEx = False
            If ExcludeRuleList Is Nothing = False Then
                If ExcludeRuleList.Rows.Count > 0 Then
                    For Each tRow In ExcludeRuleList.Rows

                        ' Keys are compared as given, while Backup_FixPath is applied only to the
                        ' copy being inserted.
                        If tRow(0) = RuleList.GetKey(I) Then
                            RuleHasEx = True

                        End If
                    Next
                End If
                tRow = Nothing
            End If

            If RuleHasEx = False Then
                FPath = RuleList.GetKey(I)
                Backup_FixPath(FPath)
                ' The list value becomes EntryType, for example 1 for a folder, following the
                ' convention used in Backup_DelRuleOrAddToExcludeRule.
                ExecuteNonQuery("Insert Into ExcludeRuleTable(EntryType,FullPath,BelongToRuleId) Values(" & RuleList.GetByIndex(I) & ",'" & FPath.Replace("'", "''") & "'," & RuleID & ")")
            End If
        Next

    End Function

    ''' <summary>
    ''' Queues the given paths and flushes them right away through BackupNow, so the list never
    ''' outlives one call. The result is never assigned.
    ''' </summary>
    Public Function Backup_BackupNow(ByRef Path() As String) As Boolean
        Dim SPath As String

        If BackupNowList Is Nothing Then
            BackupNowList = New ArrayList
        End If
        For Each SPath In Path
            BackupNowList.Add(SPath)
        Next
        BackupNow()

    End Function

    ''' <summary>
    ''' Writes each queued path as a per-user value under BACKUP_NOW with the value "1", then raises
    ''' the backup-now and stop flags. The list is cleared and set to Nothing; Backup_BackupNow
    ''' creates it again on its next call.
    ''' </summary>
    Private Sub BackupNow()
        Dim Path As String
        For Each Path In BackupNowList
            SetCurrentUserValue(BACKUP_NOW, Path, "1")
        Next
        Backup_HasBackupNow = True
        Backup_StopNowUpAction = True
        BackupNowList.Clear()
        BackupNowList = Nothing

    End Sub

    ''' <summary>
    ''' Stored as the per-user value "1" or "0". Any other stored value, including a missing one,
    ''' reads as False.
    ''' </summary>
    Public Property Backup_HasBackupNow() As Boolean
        Get
            If GetCurrentUserValue(BACKUP_SETTING, Backup_HasBackupNowName, "") = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                SetCurrentUserValue(BACKUP_SETTING, Backup_HasBackupNowName, "1")
            Else
                SetCurrentUserValue(BACKUP_SETTING, Backup_HasBackupNowName, "0")
            End If
        End Set

    End Property

    ''' <summary>
    ''' Queues every file under pPath, then every subfolder, recursing depth-first. For each entry
    ''' it writes an event row whose new and old paths are the same, then passes it to
    ''' EventToMonitorList and EventToWorkingList.
    ''' </summary>
    Private Sub LoopBackupNow(ByVal pPath As String, ByVal PLID As String)
        Dim FilesPath() As String
        Dim PathHasQuote As String
        Dim FilesDirectoriesPath() As String
        Dim DirectoriesPath As String
        Dim DirectoriesPathHasQuote As String
        Dim MonitorId As Integer
        Dim MonitorPLID As String
        Dim MonitorExtra As String
        Dim DirectoriesMonitorId As Integer
        Dim DirectoriesPLID As String
        Dim DirectoriesMonitorExtra As String

        FilesPath = Directory.GetFiles(pPath)

        For Each PathA As String In FilesPath
            PathHasQuote = PathA
            Backup_FixPath(PathHasQuote)
            ' Quotes are doubled only for building the SQL text, so GetNameFromPath also receives
            ' the escaped form here.
            PathHasQuote = PathHasQuote.Replace("'", "''")
            ExecuteNonQuery("Insert Into TempFileEventTable(TimeTick,FWType,FPath,FName,FOPath,FOName) Values(" & Now.Ticks & ",'" & Backup_W_DoNow & "','" & PathHasQuote & "','" & GetNameFromPath(PathHasQuote) & "','" & PathHasQuote & "','" & GetNameFromPath(PathHasQuote) & "')")

            ' The doubling is reversed so the calls below receive the real path.
            PathHasQuote = PathHasQuote.Replace("''", "'")
            ' These are reset for each file so values from the previous file cannot carry into the
            ' next calls.
            MonitorId = 0
            MonitorPLID = ""
            MonitorExtra = ""
            EventToMonitorList(Trim(Backup_W_DoNow), PathHasQuote, PathHasQuote, GetNameFromPath(PathHasQuote), MonitorId, MonitorPLID, MonitorExtra, Nothing)
            If EventToWorkingList(True, "", MonitorId, PathHasQuote, PathHasQuote, MonitorPLID, MonitorExtra, Nothing) Then
            End If

        Next
        FilesPath = Nothing

        FilesDirectoriesPath = Directory.GetDirectories(pPath)
        For Each DirectoriesPath In FilesDirectoriesPath
            DirectoriesPathHasQuote = DirectoriesPath
            Backup_FixPath(DirectoriesPathHasQuote)
            DirectoriesPathHasQuote = DirectoriesPathHasQuote.Replace("'", "''")
            ExecuteNonQuery("Insert Into TempFileEventTable(TimeTick,FWType,FPath,FName,FOPath,FOName) Values(" & Now.Ticks & ",'" & Backup_W_DoNow & "','" & DirectoriesPathHasQuote & "','" & GetNameFromPath(DirectoriesPathHasQuote) & "','" & DirectoriesPathHasQuote & "','" & GetNameFromPath(DirectoriesPathHasQuote) & "')")
            DirectoriesPathHasQuote = DirectoriesPathHasQuote.Replace("''", "'")
            DirectoriesMonitorId = 0
            DirectoriesPLID = ""
            DirectoriesMonitorExtra = ""
            EventToMonitorList(Trim(Backup_W_DoNow), DirectoriesPathHasQuote, DirectoriesPathHasQuote, GetNameFromPath(DirectoriesPathHasQuote), DirectoriesMonitorId, DirectoriesPLID, DirectoriesMonitorExtra, Nothing)
            If EventToWorkingList(True, "", DirectoriesMonitorId, DirectoriesPathHasQuote, DirectoriesPathHasQuote, DirectoriesPLID, DirectoriesMonitorExtra, Nothing) Then
            End If
            ' The folder's own event is queued before its contents are visited.
            If Directory.Exists(DirectoriesPathHasQuote) Then
                LoopBackupNow(DirectoriesPathHasQuote, DirectoriesPLID)
            End If
        Next
        FilesDirectoriesPath = Nothing


    End Sub

    ''' <summary>
    ''' Rebuilds a path by walking LocalEntryParent links upward and prepending each DisplayName.
    ''' For example, rows a.txt (parent 5), Docs (id 5, parent 1) and C (id 1, parent 0) give
    ''' "C:\Docs\a.txt". When the id is not found, or a query throws, the result is "".
    ''' </summary>
    Public Function Backup_GetPathByLocalId(ByVal LID As Integer) As String
        Dim PathAPLID As String
        Dim Path As String
        Dim DisplayName As String
        PathAPLID = CStr(LID)
        Path = ""
        DisplayName = ""
        Do
            Try
                'Get Id=MonitorId File name
                DisplayName = ExecuteScalar("Select DisplayName From MonitorListTable Where Id=" & PathAPLID)
                'Get Id=MonitorId  PLID
                PathAPLID = Trim(ExecuteScalar("Select LocalEntryParent From MonitorListTable Where Id=" & PathAPLID) & "")
                If DisplayName = "" AndAlso (PathAPLID = "0" Or PathAPLID = "") Then
                    Path = ""
                    Exit Do
                ElseIf PathAPLID = "0" Then
                    ' Reaching parent 0 means the row is a drive root, so a colon is added after
                    ' its name.
                    Path = DisplayName & ":" & IIf(Path = "", "", "\") & Path
                    Exit Do
                Else
                    Path = DisplayName & IIf(Path = "", "", "\") & Path
                End If
            Catch ex As Exception
                Path = ""
                Exit Do
            End Try
        Loop
        Backup_GetPathByLocalId = Path

    End Function

    ''' <summary>
    ''' Resolves a path to its monitor-tree id (ID) and the id of its parent (PID). Each segment is
    ''' matched by name under the previous segment's id, with -1000 meaning not found. For example,
    ''' "C:\Docs\a.txt" gives root 1, then Docs 5, then a.txt 9, so ID is 9 and PID is 5.
    ''' </summary>
    Public Function Backup_GetLocalIdByPath(ByVal Path As String) As ReturnId
        Dim PathArra() As String
        Dim PathId As Integer
        Dim DisplayN As String
        Dim ReturnTemp As ReturnId
        Dim PathCount As Integer
        Dim SQLTemp As String

        ReturnTemp = New ReturnId
        Backup_FixPath(Path)
        'Split drive letter
        PathArra = Path.Split("\"c)

        'Get parent Local Id of root directory
        Try
            ' The drive segment loses its colon, so "C:" is looked up as a root named "c". An
            ' exact match is tried first, then Like.
            DisplayN = Trim(ExecuteScalar("Select Id From MonitorListTable Where LOWER(DisplayName) = '" & PathArra(0).Replace(":", "").ToLower.Replace("'", "''") & "' And LocalEntryParent=0") & "")
            If IsNumeric(DisplayN) Then
                'PathId is Local Parent Id of root
                PathId = DisplayN
            Else
                DisplayN = Trim(ExecuteScalar("Select Id From MonitorListTable Where DisplayName Like '" & PathArra(0).Replace(":", "").Replace("'", "''") & "' And LocalEntryParent=0") & "")
                If IsNumeric(DisplayN) Then
                    'PathId is Local Parent Id of root
                    PathId = DisplayN
                Else
                    ' Once the id is -1000, later lookups search under parent -1000 and find
                    ' nothing, so the result stays -1000.
                    PathId = -1000
                End If
            End If
        Catch ex As Exception
            LogEvent("Broker", "Backup_GetLocalIdByPath ExecuteScalar Get (" & Path & ") Id Error:" & ex.Message, LogLevel.isError)
            ReturnTemp.ID = -1000
            ReturnTemp.PID = -1000
            Backup_GetLocalIdByPath = ReturnTemp
            Exit Function
        End Try
        'Loop into the tree of local monitor list table, which is refresh with every monitor
        ReturnTemp.ID = PathId
        ' A path with a single segment returns the root's id with PID 0.
        ReturnTemp.PID = 0
        'Start form path child
        If PathArra.Length >= 2 Then
            For PathCount = 1 To PathArra.Length - 1
                ReturnTemp.PID = PathId
                Try
                    SQLTemp = ""
                    'Get parent Id from local monitor list
                    SQLTemp = "Select Id From MonitorListTable Where LOWER(DisplayName) = '" & PathArra(PathCount).ToLower.Replace("'", "''") & "' And LocalEntryParent=" & PathId
                    DisplayN = Trim(ExecuteScalar(SQLTemp) & "")
                    If IsNumeric(DisplayN) Then
                        PathId = DisplayN
                    Else
                        SQLTemp = "Select Id From MonitorListTable Where DisplayName Like '" & PathArra(PathCount).Replace("'", "''") & "' And LocalEntryParent=" & PathId
                        DisplayN = Trim(ExecuteScalar(SQLTemp) & "")
                        If IsNumeric(DisplayN) Then
                            PathId = DisplayN
                        Else
                            PathId = -1000
                        End If
                    End If
                Catch ex As Exception
                    LogEvent("Broker", "Backup_GetLocalIdByPath ExecuteScalar Get (" & Path & ") Id Error:" & ex.Message, LogLevel.isError)
                    ReturnTemp.ID = -1000
                    ReturnTemp.PID = -1000
                    Backup_GetLocalIdByPath = ReturnTemp
                    Exit Function
                End Try
                ReturnTemp.ID = PathId
            Next
        End If
        Return ReturnTemp

    End Function

    ''' <summary>
    ''' Reads the EntryId and EntryParent stored for a local row. A value that is not numeric
    ''' becomes -1000; when no row is found, the fields keep the values a new ReturnId starts with.
    ''' </summary>
    Public Function Backup_GetFitemServerIDByLocalId(ByVal LocalId As Integer) As ReturnId
        Dim ReTable As DataTable = Nothing
        Dim ReturnTemp As ReturnId
        ReturnTemp = New ReturnId

        Try
            ReTable = ExecuteQuery("Select EntryId,EntryParent From MonitorListTable Where Id=" & LocalId)
            If ReTable IsNot Nothing Then
                If ReTable.Rows.Count > 0 Then
                    Try
                        If IsNumeric(ReTable.Rows(0).Item(0)) Then
                            ReturnTemp.ID = CInt(ReTable.Rows(0).Item(0))
                        Else
                            ReturnTemp.ID = -1000
                        End If

                        If IsNumeric(ReTable.Rows(0).Item(1)) Then
                            ReturnTemp.PID = CInt(ReTable.Rows(0).Item(1))
                        Else
                            ReturnTemp.PID = -1000
                        End If

                    Catch ex As Exception
                        LogEvent("Broker", "Backup_GetFitemServerIDByLocalId ExecuteScalar Get (" & CStr(LocalId) & ") ServerID Error:" & ex.Message, LogLevel.isError)

                        ReturnTemp.ID = -1000
                        ReturnTemp.PID = -1000
                    End Try
                End If
            End If
        Catch ex As Exception

        Finally
            ' The table is disposed in Finally, so it is released even when the query throws.
            If ReTable IsNot Nothing Then
                ReTable.Dispose()
                ReTable = Nothing
            End If
        End Try
        Return ReturnTemp

    End Function

    ''' <summary>
    ''' FileStatus is inserted without quotes, so it must already be valid SQL literal text, such as
    ''' a number. Errors are swallowed.
    ''' </summary>
    Public Sub Backup_UpdateFitemStatus(ByVal FileLoaclId As Integer, ByVal FileStatus As String)
        Try
            ExecuteNonQuery("Update MonitorListTable Set IsBackuped = " & FileStatus & " Where Id = " & FileLoaclId)
        Catch ex As Exception

        End Try
    End Sub
#Region "Re_Get_Pwd"

    ''' <summary>
    ''' Works as a one-shot flag: a read returns whether "1" was stored and then clears the setting,
    ''' so a second read returns False unless the flag is set again. Setting False also stores "".
    ''' </summary>
    Public Property eMagic_ReGetIdPwd() As Boolean
        Get
            If GetSettingValue(eMagic_ReGetIdPwdName, "") = "1" Then
                eMagic_ReGetIdPwd = True
            Else
                eMagic_ReGetIdPwd = False
            End If
            SetSettingValue(eMagic_ReGetIdPwdName, "")
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                SetSettingValue(eMagic_ReGetIdPwdName, "1")
            Else
                SetSettingValue(eMagic_ReGetIdPwdName, "")
            End If
        End Set
    End Property

#End Region


End Class
