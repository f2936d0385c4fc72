' Reads per-user backup progress from the current user's registry, and creates per-user setting
' keys there, under a root path joined with a user id. The four Backup_ totals each open the
' BackupRule and Stat keys, then sum one counter across the rules whose value is "0". Each rule's
' counters sit in a Stat subkey named after the rule. The three Backup_OnProcessing_ properties
' read the Stat\OnProcessingUploadFile subkey and report values only when its isBackup value is
' "1". Registry errors are swallowed, so callers get a default instead of an exception, and every
' property read opens the keys again.
Imports System.Security.Cryptography
Imports Newtonsoft.Json

Partial Public Class PublicFunction

    ''' <summary>
    ''' Returns True when the wizard flag for FunctionName is "1". It also returns True when there
    ''' is no user, or when either key cannot be created or comes back Nothing. It returns False
    ''' when the flag is missing or holds anything else, or when the outer catch is reached.
    ''' CreateSubKey makes the user key and the RegKeyName subkey if they do not exist, so even a
    ''' read leaves them in place.
    ''' </summary>
    Public Function CheckFunctionWizardRunAgain(ByVal RegKeyName As String,
                                                ByVal FunctionName As String,
                                                ByVal userid As String) As Boolean
        CheckFunctionWizardRunAgain = True

        Try

            If Me.USERID_Is_Null = True Then
                CheckFunctionWizardRunAgain = True
                Exit Function
            End If

            Dim MainRegKey As Microsoft.Win32.RegistryKey
            Dim SubRegKey As Microsoft.Win32.RegistryKey


            Try
                ' An empty userid falls back to GetUID, so callers may pass "" to mean the current
                ' user.
                If userid = "" Then
                    MainRegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Me.GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & Me.GetUID, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                Else
                    MainRegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Me.GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & userid, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                End If

            Catch ex As Exception
                CheckFunctionWizardRunAgain = True
                Exit Function
            End Try

            If MainRegKey Is Nothing Then
                CheckFunctionWizardRunAgain = True
                Exit Function
            End If

            Try
                SubRegKey = MainRegKey.CreateSubKey(RegKeyName, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            Catch ex As Exception
                CheckFunctionWizardRunAgain = True
                Exit Function
            End Try
            If SubRegKey Is Nothing Then
                CheckFunctionWizardRunAgain = True
                Exit Function
            End If

            ' The default "" makes a missing value compare unequal to "1". For example, with no
            ' WizardRunAgain_Backup value present, the result is False.
            If SubRegKey.GetValue("WizardRunAgain_" & FunctionName, "") = "1" Then
                CheckFunctionWizardRunAgain = True
                Exit Function
            Else
                CheckFunctionWizardRunAgain = False
            End If

        Catch ex As Exception
            ' This outer catch gives False, the opposite of the True returned by the inner failure
            ' paths.
            CheckFunctionWizardRunAgain = False
        End Try


    End Function

    ''' <summary>
    ''' Creates the key for SettingName under the current user only if opening it returns Nothing or
    ''' throws. An existing key is left untouched, so repeated calls are harmless.
    ''' </summary>
    Public Sub CreateUserRegSetting(ByVal SettingName As String)

        Try

            Dim userid As String = Me.GetUID

            ' Or evaluates both sides, so a Nothing userid or SettingName throws on Trim. The
            ' empty outer catch then ends the sub silently.
            If userid.Trim = "" Or SettingName.Trim = "" Then
                Exit Sub
            End If

            Dim CreatedReg As Boolean = False
            Try
                If Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\" & SettingName, False) Is Nothing Then
                    CreatedReg = True
                End If
            Catch ex As Exception
                CreatedReg = True
            End Try

            If CreatedReg = True Then
                Me.CreateCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\" & SettingName)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sums ProcessedFiles over rules whose value is "0". For example, suppose BackupRule holds
    ''' C:\Data="0" and D:/Pics="1", and Stat\C:_Data has ProcessedFiles=12. Only C:\Data counts, so
    ''' the result is 12.
    ''' </summary>
    Public ReadOnly Property Backup_ProcessedFiles() As Long
        Get
            Backup_ProcessedFiles = 0
            Dim Backup_RuleReg As Microsoft.Win32.RegistryKey = Nothing
            Try
                Backup_RuleReg = Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\BackupRule", False)
            Catch ex As Exception

            End Try

            Dim Backup_StateReg As Microsoft.Win32.RegistryKey = Nothing
            Try
                Backup_StateReg = Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\Stat", False)
            Catch ex As Exception

            End Try

            Try
                ' Either key missing means no progress can be read, so the total is 0 rather than
                ' a partial sum.
                If Backup_RuleReg Is Nothing Or Backup_StateReg Is Nothing Then
                    Backup_ProcessedFiles = 0
                    Exit Property
                End If

                ' Value order does not matter because the result is a plain sum. GetValueNames is
                ' re-read for every index.
                For i As Integer = 0 To Backup_RuleReg.GetValueNames.Length - 1
                    ' Only rules whose stored value equals "0" are counted. Every other value,
                    ' including a missing one, is skipped.
                    If Backup_RuleReg.GetValue(Backup_RuleReg.GetValueNames.GetValue(i)) = "0" Then
                        Try
                            ' A rule's value name with backslashes and slashes made underscores names
                            ' its subkey under Stat, so a rule named "C:\Data" reads Stat\C:_Data.
                            ' If that subkey is missing, or its value cannot be added, the
                            ' exception is swallowed here and the rule adds nothing.
                            Backup_ProcessedFiles += Backup_StateReg.OpenSubKey(Backup_RuleReg.GetValueNames.GetValue(i).ToString.Replace("\", "_").Replace("/", "_")).GetValue("ProcessedFiles", 0)
                        Catch ex As Exception

                        End Try

                    End If
                Next

            Catch ex As Exception
                ' An error outside the per-rule try discards any sum already built and returns 0.
                Backup_ProcessedFiles = 0
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Works like Backup_ProcessedFiles but adds each rule's ProcessedSize. The += sits inside the
    ''' per-rule try, so an overflow on one rule is caught and that rule is skipped while the others
    ''' still add.
    ''' </summary>
    Public ReadOnly Property Backup_ProcessedSize() As Long
        Get
            Backup_ProcessedSize = 0
            Dim Backup_RuleReg As Microsoft.Win32.RegistryKey = Nothing
            Try
                Backup_RuleReg = Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\BackupRule", False)
            Catch ex As Exception

            End Try

            Dim Backup_StateReg As Microsoft.Win32.RegistryKey = Nothing
            Try
                Backup_StateReg = Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\Stat", False)
            Catch ex As Exception

            End Try

            Try
                If Backup_RuleReg Is Nothing Or Backup_StateReg Is Nothing Then
                    Backup_ProcessedSize = 0
                    Exit Property
                End If

                For i As Integer = 0 To Backup_RuleReg.GetValueNames.Length - 1
                    If Backup_RuleReg.GetValue(Backup_RuleReg.GetValueNames.GetValue(i)) = "0" Then
                        Try
                            ' A missing Stat subkey makes OpenSubKey return Nothing, and the call
                            ' on it throws into the empty catch, so that rule adds 0.
                            Backup_ProcessedSize += Backup_StateReg.OpenSubKey(Backup_RuleReg.GetValueNames.GetValue(i).ToString.Replace("\", "_").Replace("/", "_")).GetValue("ProcessedSize", 0)
                        Catch ex As Exception

                        End Try

                    End If
                Next

            Catch ex As Exception
                Backup_ProcessedSize = 0
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Works like Backup_ProcessedFiles but adds each rule's TotalFiles, read from the same Stat
    ''' subkeys.
    ''' </summary>
    Public ReadOnly Property Backup_TotalFiles() As Long
        Get
            Backup_TotalFiles = 0
            Dim Backup_RuleReg As Microsoft.Win32.RegistryKey = Nothing
            Try
                Backup_RuleReg = Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\BackupRule", False)
            Catch ex As Exception

            End Try

            Dim Backup_StateReg As Microsoft.Win32.RegistryKey = Nothing
            Try
                Backup_StateReg = Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\Stat", False)
            Catch ex As Exception

            End Try

            Try
                If Backup_RuleReg Is Nothing Or Backup_StateReg Is Nothing Then
                    Backup_TotalFiles = 0
                    Exit Property
                End If

                For i As Integer = 0 To Backup_RuleReg.GetValueNames.Length - 1
                    If Backup_RuleReg.GetValue(Backup_RuleReg.GetValueNames.GetValue(i)) = "0" Then
                        Try
                            Backup_TotalFiles += Backup_StateReg.OpenSubKey(Backup_RuleReg.GetValueNames.GetValue(i).ToString.Replace("\", "_").Replace("/", "_")).GetValue("TotalFiles", 0)
                        Catch ex As Exception

                        End Try

                    End If
                Next

            Catch ex As Exception
                Backup_TotalFiles = 0
            End Try


        End Get
    End Property

    ''' <summary>
    ''' Works like Backup_ProcessedFiles but adds each rule's TotalSize. Together with
    ''' Backup_ProcessedSize it gives processed and total bytes over the same set of rules.
    ''' </summary>
    Public ReadOnly Property Backup_TotalSize() As Long
        Get
            Backup_TotalSize = 0
            Dim Backup_RuleReg As Microsoft.Win32.RegistryKey = Nothing
            Try
                Backup_RuleReg = Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\BackupRule", False)
            Catch ex As Exception

            End Try

            Dim Backup_StateReg As Microsoft.Win32.RegistryKey = Nothing
            Try
                Backup_StateReg = Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\Stat", False)
            Catch ex As Exception

            End Try

            Try
                If Backup_RuleReg Is Nothing Or Backup_StateReg Is Nothing Then
                    Backup_TotalSize = 0
                    Exit Property
                End If

                For i As Integer = 0 To Backup_RuleReg.GetValueNames.Length - 1
                    If Backup_RuleReg.GetValue(Backup_RuleReg.GetValueNames.GetValue(i)) = "0" Then
                        Try
                            Backup_TotalSize += Backup_StateReg.OpenSubKey(Backup_RuleReg.GetValueNames.GetValue(i).ToString.Replace("\", "_").Replace("/", "_")).GetValue("TotalSize", 0)
                        Catch ex As Exception

                        End Try

                    End If
                Next

            Catch ex As Exception
                Backup_TotalSize = 0
            End Try


        End Get
    End Property

    ''' <summary>
    ''' Returns the name part of FilePath from OnProcessingUploadFile, but only while isBackup is
    ''' "1". Any other flag, or a missing key or value, gives "".
    ''' </summary>
    Public ReadOnly Property Backup_OnProcessing_FileName() As String
        Get
            Try
                If Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\Stat\OnProcessingUploadFile", False).GetValue("isBackup", "") = "1" Then
                    ' The key is opened a second time here, so FilePath is read in its own
                    ' registry access, separate from the isBackup check.
                    Dim FullName As String = Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\Stat\OnProcessingUploadFile", False).GetValue("FilePath", "")
                    Return Me.GetNameFromPath(FullName)
                End If
            Catch ex As Exception
            End Try
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Returns FileSize as a Long when it is numeric, and 0 when the flag is not "1" or the text is
    ''' not numeric.
    ''' </summary>
    Public ReadOnly Property Backup_OnProcessing_FileSize() As Long
        Get
            Try
                If Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\Stat\OnProcessingUploadFile", False).GetValue("isBackup", "") = "1" Then
                    Dim Filesize As String = Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\Stat\OnProcessingUploadFile", False).GetValue("FileSize", "")

                    If IsNumeric(Filesize) Then
                        ' The String is implicitly converted to Long, with fractions rounded. For
                        ' example, "12.7" becomes 13. A value too large for Long throws and falls
                        ' to the catch, which gives 0.
                        Return Filesize
                    Else
                        Return 0
                    End If

                End If
            Catch ex As Exception
            End Try

            Return 0
        End Get

    End Property

    ''' <summary>
    ''' Paired with Backup_OnProcessing_FileSize: it reads ProcessedSize from the same subkey under
    ''' the same isBackup gate and numeric check.
    ''' </summary>
    Public ReadOnly Property Backup_OnProcessing_ProcessedSize() As Long
        Get
            Try
                If Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\Stat\OnProcessingUploadFile", False).GetValue("isBackup", "") = "1" Then
                    Dim ProcessedSize As String = Me.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & Me.GetUID & "\Stat\OnProcessingUploadFile", False).GetValue("ProcessedSize", "")

                    If IsNumeric(ProcessedSize) Then
                        ' The same implicit String-to-Long conversion as FileSize applies here, so
                        ' rounding and overflow behave the same way.
                        Return ProcessedSize
                    Else
                        Return 0
                    End If

                End If
            Catch ex As Exception
            End Try

            Return 0

        End Get

    End Property

End Class
