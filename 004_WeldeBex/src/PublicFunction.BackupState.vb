' Keeps backup state for monitored files and folders, and the helpers around it. Paths are looked
' up in MonitorListTable through Backup_GetLocalIdByPath, and each entry's IsBackuped flag is read
' one id at a time or rolled up over a folder subtree. Paths are also matched against RuleTable
' and ExcludeRuleTable, and the same tables are pruned when entries or rules go away. Temporary
' checksums, stored under negated file ids, are folded into the normal ones, and temporary upload
' files are cleared. Explorer is told to refresh, and long paths are shortened for display. The
' properties wrap stored settings; several of them reset their value as soon as it has been read.
Imports System
Imports System.Diagnostics
Imports System.Management
Imports SqliteShared
Imports System.IO
Imports System.Security.Cryptography
Imports ShangoAV
Imports System.Drawing

Partial Public Class PublicFunction
    '注册表路径HKCU

#Region "Backup"
    Public Function Backup_IsFitemChange(ByVal FileLoaclId As Integer, ByVal FilePath As String) As Boolean
        ' Drops one trailing backslash so the path has the same form as stored entries; a
        ' directory never counts as changed.
        Backup_FixPath(FilePath)
        If System.IO.Directory.Exists(FilePath) = True Then
            Return False
        End If
        Try
            Dim CFIleLastModified As String
            Dim SFIleLastModified As String
            Try
                ' If no row matches, the value is not a date, so the branch below reports the item
                ' as changed.
                SFIleLastModified = CType(ExecuteScalar("Select LastModified From MonitorListTable Where Id =" & FileLoaclId), String)
            Catch ex As Exception
                ' A failed lookup is logged and treated as a change, so the item is handled again
                ' rather than skipped.
                LogEvent("Broker", "Backup_IsFitemChange ExecuteScalar Get (" & FileLoaclId & ") LastModified Error:" & ex.Message, LogLevel.isError)
                Return True
            End Try
            If IsDate(SFIleLastModified) Then
                ' Both timestamps are formatted to whole seconds before comparing. A stored
                ' 10:15:30.2 and a write time of 10:15:30.8 both become ...101530 and count as
                ' unchanged.
                CFIleLastModified = Format(CType(SFIleLastModified, Date), "yyyyMMddHHmmss")
                Dim Fi As New System.IO.FileInfo(FilePath)
                SFIleLastModified = Format(Fi.LastWriteTime, "yyyyMMddHHmmss")
                Fi = Nothing
                If CFIleLastModified = SFIleLastModified Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception
        End Try
        ' Reached only when something other than the lookup throws, for example reading the file's
        ' info; this reports the item as unchanged.
        Return False
    End Function

    Public Sub Backup_SetIsBackupedByCID(ByVal CID As Integer, ByVal IsBackuped As Boolean)
        ' Writes 1 or 0 to the flag; any error is swallowed, so callers get no signal that the
        ' write failed.
        Try
            If IsBackuped Then
                If ExecuteNonQuery("Update MonitorListTable Set IsBackuped=1 Where Id =" & CID) = 1 Then
                    Exit Sub
                End If
            Else
                If ExecuteNonQuery("Update MonitorListTable Set IsBackuped=0 Where Id =" & CID) = 1 Then
                    Exit Sub
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Function Backup_IsBackupedByCID(ByVal CID As Integer) As Boolean
        Try
            Dim IsBackuped As Integer = 0
            ' A missing row converts to 0. Only a stored 1 reads as backed up; any other value or
            ' error reads as not backed up.
            IsBackuped = CType(ExecuteScalar("Select IsBackuped From MonitorListTable Where Id =" & CID), Integer)
            If IsBackuped = 0 Then
                Return False
            ElseIf IsBackuped = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    '检查所有子项是否备份
    Public Function Backup_IsTreeBackupedByCID(ByVal CID As Integer) As Boolean
        Dim RTable As DataTable = Nothing
        ' This query runs outside the Try, so its own errors reach the caller. Rows with EntryType
        ' 1 are recursed into as child containers; EntryType 0 rows are treated as leaf items
        ' below.
        RTable = ExecuteQuery("Select Id,EntryType,IsBackuped From MonitorListTable Where EntryType=1 And LocalEntryParent=" & CID)
        Try
            Dim IsBackuped As Boolean = True
            If RTable.Rows.Count > 0 Then
                For Each RRow As DataRow In RTable.Rows
                    ' Recursion is depth-first and stops at the first child subtree that is not
                    ' fully backed up.
                    IsBackuped = Backup_IsTreeBackupedByCID(RRow(0))
                    If IsBackuped = False Then
                        Exit For
                    End If
                Next
            End If
            If IsBackuped Then
                ' A folder with no leaf children is judged only by its own flag. An empty folder
                ' therefore counts as backed up only if its own IsBackuped is 1.
                If Trim(ExecuteScalar("Select Id From MonitorListTable Where EntryType=0 And LocalEntryParent=" & CID & " limit 1") & "") = "" Then
                    If Trim(ExecuteScalar("Select IsBackuped From MonitorListTable Where Id=" & CID) & "") = "1" Then
                        IsBackuped = True
                    Else
                        IsBackuped = False
                    End If
                Else
                    ' When leaf children exist, the folder's own flag is not consulted: any leaf
                    ' with IsBackuped below 1 makes the tree not backed up.
                    If Trim(ExecuteScalar("Select Id From MonitorListTable Where EntryType=0 And LocalEntryParent=" & CID & " And IsBackuped<1  limit 1") & "") <> "" Then
                        IsBackuped = False
                    End If
                End If
            End If
            ' On an exception the function falls through to its default False; Finally disposes
            ' the table either way.
            Return IsBackuped
        Catch ex As Exception
        Finally
            If Not RTable Is Nothing Then
                RTable.Dispose()
                RTable = Nothing
            End If
        End Try
    End Function

    Public Sub Backup_ClearTempFileForUpload(ByVal TempFolderPath As String, ByVal fileID As String)
        Dim allFiles As String() = Nothing
        Try
            ' Only files directly inside the folder are listed. If listing fails, allFiles stays
            ' Nothing and nothing is deleted.
            allFiles = Directory.GetFiles(TempFolderPath)
        Catch ex As Exception
        End Try

        Dim i As Long
        If allFiles IsNot Nothing AndAlso allFiles.Length > 0 Then
            ' An empty fileID clears every file in the folder.
            If fileID = "" Then
                For i = 0 To allFiles.Length - 1
                    Try
                        File.Delete(allFiles(i))
                    Catch ex As Exception
                    End Try
                Next
            Else
                For i = 0 To allFiles.Length - 1
                    ' Matches by suffix on the lowercased path while fileID is not lowercased, so
                    ' only a fileID with no uppercase letters can match. fileID 42 matches
                    ' x42.tdat, 42_t.dat and 142.dat alike; each delete failure is ignored on its
                    ' own.
                    If allFiles(i).ToLower.EndsWith(fileID & ".tdat") Then
                        Try
                            File.Delete(allFiles(i))
                        Catch ex As Exception
                        End Try
                    ElseIf allFiles(i).ToLower.EndsWith(fileID & "_t.dat") Then
                        Try
                            File.Delete(allFiles(i))
                        Catch ex As Exception
                        End Try
                    ElseIf allFiles(i).ToLower.EndsWith(fileID & ".dat") Then
                        Try
                            File.Delete(allFiles(i))
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
        End If
        allFiles = Nothing
    End Sub

    Public Function Backup_IsInRule(ByVal Path As String, Optional ByVal IsParentFolder As Boolean = False) As Boolean
        Backup_FixPath(Path)
        Try
            Dim MySql As String = ""
            If IsParentFolder = True Then
                ' Parent mode asks whether any rule equals the path or lies beneath it. With the
                ' path trimmed to C:, a rule C:\Docs matches via FullPath LIKE 'C:\%'.
                MySql = "Select '" & Path.Replace("'", "''") & "' as A1 From RuleTable Where FullPath Like A1 || '\%' Or A1=FullPath limit 1"
            Else
                ' Normal mode asks whether the path equals a rule or lies under one. Rule C:\Docs
                ' matches C:\Docs\a.txt but not C:\Docs2, because the backslash is required;
                ' SQLite LIKE also ignores ASCII case.
                MySql = "Select '" & Path.Replace("'", "''") & "' as A1 From RuleTable Where A1 Like FullPath || '\%' Or A1=FullPath limit 1"
            End If
            ' Any row means a hit. If the query throws, the function returns its default False.
            If Trim(ExecuteScalar(MySql) & "").Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
    End Function

    Private Sub Backup_FixPath(ByRef path As String)
        Try
            If path.EndsWith("\") = True Then
                ' Changes the caller's variable in place because path is ByRef; C:\ becomes C:. A
                ' Nothing path throws inside the Try and is left as it is.
                path = path.Substring(0, path.Length - 1)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Backup_DbChanged()
        ' Only raises the persisted reload flag; whoever reads Backup_DBNeedReload does the
        ' reloading.
        Backup_DBNeedReload = True
    End Sub

    Public Function Backup_ClearMonitorListByRulePath(ByVal Path As String) As Boolean
        Dim PartOfPath() As String
        Dim ID As Integer
        ' Colons are removed before the lookup, so C:\Docs is searched as C\Docs.
        Dim strPath As String = Path.Replace(":", "")
        PartOfPath = strPath.Split("\")
        ID = 0
        ID = Backup_GetLocalIdByPath(strPath).ID
        ' Deletion starts only when the lookup returns a positive id.
        If ID > 0 Then
            Backup_LoopClearMonitorListByPID(ID)
        End If
    End Function

    Private Sub Backup_LoopClearMonitorListByPID(ByVal pid As Integer)
        Dim tb As DataTable = Nothing
        ' Children are deleted before their parent. Container rows (EntryType 1) recurse, so their
        ' whole subtree goes first; the row for pid is deleted at the end even if the query
        ' returned Nothing.
        tb = ExecuteQuery("Select Id,EntryType From MonitorListTable Where LocalEntryParent=" & pid)
        If Not tb Is Nothing Then
            Dim r As DataRow
            If tb.Rows.Count > 0 Then
                For Each r In tb.Rows
                    If r(1) = 1 Then
                        Backup_LoopClearMonitorListByPID(r(0))
                    Else
                        ExecuteNonQuery("Delete From MonitorListTable Where Id=" & r(0))
                    End If
                Next
            End If
            r = Nothing
        End If
        ExecuteNonQuery("Delete From MonitorListTable Where Id=" & pid)
    End Sub
    '检查文件或文件夹余数据库内容
    Public Function Backup_DeskTopFitemIsBackuped(ByVal ItemPath As String) As Boolean
        ' An existing file counts as backed up only if it has a local id and its own flag is 1.
        If System.IO.File.Exists(ItemPath) Then
            Dim IDInDb As Integer = 0
            IDInDb = Backup_GetLocalIdByPath(ItemPath).ID
            If IDInDb > 0 Then
                If Backup_IsBackupedByCID(IDInDb) Then
                    Return True
                End If
            End If
        Else
            ' Anything that is not an existing file is judged only when it is the desktop or lies
            ' beneath it; other paths return False.
            Backup_DeskTopFitemIsBackuped = False
            Dim FileOfPath As String = Trim(ItemPath).ToLower
            If FileOfPath.EndsWith("\") = False Then
                FileOfPath = FileOfPath & "\"
            End If
            Dim SysDeskTopPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)
            Dim SysDeskTopPath2 As String = ""
            SysDeskTopPath = SysDeskTopPath.ToLower
            If SysDeskTopPath.EndsWith("\") Then
                SysDeskTopPath2 = SysDeskTopPath.Substring(0, SysDeskTopPath.Length - 1)
            Else
                SysDeskTopPath2 = SysDeskTopPath
                SysDeskTopPath = SysDeskTopPath & "\"
            End If
            ' Both sides are lowercased and end in a backslash, so the prefix test matches whole
            ' folder names only.
            If FileOfPath.IndexOf(SysDeskTopPath) = 0 Then
                If FileOfPath = SysDeskTopPath Then
                    Try
                        ' The desktop folder itself is judged by its whole subtree.
                        If Backup_IsTreeBackupedByCID(Backup_GetLocalIdByPath(SysDeskTopPath2).ID) Then
                            Return True
                        End If
                    Catch ex As Exception
                        Debug.Write(ex.Message)
                    End Try
                Else
                    Dim arrFile As String() = (FileOfPath.Split("\"))
                    Dim arrDeskTop As String() = (SysDeskTopPath2.Split("\"))
                    Try
                        ' Uses the first segment below the desktop. With desktop c:\d\desktop (3
                        ' segments) and path c:\d\desktop\proj\sub\, arrFile(3) is proj, so the
                        ' subtree of c:\d\desktop\proj decides.
                        If Backup_IsTreeBackupedByCID(Backup_GetLocalIdByPath(SysDeskTopPath2 & "\" & arrFile(arrDeskTop.Length)).ID) Then
                            Return True
                        End If
                    Catch ex As Exception
                        Debug.Write(ex.Message)
                    End Try
                    arrFile = Nothing
                    arrDeskTop = Nothing
                End If
            End If
        End If

    End Function

    Private Function Backup_IsInActiveExplorer(ByVal Path As String) As Boolean
        Dim SProcessList As Process()
        Dim SProcess As Process
        Dim CDir As String
        SProcessList = Nothing
        Try
            SProcessList = Process.GetProcessesByName("Explorer")
        Catch ex As Exception
        End Try
        Path = Path.ToLower
        Dim IsReturn As Boolean = False
        For Each SProcess In SProcessList
            CDir = SProcess.MainWindowTitle
            If Directory.Exists(CDir) Then
                ' Compares with either side's trailing backslash ignored. Only windows whose title
                ' is an existing directory are considered.
                If Path = CDir.ToLower Or Path = CDir.ToLower & "\" Or Path & "\" = CDir.ToLower Then
                    IsReturn = True
                End If
            End If
        Next
        Return IsReturn
    End Function

    '检查并刷新桌面
    Public Sub Backup_CheckAndReflashDesktop(ByVal SrcPath As String)
        Try
            Dim SysDeskTopPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)
            Dim DeskTopPath As String = ""
            SysDeskTopPath = SysDeskTopPath.ToLower
            ' Acts only on paths under the desktop directory, compared case-insensitively.
            If SrcPath.ToLower.IndexOf(SysDeskTopPath) = 0 Then
                Try
                    ' The lookup uses the desktop directory, but the refresh uses
                    ' SpecialFolder.Desktop with the default ReflashParent, so the desktop's
                    ' parent folder is the one refreshed.
                    If Backup_IsBackupedByCID(Backup_GetLocalIdByPath(SysDeskTopPath).ID) Then
                        DeskTopPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)
                        Backup_ReflashExplorer(DeskTopPath)
                    End If
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Backup_ReflashExplorer(ByVal ItemPath As String, Optional ByVal ReflashParent As Boolean = True)
        Dim Shell As New ShellApi
        Try
            If ItemPath = "" Then
                ' An empty path sends a system-wide association-change notice through
                ' SHChangeNotify instead of refreshing one folder.
                ShellApi.SHChangeNotify(CType(SHCNE_ASSOCCHANGED, Integer), SHCNF_IDLIST, IntPtr.Zero, IntPtr.Zero)
                Exit Sub
            End If
            Dim FPath As String = ""
            ' A single character is taken as a drive letter, and that drive's root is refreshed.
            If ItemPath.Length = 1 Then
                Shell.ReflashFolder(ItemPath & ":\")
                Exit Sub
            End If
            FPath = ItemPath
            ' By default the parent folder is refreshed, so the item's own icon is redrawn in its
            ' listing.
            If ReflashParent Then FPath = GetParentPathFromPath(FPath)
            Shell.ReflashFolder(FPath)
        Catch ex As Exception

        End Try
        Shell = Nothing
    End Sub

    Public Sub Backup_DelFromDbByPath(ByVal Path As String)
        ' The LOWER comparison and the LIKE pass below both remove entries whose source or
        ' destination is this path. In the LIKE pass, % and _ in the path act as wildcards.
        ExecuteNonQuery("Delete From WorkingListTable Where LOWER(SrcPath) = '" & Path.ToLower.Replace("'", "''") & "' Or LOWER(DestPath) = '" & Path.ToLower.Replace("'", "''") & "'")
        ExecuteNonQuery("Delete From WorkingListTable Where SrcPath Like '" & Path.Replace("'", "''") & "' Or DestPath Like '" & Path.Replace("'", "''") & "'")
        ExecuteNonQuery("Delete From TempFileEventTable  Where LOWER(FPath) = '" & Path.ToLower.Replace("'", "''") & "' Or LOWER(FOPath) = '" & Path.ToLower.Replace("'", "''") & "'")
        ExecuteNonQuery("Delete From TempFileEventTable  Where FPath Like '" & Path.Replace("'", "''") & "' Or FOPath Like '" & Path.Replace("'", "''") & "'")

        ' ExecuteScalar returns at most one rule id. IsNumeric skips the deletes when nothing was
        ' found.
        Dim CRulePath As String = Trim(ExecuteScalar("Select Id From RuleTable Where LOWER(FullPath) = '" & Path.ToLower.Replace("'", "''") & "'") & "")
        If IsNumeric(CRulePath) Then
            ' Exclude rules that belong to the rule are deleted before the rule itself.
            ExecuteNonQuery("Delete From ExcludeRuleTable  Where BelongToRuleId = " & CRulePath)
            ExecuteNonQuery("Delete From RuleTable Where Id = " & CRulePath)
        ElseIf Not SQLOnlyUseLower Then
            CRulePath = Trim(ExecuteScalar("Select Id From RuleTable Where FullPath Like '" & Path.Replace("'", "''") & "'") & "")
            If IsNumeric(CRulePath) Then
                ExecuteNonQuery("Delete From ExcludeRuleTable  Where BelongToRuleId = " & CRulePath)
                ExecuteNonQuery("Delete From RuleTable Where Id = " & CRulePath)
            End If
        End If
    End Sub

    Public Function Backup_IsInExcludeRule(ByVal Path As String) As Boolean
        Dim FPath As String = ""
        ' First checks for an exact match, ignoring case through LOWER.
        FPath = Trim(ExecuteScalar("Select Id From ExcludeRuleTable Where LOWER(FullPath) = '" & Path.ToLower.Replace("'", "''") & "'") & "")
        If FPath <> "" Then
            Return True
        End If
        ' Then checks whether the path lies under an exclude rule. Excluding C:\Docs\Tmp covers
        ' C:\Docs\Tmp\a.txt but not C:\Docs\Tmp2; only the first column, Id, is returned.
        FPath = Trim(ExecuteScalar("Select Id,'" & Path.Replace("'", "''") & "' as a1 From ExcludeRuleTable Where a1 like FullPath || '\%'") & "")
        If FPath <> "" Then
            Return True
        End If
        Return False
    End Function

    Public Function Backup_IsJustItExcludeRule(ByVal Path As String) As Boolean
        Dim FPath As String = ""
        ' Only an exact, case-insensitive match counts; items inside an excluded folder return
        ' False.
        FPath = Trim(ExecuteScalar("Select Id From ExcludeRuleTable Where LOWER(FullPath) = '" & Path.ToLower.Replace("'", "''") & "'") & "")
        If FPath <> "" Then
            Return True
        End If
        Return False
    End Function

    Public Sub Backup_ClearTempChecksum(ByVal FileId As String)
        ' Temporary checksums are stored under the negated file id, so FileId 42 clears the rows
        ' stored under -42. A non-numeric id throws to the caller.
        ExecuteNonQuery("Delete From MonitorFileChecksumTable Where FileId=" & -CType(FileId, Double))
    End Sub

    Public Sub Backup_ChangeTempCheckSumToNormal(ByVal FileID As String)
        Dim RTable As DataTable = Nothing
        ' Reads the temporary chunk checksums, which are stored under the negated id.
        RTable = ExecuteQuery("Select TrunkIndex,Checksum From MonitorFileChecksumTable Where FileId = " & (0 - CType(FileID, Integer)))
        If Not RTable Is Nothing Then
            If RTable.Rows.Count > 0 Then
                For Each RRow As DataRow In RTable.Rows
                    ' Each temporary chunk either overwrites the normal row with the same
                    ' TrunkIndex or is inserted. With file 42, temp trunks 0 and 1, and a normal
                    ' trunk 0, trunk 0 is updated and trunk 1 is inserted. The checksum is put
                    ' into the SQL unquoted.
                    If Trim(ExecuteScalar("Select Id From MonitorFileChecksumTable Where FileId = " & CType(FileID, Integer) & " And TrunkIndex=" & RRow(0)) & "") <> "" Then
                        ExecuteNonQuery("Update MonitorFileChecksumTable Set Checksum=" & RRow(1) & " Where FileId = " & FileID & " And TrunkIndex=" & RRow(0))
                    Else
                        ExecuteNonQuery("Insert Into MonitorFileChecksumTable(FileId,Checksum,TrunkIndex) Values(" & FileID & "," & RRow(1) & "," & RRow(0) & ")")
                    End If
                Next
            End If
            RTable.Dispose()
            RTable = Nothing
        End If
        ' The temporary rows are removed only after they have been copied, so an earlier delete
        ' would lose them.
        ExecuteNonQuery("Delete From MonitorFileChecksumTable Where FileId = " & (0 - CType(FileID, Integer)))
    End Sub

    Public Function FixRegNowBackupActionStr(ByVal NowBackupActionStr As String, Optional ByVal LessThen60CharCount As Integer = 0) As String
        Dim BaseIntegers As Integer = 55
        ' The display limit is 55 minus the reserved count; a reserve of 55 or more leaves no room
        ' and returns an empty string.
        If LessThen60CharCount >= BaseIntegers Then
            Return ""
        End If
        Dim strPath As String = NowBackupActionStr
        Dim tmpString As String = ""
        Dim tmpLen As Integer = strPath.Length
        Dim RetPath As String = ""
        Try

            ' Strings shorter than the limit are returned unchanged.
            If tmpLen < BaseIntegers - LessThen60CharCount Then
                Return NowBackupActionStr
            End If

            tmpString = ""
            ' Takes the last path segment; with no backslash, LastIndexOf gives -1, so the whole
            ' string is used.
            tmpString = NowBackupActionStr.Substring(NowBackupActionStr.LastIndexOf("\") + 1)
            strPath = NowBackupActionStr

            If tmpString.Length < BaseIntegers - LessThen60CharCount Then
                ' Each branch builds a result of exactly the limit's length. This test asks
                ' whether the text up to the second backslash plus the name fits within the limit
                ' minus 5.
                If strPath.IndexOf("\", strPath.IndexOf("\") + 1) + 1 + tmpString.Length > (BaseIntegers - LessThen60CharCount - 5) Then
                    If tmpString.Length >= BaseIntegers - LessThen60CharCount - 8 Then
                        ' The drive prefix of 3 characters, five dots and the last limit-8
                        ' characters of the name, giving 3+5+47=55 when nothing is reserved.
                        RetPath = strPath.Substring(0, 3) & "....." & tmpString.Substring(tmpString.Length - (BaseIntegers - LessThen60CharCount - 8))
                    Else
                        ' A shorter name is kept whole, and more of the path's start fills the
                        ' room. With name length t and no reserve, 3+(47-t) leading characters,
                        ' plus 5 dots and t, make 55.
                        RetPath = strPath.Substring(0, 3 + ((BaseIntegers - LessThen60CharCount - 8) - tmpString.Length)) & "....." & tmpString
                    End If
                Else
                    RetPath = strPath.Substring(0, strPath.IndexOf("\", strPath.IndexOf("\") + 1) + 1) & "....."
                    ' Keeps the path up to the second backslash, then the tail that fills the
                    ' rest. For a 70-character D:\Data\...\report.txt with no reserve, the result
                    ' is D:\Data\..... plus the last 42 characters, 55 in all.
                    RetPath = RetPath & strPath.Substring(strPath.Length - BaseIntegers + LessThen60CharCount + RetPath.Length)
                End If
            Else
                RetPath = strPath.Substring(0, 3) & "....." & tmpString.Substring(tmpString.Length - (BaseIntegers - LessThen60CharCount - 8))
            End If

        Catch ex As Exception
            ' Any substring error, such as a path with fewer than two backslashes, returns the
            ' original text.
            RetPath = NowBackupActionStr
        End Try
        Return RetPath
    End Function

#End Region

#Region "Properties"
#Region "Service & tray properties"
    Public Property Backup_SettingRunByNSStart() As Boolean
        Get
            ' Stored as 1 or 0; any other stored value reads as False.
            Return GetSettingValue("SettingRunByNSStart", "0") = "1"
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                SetSettingValue("SettingRunByNSStart", "1")
            Else
                SetSettingValue("SettingRunByNSStart", "0")
            End If
        End Set
    End Property
    Public Property Backup_DBNeedReload() As Boolean
        Get
            ' Kept in the current-user store rather than the settings table. A missing value reads
            ' as False; Backup_DbChanged sets it.
            If GetCurrentUserValue(BACKUP_SETTING, "DBNeedReload", "") = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                SetCurrentUserValue(BACKUP_SETTING, "DBNeedReload", "1")
            Else
                SetCurrentUserValue(BACKUP_SETTING, "DBNeedReload", "0")
            End If
        End Set
    End Property

    Public Property Backup_ChangeRuleTimeO1() As String
        Get
            ' Plain string setting with an empty default; nothing here parses it.
            Return GetSettingValue("ChangeRuleTimeO1", "")
        End Get
        Set(ByVal Value As String)
            SetSettingValue("ChangeRuleTimeO1", Value)
        End Set
    End Property
    Public Property Backup_ChangeRuleTimeO2() As String
        Get
            ' Same pass-through as the first rule-change time, kept under its own key.
            Return GetSettingValue("ChangeRuleTimeO2", "")
        End Get
        Set(ByVal Value As String)
            SetSettingValue("ChangeRuleTimeO2", Value)
        End Set
    End Property

    Public Property Backup_StopNowUpAction() As Boolean
        Get
            Dim SetTemp As String = GetSettingValue(SetStopNowUpAction, "")
            ' A one-shot flag: reading True clears the stored value, so the next read gives False.
            ' It is stored as CStr(True), and setting False stores a text that reads as False.
            If SetTemp = CStr(True) Then
                Backup_StopNowUpAction = True
                SetSettingValue(SetStopNowUpAction, "")
            Else
                Backup_StopNowUpAction = False
            End If
        End Get
        Set(ByVal Value As Boolean)
            SetSettingValue(SetStopNowUpAction, CStr(Value))
        End Set
    End Property

    Public Property Backup_ShowUpdateLogin() As Boolean
        Get
            Dim SetTemp As String = GetSettingValue(SetShowUpdateLogin, "")
            ' A one-shot flag stored as 1 or an empty string; a True read clears it.
            If SetTemp = "1" Then
                Backup_ShowUpdateLogin = True
                SetSettingValue(SetShowUpdateLogin, "")
            Else
                Backup_ShowUpdateLogin = False
            End If
        End Get
        Set(ByVal Value As Boolean)
            SetSettingValue(SetShowUpdateLogin, IIf(Value, "1", ""))
        End Set
    End Property

    Public Property Backup_SpaceUsed() As String
        Get
            ' Pass-through of the stored text, with an empty default.
            Return GetSettingValue(SetSpaceUsed, "")
        End Get
        Set(ByVal Value As String)
            SetSettingValue(SetSpaceUsed, Value)
        End Set
    End Property

    Public Property Backup_UploadToPath() As String
        Get
            Dim tmpstr As String = GetSettingValue(SetUploadToPath, "")
            ' Read once: the stored path is cleared on every read, so a second read returns an
            ' empty string.
            SetSettingValue(SetUploadToPath, "")
            Return tmpstr
        End Get
        Set(ByVal Value As String)
            SetSettingValue(SetUploadToPath, Value)
        End Set
    End Property
#End Region
#End Region

End Class
