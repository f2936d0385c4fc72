' Summarizes backup and sync progress from per-user registry data and exposes a few per-user
' settings stored beside it. CountBackupAndSync reads the BackupRule values to split rules into
' sync and backup lists, sums each rule's counters under the Stat key, and adds the file now
' uploading to whichever side its isBackup flag names. It then writes counts, sizes, percentages
' and an estimated finish time into the Info_ members. An upload-speed history kept across calls
' smooths that estimate, and out-of-range results are clamped and raise Backup_GetStat. GetUID
' supplies the per-user part of every registry path and caches its decoded value, and the
' properties read and write single values beneath that path.
Option Strict Off
Option Explicit On

Imports System.Net.WebRequestMethods
Imports System.Web
Imports System.Security.Cryptography
Imports System.Management
Imports Microsoft.VisualBasic
Imports Microsoft.Win32.Registry
Imports System.Text.Encoding
Imports System.Math
Imports System.IO.Directory
Imports System.IO.File
Imports System.Collections
Imports System.Xml.XPath
Imports System.Security
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Public Class PublicFunction

    ''' <summary>
    ''' Most steps sit in their own Try, so one bad registry value skips just that step and the rest
    ''' still run.
    ''' </summary>
    Public Sub CountBackupAndSync() '計算同步和備份
        ' Both lists hold Stat subkey names and are built fresh on each call.
        Dim BackupFileArrList As New ArrayList
        Dim SyncFileArrList As New ArrayList
        Dim SubUserRegKey, SubUserSubKey As Microsoft.Win32.RegistryKey
        SubUserRegKey = Nothing
        Dim SubUserRegNames() As String
        ' Static, so the speed samples survive between calls on the same instance and the
        ' finish-time estimate is a moving average rather than one reading.
        Static BetweenUploadBpsArrList As New ArrayList
        Dim BetweenCount As Integer = 0
        Dim AvgUploadBps As String = ""
        'Backup
        Dim OneBackupPercent As Integer = 0
        Dim TotalFiles As Long = 0
        Dim TotalFolders As Long = 0
        Dim TotalSize As Long = 0
        Dim ProcessedFiles As Long = 0
        Dim WaitFiles As Long = 0
        Dim ProcessedSize As Long = 0
        Dim WaitSize As Long = 0
        Dim WillFinishTime As String = ""
        'Sync
        Dim SyncPercent As Integer = 0
        Dim SyncTotalFiles As Long = 0
        Dim SyncTotalFolders As Long = 0
        Dim SyncTotalSize As Long = 0
        Dim SyncProcessedFiles As Long = 0
        Dim SyncWaitFiles As Long = 0
        Dim SyncProcessedSize As Long = 0
        Dim SyncWaitSize As Long = 0
        Dim SyncWillFinishTime As String = ""
        ' UploadBps is reused in turn: raw backup sample, backup average, raw sync sample, then
        ' sync average.
        Dim UploadBps As Long = 0
        'clear
        If BackupFileArrList Is Nothing Then BackupFileArrList = New ArrayList Else BackupFileArrList.Clear()
        If SyncFileArrList Is Nothing Then SyncFileArrList = New ArrayList Else SyncFileArrList.Clear()
        Dim SubUserRegItemName As String = ""
        Try
            Array.Clear(SubUserRegNames, 0, SubUserRegNames.Length)
        Catch ev As Exception
        End Try
        ' SubUserRegKey was set to Nothing above, so the BackupRule key is always opened here; if
        ' it can't be opened or its names read, the method leaves before touching any Info_
        ' member.
        Try
            If SubUserRegKey Is Nothing Then
                SubUserRegKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupRule", False)
            End If
            SubUserRegNames = SubUserRegKey.GetValueNames
        Catch ex As Exception
            If SubUserRegKey IsNot Nothing Then SubUserRegKey.Close()
            Exit Sub '尚未執行
        End Try
        Try
            ' With no rule names at all nothing below runs, so the Info_ members keep whatever the
            ' previous call stored.
            If SubUserRegNames.Length > 0 Then
                Dim SubUserItemKey As Microsoft.Win32.RegistryKey
                ' Each value name is one rule and its value decides the side: a value of "1" makes
                ' it a sync rule, while "0", empty or missing makes it a backup rule.
                For Each SubUserRegItemName In SubUserRegNames
                    '判斷是否有勾選
                    If SubUserRegKey.GetValue(SubUserRegItemName, "") = "1" Then
                        ' A backslash or slash is a registry path separator, so each rule's counters live
                        ' under a Stat subkey named with "_" in their place. The same name is used
                        ' to open it below.
                        SyncFileArrList.Add(SubUserRegItemName.Replace("\", "_").Replace("/", "_"))
                    Else
                        BackupFileArrList.Add(SubUserRegItemName.Replace("\", "_").Replace("/", "_"))
                    End If
                Next

                '取得速度，區分上傳完成 應小於 清單值
                Try
                    ' Per-rule counters live under Stat, one subkey per rule name, beside the
                    ' UploadBps value and the OnProcessingUploadFile subkey.
                    SubUserSubKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\Stat", False)
                    Try
                        ' UploadBps holds "|"-separated fields and only the first is used, e.g.
                        ' "2048|5" gives 2048. If it can't be read or converted, UploadBps keeps
                        ' 0.
                        UploadBps = (Trim(SubUserSubKey.GetValue("UploadBps", "") & "")).Split("|").GetValue(0)
                    Catch ex As Exception

                    End Try
                    'BetweenUploadBpsArrList
                    Try
                        ' The list is kept across calls and receives one sample here and
                        ' one before the sync totals. The cap keeps at most eleven entries,
                        ' dropping the oldest first.
                        If BetweenUploadBpsArrList.Count > 10 Then
                            BetweenUploadBpsArrList.RemoveAt(0)
                        End If
                        BetweenUploadBpsArrList.Add(UploadBps)
                    Catch ex As Exception

                    End Try
                    ' GetStatus records that some derived value fell outside its range; it is
                    ' passed on to Backup_GetStat at the end.
                    Dim GetStatus As Boolean = False
                    Dim i As Integer = 0
                    Try
                        ' Without backup rules the Else branch zeroes the backup display instead.
                        If BackupFileArrList.Count > 0 Then
                            For i = 0 To BackupFileArrList.Count - 1
                                Try
                                    ' A rule with no Stat subkey yet is skipped; the Finally below
                                    ' sees Nothing and closes nothing.
                                    SubUserItemKey = SubUserSubKey.OpenSubKey(BackupFileArrList(i))
                                    If SubUserItemKey Is Nothing Then Continue For '為空就繼續
                                    Try
                                        ' Each counter has its own Try so one unreadable value
                                        ' drops only that value; GetNumericFromXXX already turns
                                        ' missing or non-numeric text into 0.
                                        TotalFiles = TotalFiles + GetNumericFromXXX(SubUserItemKey.GetValue("TotalFiles", "0"))
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        TotalFolders = TotalFolders + GetNumericFromXXX(SubUserItemKey.GetValue("TotalFolders", "0"))
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        TotalSize = TotalSize + GetNumericFromXXX(SubUserItemKey.GetValue("TotalSize", "0"))
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        ProcessedFiles = ProcessedFiles + GetNumericFromXXX(SubUserItemKey.GetValue("ProcessedFiles", "0"))
                                    Catch ex As Exception
                                    End Try
                                    '等待數
                                    Try
                                        ' Computed from the running totals on every pass, so after
                                        ' the last rule it holds the overall difference; e.g. 120
                                        ' files in total with 90 processed gives 30 waiting. A
                                        ' negative result shows 0 and sets GetStatus.
                                        WaitFiles = TotalFiles - ProcessedFiles
                                        If WaitFiles < 0 Then
                                            GetStatus = True
                                            Info_BackupWaitFiles = 0
                                        Else
                                            Info_BackupWaitFiles = WaitFiles
                                        End If
                                        If ProcessedFiles < 0 Then
                                            GetStatus = True
                                            Info_BackupFinishFiles = 0
                                        Else
                                            Info_BackupFinishFiles = ProcessedFiles
                                        End If
                                    Catch ex As Exception
                                    End Try
                                    ' Not wrapped alone like the counters above, so a failure here
                                    ' drops to the outer Catch and skips WaitSize for this rule
                                    ' while the Finally still closes the key.
                                    ProcessedSize = ProcessedSize + GetNumericFromXXX(SubUserItemKey.GetValue("ProcessedSize", "0"))
                                    WaitSize = TotalSize - ProcessedSize
                                Catch ex As Exception
                                Finally
                                    If SubUserItemKey IsNot Nothing Then SubUserItemKey.Close()

                                End Try
                            Next

                            '紀錄目前傳輸檔案，多加一次，因為可能會出現假象
                            Try
                                ' The in-progress entry counts for backup only when isBackup is
                                ' not "0". Its ProcessedSize is always added, and its FileSize
                                ' only when addTotal is "1".
                                SubUserItemKey = SubUserSubKey.OpenSubKey("OnProcessingUploadFile")
                                If SubUserItemKey Is Nothing Then Exit Try
                                If SubUserItemKey.GetValue("isBackup", "0") = "0" Then Exit Try


                                If SubUserItemKey.GetValue("addTotal", "0") = "1" Then
                                    '之前沒有加總大小，這次加上大小
                                    TotalSize = TotalSize + GetNumericFromXXX(SubUserItemKey.GetValue("FileSize", "0"))
                                Else
                                    '之前有加，下次計算則不能加入
                                End If
                                ProcessedSize = ProcessedSize + GetNumericFromXXX(SubUserItemKey.GetValue("ProcessedSize", "0"))
                            Catch ex As Exception
                            Finally
                                If SubUserItemKey IsNot Nothing Then SubUserItemKey.Close()
                            End Try

                            Try
                                ' The / operator gives a Double that is rounded when stored, e.g.
                                ' 750 of 1000 bytes gives 75. When TotalSize is 0 the conversion
                                ' fails, the Catch swallows it and the percent stays 0.
                                OneBackupPercent = ProcessedSize * 100 / TotalSize
                            Catch ex As Exception
                            End Try
                            ' Clamps the shown percent to 0..100 and sets GetStatus whenever the
                            ' raw value was outside that range.
                            If OneBackupPercent < 0 Then
                                '異常，重新計算
                                GetStatus = True
                                Info_BackupPercent = 0
                            ElseIf OneBackupPercent > 100 Then
                                '異常，重新計算
                                GetStatus = True
                                Info_BackupPercent = 100
                            Else
                                Info_BackupPercent = OneBackupPercent
                            End If

                            '計算剩餘檔案大小
                            WaitSize = TotalSize - ProcessedSize
                            '上傳速度
                            Try '計算剩餘時間
                                ' Averages the stored samples, e.g. 100, 200 and 300 give 600 / 3
                                ' = 200. The average replaces UploadBps only when the sum is
                                ' positive; otherwise the raw reading stays.
                                If BetweenUploadBpsArrList.Count > 0 Then
                                    Dim tmp_AvgSpeedCount As Integer = 0
                                    Dim tmp_AvgSpeed As Long = 0
                                    For i = 0 To BetweenUploadBpsArrList.Count - 1
                                        Try
                                            tmp_AvgSpeed = tmp_AvgSpeed + BetweenUploadBpsArrList(i)
                                        Catch ex As Exception

                                        End Try
                                    Next
                                    If tmp_AvgSpeed > 0 Then
                                        ' The division gives a Double, which is rounded when
                                        ' stored in the Long.
                                        UploadBps = (tmp_AvgSpeed / BetweenUploadBpsArrList.Count)
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                            Try
                                ' Seconds left = WaitSize × 8 / 1000 / UploadBps. For example,
                                ' 1,000,000 bytes at 80 gives 8000 / 80 = 100 seconds, added to
                                ' Now and shown to the minute. A zero speed or nothing left to
                                ' send gives an empty string.
                                If (UploadBps > 0 And WaitSize > 0) Then
                                    Try
                                        WillFinishTime = Format(DateAdd(DateInterval.Second, ((WaitSize * 8) / 1000) / UploadBps, Now), "yyyy/MM/dd HH:mm")

                                    Catch ex As Exception
                                    End Try
                                Else
                                    WillFinishTime = "" '顯示無限期
                                End If
                                ' Stored even when empty, so an earlier estimate is cleared once
                                ' nothing remains or the speed is zero.
                                Info_BackupWillFinishTime = WillFinishTime
                            Catch ex As Exception
                            End Try
                            Try
                                ' These sizes are passed on as computed, without the clamping
                                ' applied to the counts and percent.
                                Info_BackupWaitSize = WaitSize
                                Info_BackupFinishSize = ProcessedSize
                            Catch ex As Exception
                            End Try
                        Else
                            ' No backup rules: every backup figure is reset to zero and the finish
                            ' time cleared.
                            Try
                                Info_BackupWaitSize = 0
                                Info_BackupFinishSize = 0
                                Info_BackupWaitFiles = 0 '剩餘檔案數
                                Info_BackupFinishFiles = 0
                                Info_BackupPercent = 0
                            Catch ex As Exception
                            End Try
                            Info_BackupWillFinishTime = ""

                        End If
                    Catch ex As Exception
                    End Try


                    '以下是統計同步
                    Try
                        SyncPercent = SyncWaitSize * 100 / SyncTotalSize
                    Catch ex As Exception
                    End Try
                    ' Same clamp as for backup: below 0 shows 0, above 100 shows 100, and either
                    ' case sets GetStatus.
                    If SyncPercent < 0 Then
                        '異常，重新計算
                        GetStatus = True
                        Info_SyncPercent = 0
                    ElseIf SyncPercent > 100 Then
                        '異常，重新計算
                        GetStatus = True
                        Info_SyncPercent = 100
                    Else
                        Info_SyncPercent = SyncPercent
                    End If

                    '上傳速度
                    Try
                        ' Re-reading replaces the averaged backup speed with a fresh raw sample,
                        ' which becomes this call's second entry in the history.
                        UploadBps = (Trim(SubUserSubKey.GetValue("UploadBps", "") & "")).Split("|").GetValue(0)
                    Catch ex As Exception

                    End Try
                    'BetweenUploadBpsArrList
                    Try
                        If BetweenUploadBpsArrList.Count > 10 Then
                            BetweenUploadBpsArrList.RemoveAt(0)
                        End If
                        BetweenUploadBpsArrList.Add(UploadBps)
                    Catch ex As Exception

                    End Try

                    Try
                        If SyncFileArrList.Count > 0 Then
                            For i = 0 To SyncFileArrList.Count - 1
                                Try
                                    ' Sums the sync rules' counters the same way the backup loop
                                    ' does.
                                    SubUserItemKey = SubUserSubKey.OpenSubKey(SyncFileArrList(i))
                                    Try
                                        SyncTotalFiles = SyncTotalFiles + GetNumericFromXXX(SubUserItemKey.GetValue("TotalFiles", "0"))
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        SyncTotalFolders = SyncTotalFolders + GetNumericFromXXX(SubUserItemKey.GetValue("TotalFolders", "0"))
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        SyncTotalSize = SyncTotalSize + GetNumericFromXXX(SubUserItemKey.GetValue("TotalSize", "0"))
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        SyncProcessedFiles = SyncProcessedFiles + GetNumericFromXXX(SubUserItemKey.GetValue("ProcessedFiles", "0"))
                                    Catch ex As Exception
                                    End Try
                                    '等待數
                                    Try
                                        ' Running difference as in the backup loop; negative
                                        ' counts show 0 and set GetStatus.
                                        SyncWaitFiles = SyncTotalFiles - SyncProcessedFiles
                                        If SyncWaitFiles < 0 Then
                                            GetStatus = True
                                            Info_SyncWaitFiles = 0
                                        Else
                                            Info_SyncWaitFiles = SyncWaitFiles
                                        End If
                                        If SyncProcessedFiles < 0 Then
                                            GetStatus = True
                                            Info_SyncFinishFiles = 0
                                        Else
                                            Info_SyncFinishFiles = SyncProcessedFiles
                                        End If
                                    Catch ex As Exception
                                    End Try
                                    '上傳完成數
                                    SyncProcessedSize = SyncProcessedSize + GetNumericFromXXX(SubUserItemKey.GetValue("ProcessedSize", "0"))
                                    '等待大小
                                    SyncWaitSize = SyncTotalSize - SyncProcessedSize
                                Catch ex As Exception
                                Finally
                                    If SubUserItemKey IsNot Nothing Then SubUserItemKey.Close()

                                End Try
                            Next

                            '紀錄目前傳輸檔案
                            Try
                                ' Both halves read this same entry, and isBackup sends it to one
                                ' of them: the backup half skips it when the flag is "0", and this
                                ' half uses it only then.
                                SubUserItemKey = SubUserSubKey.OpenSubKey("OnProcessingUploadFile")
                                If SubUserItemKey.GetValue("isBackup", "0") = "0" Then '非備份，是同步
                                    If SubUserItemKey.GetValue("addTotal", "0") = "1" Then
                                        '之前沒有加總大小，這次加上大小
                                        SyncTotalSize = SyncTotalSize + GetNumericFromXXX(SubUserItemKey.GetValue("FileSize", "0"))
                                    Else
                                        '之前有加，下次計算則不能加入
                                    End If
                                    SyncProcessedSize = SyncProcessedSize + GetNumericFromXXX(SubUserItemKey.GetValue("ProcessedSize", "0"))
                                End If
                            Catch ex As Exception
                            Finally
                                If SubUserItemKey IsNot Nothing Then SubUserItemKey.Close()
                            End Try


                            Try
                                ' Same rounding as the backup percent, e.g. 300 of 1200 bytes
                                ' gives 25. If the conversion fails, SyncPercent keeps its earlier
                                ' value.
                                SyncPercent = SyncProcessedSize * 100 / SyncTotalSize
                            Catch ex As Exception
                            End Try
                            If SyncPercent < 0 Then
                                '異常，重新計算
                                GetStatus = True
                                Info_SyncPercent = 0
                            ElseIf SyncPercent > 100 Then
                                '異常，重新計算
                                GetStatus = True
                                Info_SyncPercent = 100
                            Else
                                Info_SyncPercent = SyncPercent
                            End If

                            '計算剩餘檔案大小
                            SyncWaitSize = SyncTotalSize - SyncProcessedSize

                            '上傳速度
                            Try '計算剩餘時間
                                ' Averages the history again, now including the sample taken just
                                ' before the sync totals.
                                If BetweenUploadBpsArrList.Count > 0 Then
                                    Dim tmp_AvgSpeedCount As Integer = 0
                                    Dim tmp_AvgSpeed As Long = 0
                                    For i = 0 To BetweenUploadBpsArrList.Count - 1
                                        Try
                                            tmp_AvgSpeed = tmp_AvgSpeed + BetweenUploadBpsArrList(i)
                                        Catch ex As Exception

                                        End Try
                                    Next
                                    If tmp_AvgSpeed > 0 Then
                                        '上傳速度bps
                                        UploadBps = (tmp_AvgSpeed / BetweenUploadBpsArrList.Count)
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                            Try
                                ' Same estimate as for backup, using the remaining sync bytes;
                                ' e.g. 400,000 bytes at 40 gives 3200 / 40 = 80 seconds.
                                If (UploadBps > 0 And SyncWaitSize > 0) Then
                                    Try
                                        SyncWillFinishTime = Format(DateAdd(DateInterval.Second, ((SyncWaitSize * 8) / 1000) / UploadBps, Now), "yyyy/MM/dd HH:mm")
                                    Catch ex As Exception
                                    End Try
                                Else
                                    SyncWillFinishTime = "" '顯示無限期
                                End If
                                Info_SyncWillFinishTime = SyncWillFinishTime
                            Catch ex As Exception
                            End Try
                        Else
                            ' No sync rules: only the sync counts and percent are reset here.
                            Info_SyncFinishFiles = 0 '上傳完成數
                            Info_SyncPercent = 0  '上傳總進度
                            Info_SyncWaitFiles = 0 '待上傳數

                        End If
                        ' Backup_GetStat is only raised here, never lowered; an out-of-range value
                        ' from either half turns it on.
                        If GetStatus = True Then
                            Backup_GetStat = True
                        End If
                    Catch ex As Exception
                    End Try
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception
        Finally
            ' Both parent keys are closed however the outer Try ends; the per-rule and in-progress
            ' subkeys were closed in their own Finally blocks.
            If SubUserSubKey IsNot Nothing Then SubUserSubKey.Close()
            If SubUserRegKey IsNot Nothing Then SubUserRegKey.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Converts a registry value to Long. Numeric text is rounded by CLng, e.g. "12.6" gives 13,
    ''' and Nothing or non-numeric values give 0, so absent counters add nothing to the totals.
    ''' </summary>
    Private Function GetNumericFromXXX(ByVal inObj) As Long
        If IsNumeric(inObj) Then
            Return CLng(inObj)
        Else
            Return 0
        End If
    End Function

    Public Property GetHardWarePackageChecked() As Boolean
        Get
            ' Checked only when the stored HWPChecked setting converts to the number 1. Any other
            ' number, or a value that doesn't convert, makes the Catch leave False.
            Dim bool As Boolean = False
            Try
                Dim OnlyNumberFileString As Double = GetSettingValue("HWPChecked", "", False) 'G100
                If OnlyNumberFileString = 1 Then
                    bool = True
                Else
                    bool = False
                End If
            Catch ex As Exception
            End Try
            Return bool
        End Get
        Set(value As Boolean)
            ' True is stored as "1"; False stores an empty value rather than "0".
            If value = True Then
                SetSettingValue("HWPChecked", "1", False)
            Else
                SetSettingValue("HWPChecked", "", False)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Holds the USERID value last decoded, compared on each read so that a changed USERID forces
    ''' decoding again.
    ''' </summary>
    Public TempEncryptUID As String
    Public ReadOnly Property GetUID() As String
        Get
            Try
                ' Decodes only when no UID is cached or USERID changed. USERID is split as
                ' prefix:payload. With "Encrypt" the payload is decrypted with GetPC_ID, and with
                ' "Encrypt2" with GetPC_ID2. Either way the result is decrypted a second time. Any
                ' other prefix leaves TempUID as it was.
                If TempUID.Trim = "" Or TempEncryptUID <> USERID Then
                    ' Stored before decrypting, so a failed decryption is not retried on later
                    ' reads unless USERID changes or the cached UID is blank.
                    TempEncryptUID = USERID
                    If TempEncryptUID.Split(":").GetValue(0) = "Encrypt" Then
                        Try
                            TempUID = ObsazaAES_StringDecrypt(ObsazaAES_StringDecrypt(TempEncryptUID.Split(":").GetValue(1), GetPC_ID), "")
                        Catch ex As Exception

                        End Try
                    End If
                    If TempEncryptUID.Split(":").GetValue(0) = "Encrypt2" Then
                        Try
                            TempUID = ObsazaAES_StringDecrypt(ObsazaAES_StringDecrypt(TempEncryptUID.Split(":").GetValue(1), GetPC_ID2), "") 'v9x之後加入MAC
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Catch ex As Exception

            End Try
            Return TempUID
        End Get
    End Property
    Public Property Backup_PathUserAddFromMouseRight() As String
        Get
            Dim tmp As String = ""
            Try
                ' Opens HKCU directly with the path from GetRealProductCurrentUserRegPath. If
                ' BackupSetting is missing, OpenSubKey returns Nothing, the call on it throws, and
                ' the Catch returns an empty string.
                tmp = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupSetting", True).GetValue("PathUserAddFromMouseRight", "")
            Catch ex As Exception

            End Try
            Try
                Microsoft.Win32.Registry.CurrentUser.OpenSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupSetting", True).GetValue("PathUserAddFromMouseRight", "")
            Catch ex As Exception

            End Try
            Return tmp
        End Get
        Set(ByVal value As String)
            Try
                ' The setter opens the same key writable; when the key is missing, the write is
                ' skipped without error.
                Microsoft.Win32.Registry.CurrentUser.OpenSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID & "\BackupSetting", True).SetValue("PathUserAddFromMouseRight", value)
            Catch ex As Exception

            End Try
        End Set
    End Property

    '20150607
    Public Property StatusShowNumber_Backup() As Integer
        Get
            ' A missing NumberOfFiles reads as the default "0", so 0 is returned; only a stored
            ' non-numeric value falls back to 10. Exceptions from the registry calls are not
            ' caught here and reach the caller.
            Dim str As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\RecentBackupFiles", False).GetValue("NumberOfFiles", "0") 'G100
            If IsNumeric(str) Then
                Return CInt(str)
            Else
                Return CInt("10")
            End If
        End Get
        Set(value As Integer)
            ' Stored as a string, the form the getter parses.
            OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\RecentBackupFiles", True).SetValue("NumberOfFiles", CStr(value))
        End Set
    End Property
    '20150607
    Public Property StatusShowNumber_Sync() As Integer
        Get
            ' Same rules as StatusShowNumber_Backup, using the RecentSyncFiles key.
            Dim str As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\RecentSyncFiles", False).GetValue("NumberOfFiles", "0") 'G100
            If IsNumeric(str) Then
                Return CInt(str)
            Else
                Return CInt("10")
            End If
        End Get
        Set(value As Integer)
            OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\RecentSyncFiles", True).SetValue("NumberOfFiles", CStr(value))
        End Set
    End Property
    Public Property Backup_FirstRun() As Integer
        Get
            ' A missing value reads as 0, while a stored non-numeric value reads as 999.
            Dim str As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("BackupFirstRun", "0") 'G100
            If IsNumeric(str) Then
                Return CInt(str)
            Else
                Return CInt("999")
            End If
        End Get
        Set(value As Integer)
            OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("BackupFirstRun", CStr(value))
        End Set
    End Property
    Public Property Backup_LastBackupPCCount() As Integer
        Get
            ' A missing value reads as 0, while a stored non-numeric value reads as -1.
            Dim str As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("LastBackupPCCount", "0") 'G100
            If IsNumeric(str) Then
                Return CInt(str)
            Else
                Return CInt("-1")
            End If
        End Get
        Set(value As Integer)
            OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue("LastBackupPCCount", CStr(value))
        End Set
    End Property
    Public ReadOnly Property Backup_BackupPcOverLimit() As Boolean
        Get
            Dim str As Boolean
            Try
                ' True only when PCOverLimit is exactly "1"; if the key can't be read, the Catch
                ' leaves the Boolean at its default False.
                If OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue("PCOverLimit", "0") = "1" Then
                    str = True
                Else
                    str = False
                End If
            Catch ex As Exception

            End Try

            Return str
        End Get
    End Property

End Class
