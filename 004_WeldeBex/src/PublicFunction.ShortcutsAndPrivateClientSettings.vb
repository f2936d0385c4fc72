' Removes shortcuts from the user's Explorer Links folder and reads branding settings for a
' private-cloud or home-cloud client. The two deletion methods build the Links path from the user
' profile. They then delete fixed names, the product name and names read from hyphenated .resx
' files in the LANGUAGE folder, swallowing each failure. GetPrivateClientSetting fills a shared
' StringDictionary from HomeCloud.resx or PrivateCloud.resx on first use. The GetPrivateClient
' wrappers turn its YES/NO strings into Booleans, each with its own default.
' GetPrivateClientForgotPwdEnable instead asks a server for its version and compares it with
' 1.9.5.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Net
Imports weldeBex.UploadFunction
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices

Partial Public Class PublicFunction

    ''' <summary>
    ''' Product name whose .lnk file both deletion methods remove from the Links folder.
    ''' </summary>
    Private strProductFullName As String


    ''' <summary>
    ''' Edit-control message that sets cue-banner (placeholder) text; SetTextboxTipText sends it.
    ''' </summary>
    Private Const EM_SETCUEBANNER As Int32 = &H1501


    Public Sub DeleteExplorerShortcut2()
        Dim strDesktop As String = ""
        Dim strDesktopRoaming As String = ""
        strDesktop = System.IO.Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.Personal)) & "\Links\"
        strDesktopRoaming = System.IO.Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.Personal)) & "\Links\"

        ' Load HashTable
        Dim IsPrivateClient As Boolean = False
        ' These locals shadow any class-level flags of the same name, so this method decides the
        ' client type only from which .resx file exists.
        Dim IsHomeCloud As Boolean = False

        Dim Lang_HashTable As New Hashtable


        ' PrivateCloud.resx is checked first; if both files exist, the client is treated as
        ' private cloud, not home cloud.
        If System.IO.File.Exists(WorkFolder & "\LANGUAGE\PrivateCloud.resx") Then
            IsPrivateClient = True
        ElseIf System.IO.File.Exists(WorkFolder & "\LANGUAGE\HomeCloud.resx") Then
            IsPrivateClient = True
            IsHomeCloud = True
        End If

        Try
            If IsPrivateClient Then
                Dim rsxr As Resources.ResXResourceReader
                If IsHomeCloud Then
                    rsxr = New Resources.ResXResourceReader(WorkFolder & "\Language\HomeCloud.resx")
                Else
                    rsxr = New Resources.ResXResourceReader(WorkFolder & "\Language\PrivateCloud.resx")
                End If
                Dim d As DictionaryEntry
                For Each d In rsxr
                    Try
                        Dim strKey As String = d.Key
                        ' Each entry is normalised before it is stored; an entry whose value is
                        ' Nothing or not a string fails here or on the cast and is skipped by the
                        ' inner Catch.
                        strKey = strKey.Trim.Replace(vbCrLf, "")
                        Dim strText As String = d.Value
                        strText = strText.Trim()
                        While strText.EndsWith(vbCrLf)
                            strText = strText.Substring(0, strText.Length - 1)
                        End While

                        ' Hashtable.Add throws on a repeated key, and the inner Catch skips it, so
                        ' the first occurrence of a key wins.
                        Lang_HashTable.Add(strKey, strText)
                    Catch ex As Exception

                    End Try
                Next
                rsxr.Close()
                rsxr = Nothing
            End If

            ' The table stays empty for a client with neither resx file, so the localised
            ' shortcuts are skipped for that client.
            If Lang_HashTable.ContainsKey("MyTeamFolderName") Then
                Try
                    ' File.Delete does not throw when the file is absent, so these Catch blocks
                    ' only absorb errors such as a locked file or a missing Links folder.
                    File.Delete(strDesktop & Lang_HashTable.Item("MyTeamFolderName") & ".lnk")
                Catch ex As Exception
                End Try
                Try
                    File.Delete(strDesktopRoaming & Lang_HashTable.Item("MyTeamFolderName") & ".lnk")
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try

        Try
            Try
                File.Delete(strDesktop & "Project Space" & ".lnk")
            Catch ex As Exception
            End Try

            Try
                File.Delete(strDesktopRoaming & "Project Space" & ".lnk")
            Catch ex As Exception
            End Try
            If Lang_HashTable.ContainsKey("project_space_file_explorer") Then
                Try
                    File.Delete(strDesktop & Lang_HashTable.Item("project_space_file_explorer") & ".lnk")
                Catch ex As Exception
                End Try
                Try
                    File.Delete(strDesktopRoaming & Lang_HashTable.Item("project_space_file_explorer") & ".lnk")
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try


        ' The registry key may name a differently branded product whose shortcut also has to go.
        Try
            ' Guest version / YoStore version
            Dim regkey As Microsoft.Win32.RegistryKey
            ' If the subkey is absent, OpenSubKey returns Nothing and the next line throws; the
            ' outer Catch then skips this whole step.
            regkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\"))
            Dim strRealProductName As String = regkey.GetValue("SDFullName", "")
            If strRealProductName <> "" Then
                Try
                    File.Delete(strDesktop & strRealProductName & ".lnk")
                Catch ex As Exception
                End Try
                Try
                    File.Delete(strDesktopRoaming & strRealProductName & ".lnk")
                Catch ex As Exception
                End Try
            End If
            regkey.Close()
            regkey = Nothing
        Catch ex As Exception
        End Try

        ' Both deletions share one Try, so if the first throws, the second is not attempted.
        If IsPrivateClient = False Then
            Try
                ' Collaboration Folder
                File.Delete(strDesktop & "Collaboration Folder" & ".lnk")
                File.Delete(strDesktopRoaming & "Collaboration Folder" & ".lnk")
            Catch ex As Exception
            End Try
            Try
                File.Delete(strDesktop & "MySyncFolder" & ".lnk")
                File.Delete(strDesktopRoaming & "MySyncFolder" & ".lnk")
            Catch ex As Exception
            End Try
        End If

        Try
            File.Delete(strDesktop & strProductFullName & ".lnk")
            File.Delete(strDesktopRoaming & strProductFullName & ".lnk")
        Catch ex As Exception
        End Try

        Try
            ' read folder , get all other language.
            Dim FilePaths As String()
            ' Throws if the LANGUAGE folder is missing, which ends the scan through the outer
            ' Catch.
            FilePaths = Directory.GetFiles(WorkFolder & "\LANGUAGE")
            If FilePaths.Length > 0 Then
                For i As Integer = 0 To FilePaths.Length - 1
                    Dim filepath As String = FilePaths(i)
                    ' Tests the full path rather than the file name, so a hyphen anywhere after
                    ' the first character selects the file. Culture-specific files such as
                    ' Strings.de-DE.resx match this way.
                    If filepath.IndexOf("-") > 0 Then
                        ' use resource reader.
                        Dim rsxr As Resources.ResXResourceReader

                        If System.IO.File.Exists(filepath) Then
                            Try

                                rsxr = New Resources.ResXResourceReader(filepath)
                                Try
                                    Dim d As DictionaryEntry

                                    ' Entries are matched on exact key text. An exception from any
                                    ' Delete ends the loop for this file only, because the inner
                                    ' Catch sits inside the per-file Try.
                                    For Each d In rsxr
                                        If d.Key = "FormGetAccount_Label_Title" Then
                                            ' Home-cloud clients keep the shortcut named after the
                                            ' account-form title; only the other two keys are
                                            ' removed for them.
                                            If IsHomeCloud = False Then
                                                File.Delete(strDesktop & d.Value & ".lnk")
                                                File.Delete(strDesktopRoaming & d.Value & ".lnk")

                                                ' The trimmed value is also deleted, to cover
                                                ' translations padded with spaces or line breaks;
                                                ' for a value without padding this repeats the
                                                ' previous Delete harmlessly.
                                                File.Delete(strDesktop & d.Value.ToString.Trim & ".lnk")
                                                File.Delete(strDesktopRoaming & d.Value.ToString.Trim & ".lnk")
                                            End If
                                        ElseIf d.Key = "collaboration_folder_file_explorer" Then
                                            File.Delete(strDesktop & d.Value & ".lnk")
                                            File.Delete(strDesktopRoaming & d.Value & ".lnk")

                                            File.Delete(strDesktop & d.Value.ToString.Trim & ".lnk")
                                            File.Delete(strDesktopRoaming & d.Value.ToString.Trim & ".lnk")
                                        ElseIf d.Key = "team_folder_file_explorer" Then
                                            File.Delete(strDesktop & d.Value & ".lnk")
                                            File.Delete(strDesktopRoaming & d.Value & ".lnk")

                                            File.Delete(strDesktop & d.Value.ToString.Trim & ".lnk")
                                            File.Delete(strDesktopRoaming & d.Value.ToString.Trim & ".lnk")
                                        End If
                                    Next

                                Catch ex As Exception
                                End Try
                                ' Close runs even after an enumeration error, because the inner
                                ' Catch returns control here.
                                rsxr.Close()

                            Catch ex As Exception

                            End Try
                        End If
                        rsxr = Nothing

                    End If
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Unlike DeleteExplorerShortcut2, this relies on the class-level client flags and does not
    ''' read the private-cloud resx or the registry. It matches the keys collaboration_folder and
    ''' team_folder and deletes only untrimmed values.
    ''' </summary>
    Public Sub DeleteExplorerShortcut()
        Dim strDesktop As String = ""
        Dim strDesktopRoaming As String = ""
        strDesktop = System.IO.Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.Personal)) & "\Links\"
        strDesktopRoaming = System.IO.Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.Personal)) & "\Links\"

        ' The default folder shortcuts are removed only for the standard client; private and
        ' home-cloud clients keep theirs.
        If IsPrivateClient = False And HomeCloud_IsHomeCloud = False Then
            Try
                ' Collaboration Folder
                File.Delete(strDesktop & "Collaboration Folder" & ".lnk")
                File.Delete(strDesktopRoaming & "Collaboration Folder" & ".lnk")
            Catch ex As Exception
            End Try
            Try
                File.Delete(strDesktop & "MySyncFolder" & ".lnk")
                File.Delete(strDesktopRoaming & "MySyncFolder" & ".lnk")
            Catch ex As Exception
            End Try
        End If

        Try
            File.Delete(strDesktop & strProductFullName & ".lnk")
            File.Delete(strDesktopRoaming & strProductFullName & ".lnk")
        Catch ex As Exception
        End Try

        Try
            ' read folder , get all other language.
            Dim FilePaths As String()
            FilePaths = Directory.GetFiles(WorkFolder & "\LANGUAGE")
            If FilePaths.Length > 0 Then
                For i As Integer = 0 To FilePaths.Length - 1
                    Dim filepath As String = FilePaths(i)
                    If filepath.IndexOf("-") > 0 Then
                        ' use resource reader.
                        Dim rsxr As Resources.ResXResourceReader

                        If System.IO.File.Exists(filepath) Then
                            Try

                                rsxr = New Resources.ResXResourceReader(filepath)
                                Try
                                    Dim d As DictionaryEntry

                                    For Each d In rsxr
                                        ' The FormGetAccount_Label_Title shortcut is deleted for
                                        ' every client type here, with no home-cloud exception.
                                        If d.Key = "FormGetAccount_Label_Title" Then
                                            File.Delete(strDesktop & d.Value & ".lnk")
                                            File.Delete(strDesktopRoaming & d.Value & ".lnk")
                                        ElseIf d.Key = "collaboration_folder" Then
                                            File.Delete(strDesktop & d.Value & ".lnk")
                                            File.Delete(strDesktopRoaming & d.Value & ".lnk")
                                        ElseIf d.Key = "team_folder" Then
                                            File.Delete(strDesktop & d.Value & ".lnk")
                                            File.Delete(strDesktopRoaming & d.Value & ".lnk")
                                        End If
                                    Next

                                Catch ex As Exception
                                End Try
                                rsxr.Close()

                            Catch ex As Exception

                            End Try
                        End If
                        rsxr = Nothing

                    End If
                Next
            End If

        Catch ex As Exception

        End Try


    End Sub

    Public Sub SetTextboxTipText(ByRef txb As TextBox, ByVal Tip As String)
        ' The tip is encoded as UTF-16 with an appended null terminator, the string format the
        ' edit control expects. A wParam of zero hides the cue text once the box has focus.
        SendMessage(txb.Handle, EM_SETCUEBANNER, IntPtr.Zero, System.Text.Encoding.Unicode.GetBytes(Tip & vbNullChar))
    End Sub


    ''' <summary>
    ''' Fixed at 30 seconds; nothing here reads a setting to change it.
    ''' </summary>
    Public ReadOnly Property AP_AutologinTimerSec() As Integer
        Get
            Dim timerSec As Integer = 30

            Return timerSec
        End Get
    End Property
    ''' <summary>
    ''' Cache shared by every GetPrivateClient getter. StringDictionary stores keys in lower case,
    ''' so lookups ignore key case.
    ''' </summary>
    Dim PrivateClientSetting As System.Collections.Specialized.StringDictionary
    Private Function GetPrivateClientSetting(ByVal KeyStr As String) As String
        Dim strResult As String = ""
        ' The dictionary is created lazily, so the first getter call pays for reading the resx
        ' file.
        If PrivateClientSetting Is Nothing Then PrivateClientSetting = New System.Collections.Specialized.StringDictionary

        Dim bNeedLoadStringList As Boolean = False
        ' Loading is retried on every call while the cache is empty. If the resx file is missing
        ' or has no usable entries, each getter re-reads the disk.
        If PrivateClientSetting.Count = 0 Then bNeedLoadStringList = True

        If bNeedLoadStringList Then
            Try
                Dim rsxr As Resources.ResXResourceReader
                ' Unlike DeleteExplorerShortcut2, this path is WorkFolder followed directly by
                ' Language with no separator.
                If HomeCloud_IsHomeCloud Then
                    rsxr = New Resources.ResXResourceReader(WorkFolder & "Language\HomeCloud.resx")
                Else
                    rsxr = New Resources.ResXResourceReader(WorkFolder & "Language\PrivateCloud.resx")
                End If

                Dim d As DictionaryEntry

                For Each d In rsxr
                    Try
                        Dim strKey As String = d.Key
                        strKey = strKey.Trim.Replace(vbCrLf, "")
                        Dim strText As String = d.Value
                        strText = strText.Trim()
                        While strText.EndsWith(vbCrLf)
                            strText = strText.Substring(0, strText.Length - 1)
                        End While

                        ' StringDictionary.Add throws on a key already present, and the Catch
                        ' skips it, so the first value for a key is kept.
                        PrivateClientSetting.Add(strKey, strText)
                    Catch ex As Exception

                    End Try
                Next

                rsxr.Close()
                rsxr = Nothing

            Catch ex As Exception

            End Try
        End If
        Try
            ' A missing key yields Nothing rather than an empty string. A Nothing KeyStr throws
            ' and is caught, leaving the empty result.
            strResult = PrivateClientSetting.Item(KeyStr)
        Catch ex As Exception

        End Try
        Return strResult
    End Function

    Public Function GetPrivateClientShowOOBE() As Boolean
        Dim RetBool As Boolean = True
        Try
            ' Any value other than YES, including a missing key, gives False; both branches
            ' overwrite the initial True.
            If GetPrivateClientSetting("OOBE") = "YES" Then
                RetBool = True
            Else
                RetBool = False
            End If
        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    Public Function GetPrivateClientShowBackupOOBE() As Boolean
        Dim RetBool As Boolean = True
        Try
            ' In Visual Basic, Nothing compares equal to an empty string, so a missing OOBE_Backup
            ' key lands here and shows the backup OOBE. Only a value other than empty or YES hides
            ' it.
            If GetPrivateClientSetting("OOBE_Backup") = "" Then
                RetBool = True
            ElseIf GetPrivateClientSetting("OOBE_Backup") = "YES" Then
                RetBool = True
            Else
                RetBool = False
            End If
        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    Public Function GetPrivateClientShowSetMySyncFolder() As Boolean
        Dim RetBool As Boolean = False
        Try
            If GetPrivateClientSetting("Wiz_SetMySyncFolder") = "YES" Then
                RetBool = True
            Else
                RetBool = False
            End If
        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    Public Function GetRegLogoutNotClearMirror() As Boolean
        Dim RetBool As Boolean = False
        Try
            ' True only when GetSettingValue returns exactly YES; anything else, or an exception,
            ' gives False.
            If GetSettingValue("LogoutNotClearMirror", "NO", False) = "YES" Then
                RetBool = True
            Else
                RetBool = False
            End If
        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    Public Function GetPrivateClientLogoutNotClearMirror() As Boolean
        Dim RetBool As Boolean = False
        Try
            If GetPrivateClientSetting("LogoutNotClearMirror") = "YES" Then
                RetBool = True
            Else
                RetBool = False
            End If
        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    Public Function GetPrivateClientShowGetOldVersion() As Boolean
        Dim RetBool As Boolean = True
        Try
            ' Opt-out rather than opt-in: only NO hides the option, so a missing key or any other
            ' value returns True.
            If GetPrivateClientSetting("GetOldVersion") = "NO" Then
                RetBool = False
            Else
                RetBool = True
            End If
        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    Public Function GetPrivateClientEulaEnable() As Boolean
        Dim RetBool As Boolean = False
        Try
            If GetPrivateClientSetting("EulaEnable") = "YES" Then
                RetBool = True
            Else
                RetBool = False
            End If
        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    ''' <summary>
    ''' Returns False whenever the server cannot be reached, the reply cannot be parsed, or its
    ''' version is below 1.9.5.
    ''' </summary>
    Public Function GetPrivateClientForgotPwdEnable(ByVal inSG As String) As Boolean
        Dim RetBool As Boolean = False
        Try
            Dim sVersion As String = ""
            ' Cuts "/sg/" or "/sg" from the end, so "host/sg/" and "host/sg" both become
            ' "host".
            If inSG.ToLower.EndsWith("/sg/") Then
                inSG = inSG.Substring(0, inSG.Length - 4)
            ElseIf inSG.ToLower.EndsWith("/sg") Then
                inSG = inSG.Substring(0, inSG.Length - 3)
            End If
            If inSG.ToLower.StartsWith("http") Then
                sVersion = New System.Net.WebClient().DownloadString(inSG & "/sg/version")
            Else
                sVersion = New System.Net.WebClient().DownloadString("http://" & inSG & "/sg/version")
            End If
            ' Finds the text after the word version, the next colon and the next double quote. If
            ' version is absent, IndexOf returns -1 and the next call throws, which ends in False.
            Dim nStart As Integer = sVersion.IndexOf("version")
            nStart = sVersion.IndexOf(":", nStart)
            nStart = sVersion.IndexOf("""", nStart)
            Dim nEnd As Integer = sVersion.IndexOf("""", nStart + 1)

            Dim strVer As String = ""
            ' For a reply of {"version":"2.1.0-beta"}, this takes 2.1.0-beta.
            strVer = sVersion.Substring(nStart + 1, nEnd - nStart - 1)
            ' remove not Numeric
            Dim strResult As String = ""
            ' Keeps leading digits and dots and stops at the first other character, so 2.1.0-beta
            ' becomes 2.1.0.
            For Each Ch As Char In strVer
                If Ch = "." Then
                    strResult += Ch
                ElseIf IsNumeric(Ch) Then
                    strResult += Ch
                Else
                    Exit For
                End If
            Next
            Dim appver As Version
            Dim SGver As Version
            If strResult <> "" Then
                ' System.Version needs at least a major and a minor part, so a bare 2 or a
                ' trailing dot throws here and gives False. Here, 2.1.0 compares as at least 1.9.5
                ' and gives True.
                SGver = New Version(strResult)
                appver = New Version("1.9.5")
                If SGver >= appver Then
                    RetBool = True
                End If
            End If

        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    Public Function GetPrivateClientShowBuyNow() As Boolean
        Dim RetBool As Boolean = True
        Try
            ' Like most of these getters, only YES enables the feature, so the initial True is
            ' always replaced.
            If GetPrivateClientSetting("BuyNow") = "YES" Then
                RetBool = True
            Else
                RetBool = False
            End If
        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    Public Function GetPrivateClientShowReferral() As Boolean
        Dim RetBool As Boolean = False
        Try
            If GetPrivateClientSetting("Referral") = "YES" Then
                RetBool = True
            Else
                RetBool = False
            End If
        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    Public Function GetPrivateClientForgetPassword() As Boolean
        Dim RetBool As Boolean = True
        Try
            ' Reads the local ForgotPWD setting; GetPrivateClientForgotPwdEnable decides from the
            ' server's version instead.
            If GetPrivateClientSetting("ForgotPWD") = "YES" Then
                RetBool = True
            Else
                RetBool = False
            End If
        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    Public Function GetPrivateClientForgetPasswordURL() As String
        Dim RetStr As String = ""
        Try
            ' A missing ForgotPWDURL key returns Nothing, not an empty string, so callers should
            ' test for both.
            RetStr = GetPrivateClientSetting("ForgotPWDURL")
        Catch ex As Exception
        End Try
        Return RetStr
    End Function

    Public Function GetPrivateClientShowSupport() As Boolean
        Dim RetBool As Boolean = True
        Try
            If GetPrivateClientSetting("Support") = "YES" Then
                RetBool = True
            Else
                RetBool = False
            End If
        Catch ex As Exception
        End Try
        Return RetBool
    End Function

    Public Function GetPrivateClientFaqURL() As String
        Dim RetStr As String = ""
        Try
            ' Nothing is returned when FaqURL is absent from the resx file.
            RetStr = GetPrivateClientSetting("FaqURL")
        Catch ex As Exception
        End Try
        Return RetStr
    End Function

    Public Function GetPrivateClientSupportURL() As String
        Dim RetStr As String = ""
        Try
            ' Nothing is returned when SupportURL is absent; the value is passed through without
            ' checking that it is a URL.
            RetStr = GetPrivateClientSetting("SupportURL")
        Catch ex As Exception
        End Try
        Return RetStr
    End Function

End Class
