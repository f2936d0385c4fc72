' Persists per-user backup settings and reads live backup status as values in the current user's
' registry, under a fixed prefix plus GetUID and then a subkey such as BackupSetting, Business or
' Stat. Boolean options are stored as text, and only "1" reads back as true, so a missing value,
' an empty string and "0" all mean false. Nearly every accessor swallows exceptions: getters fall
' back to a default and setters silently do nothing, so a failed write only shows when the value
' is read again. The two business-folder rule methods work as a pair: GetRule lists rule subkeys
' as "name:", and AddRule splits keys in that form back at the colon before rewriting each rule's
' sync flag.
Imports Microsoft.Win32

Partial Public Class PublicFunction


#Region "BackupSetting"

#Region "Schedule"
    ''' <summary>
    ''' Under BackupSetting, true is written as "1" and false as an empty string rather than "0".
    ''' The getter's Catch also returns false, so an unreadable key looks the same as the option
    ''' being off.
    ''' </summary>
    Public Property HideBackupOverlayIcon() As Boolean
        Get
            Try
                If (OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", False).GetValue("HideBackupOverlayIcon", "") = "1") Then Return True
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", True).SetValue("HideBackupOverlayIcon", IIf(value, "1", ""))
            Catch ex As Exception
            End Try
        End Set
    End Property

#Region "ShowBackupPopUP"
    ''' <summary>
    ''' Uses the same "1" or empty-string convention as HideBackupOverlayIcon, and so do the two
    ''' flags after it, which differ only in the value name.
    ''' </summary>
    Public Property ShowBackupPopUP_ItemFinish() As Boolean
        Get
            Try
                If (OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", False).GetValue("ShowBackupPopUP_ItemFinish", "") = "1") Then Return True
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", True).SetValue("ShowBackupPopUP_ItemFinish", IIf(value, "1", ""))
            Catch ex As Exception
            End Try
        End Set
    End Property
    Public Property ShowBackupPopUP_Schedule() As Boolean
        Get
            Try
                If (OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", False).GetValue("ShowBackupPopUP_Schedule", "") = "1") Then Return True
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", True).SetValue("ShowBackupPopUP_Schedule", IIf(value, "1", ""))
            Catch ex As Exception
            End Try
        End Set
    End Property
    Public Property ShowBackupPopUP_NoBackup() As Boolean
        Get
            Try
                If (OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", False).GetValue("ShowBackupPopUP_NoBackup", "") = "1") Then Return True
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", True).SetValue("ShowBackupPopUP_NoBackup", IIf(value, "1", ""))
            Catch ex As Exception
            End Try
        End Set
    End Property
    Public Property ShowBackupPopUP_NoBackupDays() As Integer
        Get
            Try
                ' A missing value reads back as "" and fails IsNumeric, so the 7-day default
                ' applies. Only an exception inside the Try yields 0.
                Dim strtemp As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", False).GetValue("ShowBackupPopUP_NoBackupDays", "")
                If (IsNumeric(strtemp)) Then
                    ' CInt rounds rather than truncates, so a stored "3.6" comes back as 4.
                    ' Numeric text too large for an Integer makes CInt throw, and the Catch then
                    ' returns 0.
                    Return CInt(strtemp)
                End If
                Return 7
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                ' Stored as text, so the getter's IsNumeric check accepts it on the next read.
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", True).SetValue("ShowBackupPopUP_NoBackupDays", CStr(value))
            Catch ex As Exception
            End Try
        End Set
    End Property
#End Region
    Public Property Schedule_BackupDay() As String
        Get
            ' Unlike its neighbours, this getter has no Try, so a failure opening or reading the
            ' key reaches the caller as an exception. A missing value gives "".
            Return OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", False).GetValue("BackupDay", "")
        End Get
        Set(ByVal value As String)
            Try
                ' Stored exactly as given, with no check on its format.
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", True).SetValue("BackupDay", value)
            Catch ex As Exception
            End Try
        End Set
    End Property
    Public Property Schedule_BackupStartTime() As String
        Get
            ' No Try here either. Only the first two colon-separated parts are checked, so "08:30"
            ' and "08:30:15" are returned unchanged, while "0830", "ab:30" and ":30" fall back to
            ' "00:00".
            Dim strtemp As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", False).GetValue("BackupStartTime", "00:00")

            If strtemp.Split(CChar(":")).Length > 1 Then
                If IsNumeric(strtemp.Split(CChar(":")).GetValue(0)) And IsNumeric(strtemp.Split(CChar(":")).GetValue(1)) Then
                    Return strtemp
                Else
                    Return "00:00"
                End If
            Else
                Return "00:00"
            End If

        End Get
        Set(ByVal value As String)
            Try
                ' The setter does not validate, so a malformed time is stored as given and is only
                ' replaced by "00:00" when read back.
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", True).SetValue("BackupStartTime", value)
            Catch ex As Exception
            End Try
        End Set
    End Property
    Public Property Schedule_BackupStopTime() As String
        Get
            ' Applies the same check as Schedule_BackupStartTime. Neither the range nor the length
            ' of each part is tested, so "25:99" is returned as it is.
            Dim strtemp As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", False).GetValue("BackupStopTime", "00:00")

            If strtemp.Split(CChar(":")).Length > 1 Then
                If IsNumeric(strtemp.Split(CChar(":")).GetValue(0)) And IsNumeric(strtemp.Split(CChar(":")).GetValue(1)) Then
                    Return strtemp
                Else
                    Return "00:00"
                End If
            Else
                Return "00:00"
            End If

        End Get
        Set(ByVal value As String)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting", True).SetValue("BackupStopTime", value)
            Catch ex As Exception
            End Try
        End Set
    End Property
#End Region

#Region "BusinessFolder"
    ''' <summary>
    ''' Lists every subkey under Business\Rule, each name followed by ":", which is the form
    ''' BusinessFolder_SelectiveBusinessFolder_AddRule splits at the colon. Errors leave the list
    ''' partly filled or empty instead of throwing.
    ''' </summary>
    Public Function BusinessFolder_SelectiveSync_GetRule() As ArrayList
        Dim ArrRes As New ArrayList
        Dim rkey As Microsoft.Win32.RegistryKey
        Dim rkey_child As Microsoft.Win32.RegistryKey
        Try
            ' CreateSubKey opens the Rule key and creates it if absent, so an account with no
            ' rules gets an empty list. This path is built with GetRealProductCurrentUserRegPath
            ' directly rather than through OpenCurrentUserReg.
            rkey = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") + GetUID + "\BackupSetting\Business\Rule", RegistryKeyPermissionCheck.ReadWriteSubTree)
            Dim rname() As String = rkey.GetSubKeyNames
            Dim nItem As String
            For Each nItem In rname
                Try
                    ' The name is added before its subkey is opened, so a rule whose subkey cannot
                    ' be opened is still listed.
                    ArrRes.Add(nItem & ":")
                    rkey_child = rkey.OpenSubKey(nItem, True)
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
        rkey = Nothing
        Return ArrRes
    End Function
    ''' <summary>
    ''' Returns False without touching the registry when the list is Nothing or empty. It returns
    ''' True once at least one rule has been written.
    ''' </summary>
    Public Function BusinessFolder_SelectiveBusinessFolder_AddRule(ByRef RuleString As SortedList) As Boolean
        BusinessFolder_SelectiveBusinessFolder_AddRule = False
        If RuleString Is Nothing Then Exit Function
        If RuleString.Count = 0 Then Exit Function
        Dim rkey As Microsoft.Win32.RegistryKey

        ' This call is outside any Try, so a failure to open or create the Rule key throws to the
        ' caller instead of returning False.
        rkey = Registry.CurrentUser.CreateSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") + GetUID + "\BackupSetting\Business\Rule\", RegistryKeyPermissionCheck.ReadWriteSubTree)
        Dim intI As Integer
        Dim rname() As String = rkey.GetSubKeyNames
        ' First blanks UnSyncBusinessRule on every existing rule. A rule absent from RuleString
        ' therefore ends up with "" instead of keeping its old "0" or "1", and its subkey is not
        ' deleted.
        For intI = 0 To rname.Length - 1

            Try
                rkey.OpenSubKey(rname(intI), True).SetValue("UnSyncBusinessRule", "")
            Catch ex As Exception
            End Try

        Next
        For intI = 0 To RuleString.Count - 1
            Try
                ' Each key is cut at its first colon to name the subkey, which is created if it is
                ' new. The flag is inverted: key "Sales:" with True sets Sales\UnSyncBusinessRule
                ' to "0", and with False sets it to "1". A value CBool cannot convert throws, and
                ' that entry is skipped.
                If CBool(RuleString.Item(RuleString.GetKey(intI))) = True Then
                    rkey.CreateSubKey(RuleString.GetKey(intI).ToString.Split(CChar(":"))(0), RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("UnSyncBusinessRule", "0")
                Else
                    rkey.CreateSubKey(RuleString.GetKey(intI).ToString.Split(CChar(":"))(0), RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("UnSyncBusinessRule", "1")
                End If
                BusinessFolder_SelectiveBusinessFolder_AddRule = True
            Catch ex As Exception
            End Try

        Next
        rkey = Nothing
    End Function

    ''' <summary>
    ''' Unlike the BackupSetting flags, false is stored here as "0". Reading still treats any value
    ''' other than "1" as false.
    ''' </summary>
    Public Property Business_BusinessFolderEnabled() As Boolean
        Get
            Try
                Dim strtemp As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting\Business", False).GetValue("MyBusinessFolderEnabled", "")
                If (strtemp = "1") Then Return True
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                If value Then
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting\Business", True).SetValue("MyBusinessFolderEnabled", "1")
                Else
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting\Business", True).SetValue("MyBusinessFolderEnabled", "0")
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Writes the same IsBusiness value, directly under the account key, that
    ''' Business_RegAccountIsBusiness reads, using "1" and "0". This property has no getter.
    ''' </summary>
    Public WriteOnly Property Business_IsBusinessAccount() As Boolean
        Set(ByVal value As Boolean)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID, True).SetValue("IsBusiness", IIf(value, "1", "0"))
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' A fixed address that is not read from the registry.
    ''' </summary>
    Public ReadOnly Property Business_UrlResetPassword() As String
        Get
            Return "https://service.webstorage.example/member/modify/?pg=updpswd"
        End Get
    End Property
    Public Property Business_BusinessFolderPath() As String
        Get
            Dim strres As String
            Try
                ' With no GetUID, Exit Property leaves the result as Nothing rather than the ""
                ' that the Catch returns for other failures.
                If String.IsNullOrEmpty(GetUID) Then Exit Property
                strres = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting\Business", False).GetValue("MyBusinessFolderPath", "")
                Try
                    If String.IsNullOrEmpty(strres) Then
                        ' A missing path is replaced by the local default and written back through
                        ' the setter, so later reads find it stored.
                        strres = GetPrivateClientLocalBusinessDefaultPath()
                        Business_BusinessFolderPath = strres
                    End If
                Catch ex As Exception
                End Try
                ' A trailing backslash is added to any non-blank path, so "D:\Biz" is returned as
                ' "D:\Biz\". If the default path came back as Nothing, Trim throws and the Catch
                ' returns "".
                If strres.Trim.Length > 0 And Not strres.EndsWith("\") Then
                    strres &= "\"
                End If
                ' Replace works in one pass over non-overlapping pairs, so four backslashes in a
                ' row become two, not one. A network path keeps its leading "\\".
                strres = If(strres.StartsWith("\\"), "\", "") & strres.Replace("\\", "\")
                Return strres
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)

            Try
                If String.IsNullOrEmpty(GetUID) Then Exit Property
                ' Applies the same backslash collapsing as the getter but adds no trailing
                ' separator; the getter adds that on read. A value of Nothing makes StartsWith
                ' throw, and the write is skipped.
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting\Business", True).SetValue("MyBusinessFolderPath", If(value.StartsWith("\\"), "\", "") & value.Replace("\\", "\"))
            Catch ex As Exception
            End Try
        End Set
    End Property
    Public Property Business_RegAccountIsBusiness() As Boolean
        Get
            Try
                ' Any value other than "1", including a missing one, reads as false.
                Dim strres As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID, False).GetValue("IsBusiness", "")
                Return (strres = "1")
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                If value Then
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID, True).SetValue("IsBusiness", "1")
                Else
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID, True).SetValue("IsBusiness", "0")
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property
    Public Property Business_RuleChangeSeq() As String
        Get
            Try


                ' Stored and returned as opaque text. The property does no parsing or comparison.
                Dim strres As String = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting\Business", False).GetValue("RuleChangeSeq", "")
                Return strres
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\BackupSetting\Business", True).SetValue("RuleChangeSeq", value)
            Catch ex As Exception
            End Try
        End Set
    End Property

#End Region

#End Region

#Region "OmniStore BackupState"
#Region "Sync_CloudFolder_State"
    Public ReadOnly Property BackupState_BackupEventStatus() As Integer
        Get
            Try
                Dim strtemp As String = ""
                Dim strVocationalDetail As String = ""
                ' A missing value defaults to "0", and non-numeric text also becomes 0. The string
                ' variable only holds the converted number until the final CInt.
                strtemp = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\Stat", False).GetValue("BackupEventStatus", "0")
                If IsNumeric(strtemp) Then
                    strVocationalDetail = CInt(strtemp)
                Else
                    strVocationalDetail = 0
                End If
                Return CInt(strVocationalDetail)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public ReadOnly Property BackupState_BackupScanStatus() As Integer
        Get
            Try
                Dim strtemp As String = ""
                Dim strVocationalDetail As String = ""
                ' Same as BackupState_BackupEventStatus, except that the missing-value default is
                ' the integer 0 instead of the text "0", which gives the same result.
                strtemp = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\Stat", False).GetValue("BackupScanStatus", 0)
                If IsNumeric(strtemp) Then
                    strVocationalDetail = CInt(strtemp)
                Else
                    strVocationalDetail = 0
                End If
                Return CInt(strVocationalDetail)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public ReadOnly Property BackupState_OnProcessingBackupFile() As String
        Get
            Try
                ' FilePath, FileSize and ProcessedSize all come from the one
                ' OnProcessingBackupFile key, so the three properties describe the same entry. A
                ' missing key or value gives "" or 0.
                Return OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\File\OnProcessingBackupFile", False).GetValue("FilePath", "")
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property
    Public ReadOnly Property BackupState_OnProcessingBackupFileSize() As Long
        Get
            Try
                ' CLng fails on non-numeric text, and the Catch turns that into 0, so a malformed
                ' size cannot be told apart from a stored 0.
                Return CLng(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\File\OnProcessingBackupFile", False).GetValue("FileSize", 0))
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public ReadOnly Property BackupState_OnProcessingBackupFileProcessedSize() As Long
        Get
            Try
                Return CLng(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\File\OnProcessingBackupFile", False).GetValue("ProcessedSize", 0))
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Public ReadOnly Property BackupState_NoBackupCountDown() As Long
        Get
            Try
                ' A missing value gives -1, but any exception returns 0, which cannot be told
                ' apart from a stored 0.
                Return CLng(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\Stat", False).GetValue("NoBackupCountDown", -1))
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public ReadOnly Property BackupState_RuleProcessedSize(ByVal rule As String) As Long
        Get
            ' Both kinds of slash become underscores, so the rule maps to a single subkey under
            ' Stat instead of a nested path. For example, "C:\Docs/a" is read from Stat\C:_Docs_a.
            Try
                'rule 有可能是檔案為單位
                Return CLng(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\Stat\" + rule.Replace("\", "_").Replace("/", "_"), False).GetValue("ProcessedSize", 0))
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public ReadOnly Property BackupState_RuleTotalSize(ByVal rule As String) As Long
        Get
            ' Reads the same flattened subkey as BackupState_RuleProcessedSize, so one rule's
            ' total and processed sizes come from one key. Both return 0 when that key or value is
            ' missing.
            Try
                'rule 有可能是檔案為單位
                Return CLng(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" + GetUID + "\Stat\" + rule.Replace("\", "_").Replace("/", "_"), False).GetValue("TotalSize", 0))
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
#End Region
#End Region
End Class
