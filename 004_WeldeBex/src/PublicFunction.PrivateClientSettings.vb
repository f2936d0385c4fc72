' Exposes the private-client and home-cloud configuration of PublicFunction as typed members. Most
' read-only members pull a raw string from GetPrivateClientSetting and turn it into a boolean
' flag, an https URL, a folder path or a number. Many of them fall back to a fixed default when
' the string is empty or the lookup throws, because the exception is swallowed. Read-write members
' go through GetSettingValue and SetSettingValue with False as the last argument, and the URL
' setters normalize the value before storing it. Two integer fields cache a one-time check using
' -1 as the not-yet-checked marker, and TempUID is one segment of the team-folder path.
Imports System.IO

Partial Public Class PublicFunction
    ''' <summary>
    ''' Used as the folder segment between ProductFullName and the configured team folder name in
    ''' GetPrivateClientLocalTeamDefaultPath.
    ''' </summary>
    Public TempUID As String

    ''' <summary>
    ''' Tri-state cache for GetPrivateClient_IsOpenIDLogin: -1 means not yet checked, 0 means no
    ''' OpenIDUrl and 1 means one is set.
    ''' </summary>
    Private PrivateClient_IsOpenIDLogin As Integer

    ''' <summary>
    ''' True only when the ExpireDate setting is exactly "YES" (case-sensitive), so "yes" gives
    ''' False; the initial True survives only if the lookup throws.
    ''' </summary>
    Public Function GetPrivateClientShowExpireDate() As Boolean
        Dim bRet As Boolean = True
        Try
            If GetPrivateClientSetting("ExpireDate") = "YES" Then
                bRet = True
            Else
                bRet = False
            End If
        Catch ex As Exception

        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Returns the SharedUrl setting with an https scheme, or the empty string when the setting is
    ''' empty.
    ''' </summary>
    Public Function GetPrivateClientShareUrl() As String
        Dim sRet As String = ""
        sRet = GetPrivateClientSetting("SharedUrl")
        If Not String.IsNullOrEmpty(sRet) Then
            ' An https value is kept unchanged, including its case.
            If sRet.ToLower.StartsWith("https://") Then
            ElseIf sRet.ToLower.StartsWith("http://") Then
                sRet = sRet.ToLower.Replace("http://", "https://")
            Else
                sRet = "https://" & sRet
            End If
        End If
        Return sRet
    End Function

    Public Function GetPrivateClientLocalSynDefaultPath() As String
        ' The default is built from the system disk prefix and the product name, and its literal
        ' %value% token is returned unreplaced.
        Dim sRet As String = GetSystemDefaultDisk() & ProductFullName & "\%value%\MySyncFolder\"
        Dim sPath As String = ""
        Try
            sPath = GetPrivateClientSetting("MySyncFolderPath")
            ' A configured path replaces everything after the disk prefix: with "Data\Sync\" the
            ' result is the disk prefix followed by "Data\Sync\".
            If sPath <> "" Then
                sRet = GetSystemDefaultDisk() & sPath
            End If
        Catch ex As Exception

        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' Returns the MyTeamFolderName setting, or "TeamFolder" when it is empty or the lookup throws.
    ''' </summary>
    Public Function GetPrivateClientLocalTeamDefaultName() As String
        Dim sPath As String = ""
        Try
            sPath = GetPrivateClientSetting("MyTeamFolderName")
            If sPath <> "" Then
                Return sPath
            End If
        Catch ex As Exception

        End Try
        Return "TeamFolder"
    End Function

    ''' <summary>
    ''' Builds the default team folder as a sibling of the current sync folder, unless a team folder
    ''' name is configured.
    ''' </summary>
    Public Function GetPrivateClientLocalTeamDefaultPath() As String
        Dim sSyncfolder = MySyncFolderState_MySyncFolderPath
        ' Trailing backslash is dropped first so that LastIndexOf finds the separator before the
        ' last folder rather than the final one.
        If sSyncfolder.EndsWith("\") Then sSyncfolder = sSyncfolder.Substring(0, sSyncfolder.Length - 1)
        sSyncfolder = sSyncfolder.Substring(0, sSyncfolder.LastIndexOf("\"))
        If Not sSyncfolder.EndsWith("\") Then sSyncfolder += "\"
        Dim sRet As String = sSyncfolder & GetPrivateClientLocalTeamDefaultName() & "\"
        Dim sPath As String = ""
        Try
            sPath = GetPrivateClientSetting("MyTeamFolderName")
            ' When a name is configured, the sibling path is discarded and the folder is rebuilt
            ' as disk prefix, ProductFullName, TempUID and the name, each followed by a backslash.
            If sPath <> "" Then
                sRet = GetSystemDefaultDisk() & ProductFullName & "\" & TempUID & "\" & sPath & "\"
            End If
        Catch ex As Exception

        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' Returns the PrivateCloud setting, or the empty string if it is empty or the lookup throws.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientName As String
        Get
            Dim sPath As String = ""

            Dim ret As String = sPath
            Try
                sPath = GetPrivateClientSetting("PrivateCloud")
                If sPath <> "" Then
                    ret = sPath
                End If
            Catch ex As Exception

            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Same empty-string fallback pattern as GetPrivateClientName, for the domain setting.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientDomain As String
        Get
            Dim sPath As String = ""

            Dim ret As String = sPath
            Try
                sPath = GetPrivateClientSetting("domain")
                If sPath <> "" Then
                    ret = sPath
                End If
            Catch ex As Exception

            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Selective sync stays on unless the setting is exactly "NO"; lowercase "no" still leaves it
    ''' True.
    ''' </summary>
    Public Function GetPrivateClientSelectiveSync() As Boolean
        Dim bRet As Boolean = True
        Try
            If GetPrivateClientSetting("SelectiveSync") = "NO" Then
                bRet = False
            Else
                bRet = True
            End If
        Catch ex As Exception

        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Off by default; any casing of "yes" turns it on.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientBookmarkSyncer_IE As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("BookmarkSyncer_IE")
                If sPath.ToLower = "yes" Then
                    bRet = True
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Builds the config-center endpoint from a domain: lowercase it, force https, drop one
    ''' trailing slash and append port 7477 with the config-center path.
    ''' </summary>
    Public ReadOnly Property GetPrivateClient_ConfigCenter_Url(inputDomain As String) As String
        Get
            ' ToLower runs before the Try, so a Nothing input throws to the caller instead of
            ' being swallowed.
            Dim sRet As String = inputDomain.ToLower
            Try
                If Not String.IsNullOrEmpty(sRet) Then
                    If sRet.StartsWith("http://") Then
                        sRet = sRet.ToLower.Replace("http://", "https://")
                    ElseIf sRet.StartsWith("https://") Then
                    Else
                        sRet = "https://" & sRet
                    End If
                End If
            Catch ex As Exception

            End Try
            Try
                ' Only one trailing slash is removed, so "example.org//" keeps a slash before the
                ' port suffix.
                If sRet.EndsWith("/") Then
                    sRet = sRet.Substring(0, sRet.Length - 1)
                End If
            Catch ex As Exception

            End Try
            sRet = sRet & ":7477/config-center"
            Return sRet
        End Get
    End Property

    ''' <summary>
    ''' Returns the SG_URL setting with an https scheme, or the empty string when it is empty.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientSG_Url As String
        Get
            Dim sPath As String = ""
            Dim bRet As String = sPath
            Try
                sPath = GetPrivateClientSetting("SG_URL")
                ' Lowercasing happens before the scheme checks, so even an https or bare value
                ' comes back fully lowercased.
                sPath = sPath.ToLower
                If Not String.IsNullOrEmpty(sPath) Then
                    If sPath.StartsWith("http://") Then
                        bRet = sPath.ToLower.Replace("http://", "https://")
                    ElseIf sPath.StartsWith("https://") Then
                        bRet = sPath
                    Else
                        bRet = "https://" & sPath
                    End If
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    Public Function GetPrivateClientSG_Url_InputByResx() As String
        Dim sRet As String = ""
        Try
            ' The setting is read twice, once for the length test and once for the value.
            If GetPrivateClientSetting("SG_Url_Resx").Length > 0 Then
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("SG_Url_Resx")
                If Not String.IsNullOrEmpty(sPath) Then
                    If sPath.ToLower.StartsWith("http://") Then
                        sRet = sPath.ToLower.Replace("http://", "https://")
                    ElseIf sPath.ToLower.StartsWith("https://") Then
                        sRet = sPath
                    Else
                        sRet = "https://" & sPath
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' True only for the exact string "YES"; any other value gives False.
    ''' </summary>
    Public Function GetPrivateClientSG_Url_InputByUser() As Boolean
        Dim bRet As Boolean = True
        Try
            If GetPrivateClientSetting("SG_Url_Input") = "YES" Then
                bRet = True
            Else
                bRet = False
            End If
        Catch ex As Exception

        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Returns the raw SG_Url_Input_Pre setting with no scheme handling; it stays empty if the
    ''' lookup throws.
    ''' </summary>
    Public Function GetPrivateClientSG_Url_Input_Pre() As String
        Dim sRet As String = ""
        Try
            sRet = GetPrivateClientSetting("SG_Url_Input_Pre")
        Catch ex As Exception

        End Try
        Return sRet
    End Function

    Public Property PrivateClientUserInputSG_Url As String
        Get
            Return GetSettingValue("UserInputSG", "", False)
        End Get
        Set(value As String)
            ' Every trailing slash is removed, not just one: "host.example///" becomes
            ' "host.example".
            Dim sValue As String = value
            Do While sValue.EndsWith("/")
                sValue = sValue.Substring(0, sValue.Length - 1)
            Loop
            If sValue.ToLower.StartsWith("http") Then
                SetSettingValue("UserInputSG", sValue, False)
            Else
                SetSettingValue("UserInputSG", "http://" & sValue, False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored value is upgraded to https on read as well as on write, so values stored earlier with
    ''' http are also returned as https.
    ''' </summary>
    Public Property PrivateClientNavigate_Url As String
        Get
            Dim sRet As String = ""
            sRet = GetSettingValue("PrivateNavigate", "", False)
            If Not String.IsNullOrEmpty(sRet) Then
                If sRet.ToLower.StartsWith("https://") Then
                ElseIf sRet.ToLower.StartsWith("http://") Then
                    sRet = sRet.ToLower.Replace("http://", "https://")
                Else
                    sRet = "https://" & sRet
                End If
            End If
            Return sRet
        End Get
        Set(value As String)
            ' Only an exact empty string clears the stored value; other input is normalized first.
            If value = "" Then
                SetSettingValue("PrivateNavigate", "", False)
            Else
                Dim sValue As String = value
                ' All trailing slashes are removed, so an input of "/" becomes empty here.
                Do While sValue.EndsWith("/")
                    sValue = sValue.Substring(0, sValue.Length - 1)
                Loop
                ' After slash stripping, an input that became empty writes nothing and leaves the
                ' previous value in place.
                If Not String.IsNullOrEmpty(sValue) Then
                    If sValue.ToLower.StartsWith("https") Then
                        SetSettingValue("PrivateNavigate", sValue, False)
                    ElseIf sValue.ToLower.StartsWith("http") Then
                        SetSettingValue("PrivateNavigate", sValue.ToLower.Replace("http://", "https://"), False)
                    Else
                        SetSettingValue("PrivateNavigate", "https://" & sValue, False)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Off unless the SystemTaryEntrance setting is some casing of "yes".
    ''' </summary>
    Public ReadOnly Property GetPrivateClientSystemTaryEntrance As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("SystemTaryEntrance")
                If sPath.ToLower = "yes" Then
                    bRet = True
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Sharing stays enabled unless the setting is some casing of "no".
    ''' </summary>
    Public ReadOnly Property GetPrivateClientShareEnable As Boolean
        Get
            Dim bRet As Boolean = True
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("ShareEnable")
                If sPath.ToLower = "no" Then
                    bRet = False
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Off unless BackupEnable is some casing of "yes".
    ''' </summary>
    Public ReadOnly Property GetPrivateClientBackupEnable As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("BackupEnable")
                If sPath.ToLower = "yes" Then
                    bRet = True
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Off unless CollaborationEnable is some casing of "yes".
    ''' </summary>
    Public ReadOnly Property GetPrivateClientCollaborationEnable As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("CollaborationEnable")
                If sPath.ToLower = "yes" Then
                    bRet = True
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' On by default, like ShareEnable; only "no" in any casing disables it.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientProjectSpaceEnable As Boolean
        Get
            Dim bRet As Boolean = True
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("ProjectSpaceEnable")
                If sPath.ToLower = "no" Then
                    bRet = False
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Off unless NoTotalSpaceInfo is some casing of "yes".
    ''' </summary>
    Public ReadOnly Property GetPrivateClientNoTotalSpaceInfo As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("NoTotalSpaceInfo")
                If sPath.ToLower = "yes" Then
                    bRet = True
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Off unless NoMenuWeb is some casing of "yes".
    ''' </summary>
    Public ReadOnly Property GetPrivateClientNoMenuWeb As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("NoMenuWeb")
                If sPath.ToLower = "yes" Then
                    bRet = True
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Off unless TeamEnable is some casing of "yes".
    ''' </summary>
    Public ReadOnly Property GetPrivateClientTeamEnable As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("TeamEnable")
                If sPath.ToLower = "yes" Then
                    bRet = True
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Off unless TeamAutoStart is some casing of "yes".
    ''' </summary>
    Public ReadOnly Property GetPrivateClientTeamAutoStart As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("TeamAutoStart")
                If sPath.ToLower = "yes" Then
                    bRet = True
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Off unless Pass_SSL_ERROR is some casing of "yes"; a thrown lookup also leaves it False.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientPassSslError As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("Pass_SSL_ERROR")
                If sPath.ToLower = "yes" Then
                    bRet = True
                Else
                    bRet = False
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Outside private-client mode this always returns True without reading any setting. In
    ''' private-client mode it needs "yes" in any casing.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientRansomwareDetection As Boolean
        Get
            Dim bRet As Boolean = False
            If IsPrivateClient Then
                Try
                    Dim sPath As String = ""
                    sPath = GetPrivateClientSetting("RansomwareDetection")
                    If sPath.ToLower = "yes" Then
                        bRet = True
                    Else
                        bRet = False
                    End If
                Catch ex As Exception

                End Try
            Else
                bRet = True
            End If
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Off unless RansomwareDetectionActive is some casing of "yes"; unlike
    ''' GetPrivateClientRansomwareDetection, there is no IsPrivateClient check.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientRansomwareDetectionActive() As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("RansomwareDetectionActive")
                If sPath.ToLower = "yes" Then
                    bRet = True
                Else
                    bRet = False
                End If
            Catch ex As Exception

            End Try

            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Same "yes"-only rule for ManyFileDelDetectionActive.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientManyFileDelDetectionActive() As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("ManyFileDelDetectionActive")
                If sPath.ToLower = "yes" Then
                    bRet = True
                Else
                    bRet = False
                End If
            Catch ex As Exception

            End Try

            Return bRet
        End Get
    End Property


    ''' <summary>
    ''' Returns SG_AreaName, or the empty string on an empty value or a thrown lookup.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientAreaName As String
        Get
            Dim sPath As String = ""

            Dim ret As String = sPath
            Try
                sPath = GetPrivateClientSetting("SG_AreaName")
                If sPath <> "" Then
                    ret = sPath
                End If
            Catch ex As Exception

            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns the Brand setting with the same empty-string fallback.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientBrand As String
        Get
            Dim sPath As String = ""

            Dim ret As String = sPath
            Try
                sPath = GetPrivateClientSetting("Brand")
                If sPath <> "" Then
                    ret = sPath
                End If
            Catch ex As Exception

            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns the Authdomain setting with the same empty-string fallback.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientAuthdomain As String
        Get
            Dim sPath As String = ""

            Dim ret As String = sPath
            Try
                sPath = GetPrivateClientSetting("Authdomain")
                If sPath <> "" Then
                    ret = sPath
                End If
            Catch ex As Exception

            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns the UidSuffix setting with the same empty-string fallback.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientUserIdSuffix As String
        Get
            Dim sPath As String = ""

            Dim ret As String = sPath
            Try
                sPath = GetPrivateClientSetting("UidSuffix")
                If sPath <> "" Then
                    ret = sPath
                End If
            Catch ex As Exception

            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns PrivateCloudWebUrl unchanged; unlike the other URL getters, no scheme is added.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientWebUrl As String
        Get
            Dim sPath As String = ""

            Dim ret As String = sPath
            Try
                sPath = GetPrivateClientSetting("PrivateCloudWebUrl")
                If sPath <> "" Then
                    ret = sPath
                End If
            Catch ex As Exception

            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns UpdateServerUrl unchanged, or the empty string.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientUpdateServerUrl As String
        Get
            Dim sPath As String = ""
            Dim ret As String = sPath
            Try
                sPath = GetPrivateClientSetting("UpdateServerUrl")
                If sPath <> "" Then
                    ret = sPath
                End If
            Catch ex As Exception

            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns UpdateFileUrl unchanged, or the empty string.
    ''' </summary>
    Public ReadOnly Property GetPrivateClientUpdateFileUrl As String
        Get
            Dim sPath As String = ""
            Dim ret As String = sPath
            Try
                sPath = GetPrivateClientSetting("UpdateFileUrl")
                If sPath <> "" Then
                    ret = sPath
                End If
            Catch ex As Exception

            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' OpenID login counts as enabled when the OpenIDUrl setting is non-empty.
    ''' </summary>
    Public ReadOnly Property GetPrivateClient_IsOpenIDLogin As Boolean
        Get
            ' The setting is read only while the cache field is -1; once it holds 0 or 1, later
            ' calls return the cached answer even if the setting changes. There is no Try, so a
            ' throwing lookup reaches the caller.
            If PrivateClient_IsOpenIDLogin = -1 Then
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("OpenIDUrl")
                If String.IsNullOrEmpty(sPath) Then
                    PrivateClient_IsOpenIDLogin = 0
                Else
                    PrivateClient_IsOpenIDLogin = 1
                End If
            End If
            Return PrivateClient_IsOpenIDLogin = 1
        End Get
    End Property

    ''' <summary>
    ''' Exact, case-sensitive match on "YES" with no Try, so lookup errors propagate.
    ''' </summary>
    Public ReadOnly Property GetPrivateClient_HasMsgCenter As Boolean
        Get
            Dim sPath As String = ""
            sPath = GetPrivateClientSetting("MsgCenter")
            If sPath = "YES" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Message-center polling interval from MsgCenterCS, defaulting to 900 and never below 10.
    ''' </summary>
    Public ReadOnly Property GetPrivateClient_MsgCenter_CheckSec As Integer
        Get
            Dim iRet As Integer = 900

            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("MsgCenterCS")
                ' A non-numeric value such as "abc" keeps 900. CType rounds fractions ("12.6"
                ' gives 13), and a value too large for Integer throws before the assignment, so
                ' the catch leaves 900.
                If IsNumeric(sPath) Then
                    iRet = CType(sPath, Integer)
                    ' Example: "5" is raised to 10, while "30" is used as is.
                    If iRet < 10 Then
                        iRet = 10
                    End If
                End If
            Catch ex As Exception

            End Try
            Return iRet
        End Get
    End Property

    ''' <summary>
    ''' Returns the raw GANAME setting, or the empty string if the lookup throws.
    ''' </summary>
    Public ReadOnly Property GetPrivateClient_GANAME As String
        Get
            Dim sPath As String = ""
            Try
                sPath = GetPrivateClientSetting("GANAME")
            Catch ex As Exception

            End Try
            Return sPath
        End Get
    End Property

    ''' <summary>
    ''' Off unless ShowSAML is some casing of "yes".
    ''' </summary>
    Public ReadOnly Property GetPrivateClient_ShowSAML As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("ShowSAML")
                If sPath.ToLower = "yes" Then
                    bRet = True
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Passes the SAMLURL value straight through on both get and set, with any exception swallowed.
    ''' </summary>
    Public Property Get_SAML_URL As String
        Get
            Dim sRet As String = ""
            Try
                sRet = GetSettingValue("SAMLURL", "", False)
            Catch ex As Exception

            End Try
            Return sRet
        End Get
        Set(value As String)
            Try
                SetSettingValue("SAMLURL", value, False)
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Stored as "Y" or "N". Reading passes "Y" as the second argument, and only the exact string
    ''' "Y" yields True.
    ''' </summary>
    Public Property Get_SG_URL_Rem As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetSettingValue("SGURLRem", "Y", False)
                If sPath = "Y" Then
                    bRet = True
                Else
                    bRet = False
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
        Set(value As Boolean)
            Try
                If value Then
                    SetSettingValue("SGURLRem", "Y", False)
                Else
                    SetSettingValue("SGURLRem", "N", False)
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same "Y"/"N" encoding as Get_SG_URL_Rem, under the SAMLURLR key.
    ''' </summary>
    Public Property Get_SAML_URL_Rem As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetSettingValue("SAMLURLR", "Y", False)
                If sPath = "Y" Then
                    bRet = True
                Else
                    bRet = False
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
        Set(value As Boolean)
            Try
                If value Then
                    SetSettingValue("SAMLURLR", "Y", False)
                Else
                    SetSettingValue("SAMLURLR", "N", False)
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns the raw OpenIDUrl, the same setting GetPrivateClient_IsOpenIDLogin tests for
    ''' emptiness.
    ''' </summary>
    Public ReadOnly Property GetPrivateClient_OpenIDUrl As String
        Get
            Dim sPath As String = ""

            Dim ret As String = sPath
            Try
                sPath = GetPrivateClientSetting("OpenIDUrl")
                If sPath <> "" Then
                    ret = sPath
                End If
            Catch ex As Exception

            End Try
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Tri-state cache for HomeCloud_IsHomeCloud, with -1 meaning not yet checked.
    ''' </summary>
    Private inHomeCloud_IsHomeCloud As Integer

    Public ReadOnly Property HomeCloud_IsHomeCloud As Boolean
        Get

            If inHomeCloud_IsHomeCloud = -1 Then
                Try
                    ' The mode depends on whether this file exists under WorkFolder, not on a
                    ' setting; the result is cached, so adding the file later has no effect in the
                    ' same run.
                    If File.Exists(WorkFolder & "\LANGUAGE\HomeCloud.resx") Then
                        inHomeCloud_IsHomeCloud = 1
                    Else
                        inHomeCloud_IsHomeCloud = 0
                    End If

                Catch ex As Exception

                End Try
            End If
            Return (inHomeCloud_IsHomeCloud = 1)
        End Get

    End Property

    ''' <summary>
    ''' Liveness flag kept as a timestamp: setting True records the current time, and reading
    ''' returns True for up to 60 seconds afterwards.
    ''' </summary>
    Public Property HomeCloud_IsBriveriaNatLiveFlag As Boolean
        Get
            Dim sTickTime As String = GetSettingValue("ANATLTick", "", False)
            ' An unset or unparsable value counts as not live.
            If IsDate(sTickTime) Then
                ' Example: a tick of 10:00:00 read at 10:00:45 gives 45, so True; read at 10:01:01
                ' it gives 61, so False. A tick in the future gives a negative difference and
                ' reads as live.
                If DateDiff(DateInterval.Second, CDate(sTickTime), Date.Now) > 60 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value Then
                ' In this format string "/" is the current culture's date separator, so IsDate and
                ' CDate on read parse the value under the same culture.
                SetSettingValue("ANATLTick", Format(Date.Now, "yyyy/MM/dd HH:mm:ss"), False)
            Else
                ' Writing a fixed past timestamp makes the getter's difference exceed 60 at once,
                ' so the flag reads False.
                SetSettingValue("ANATLTick", "1990/01/01 00:00:00", False)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Off unless HomeCloudShowCmd is some casing of "yes".
    ''' </summary>
    Public ReadOnly Property HomeCloud_IsShowCommandLine As Boolean
        Get
            Dim bRet As Boolean = False
            Try
                Dim sPath As String = ""
                sPath = GetPrivateClientSetting("HomeCloudShowCmd")
                If sPath.ToLower = "yes" Then
                    bRet = True
                Else
                    bRet = False
                End If
            Catch ex As Exception

            End Try
            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Plain pass-through of the AreaGuid setting with no validation.
    ''' </summary>
    Public Property HomeCloud_AreaGuid As String
        Get
            Return GetSettingValue("AreaGuid", "", False)
        End Get
        Set(value As String)
            SetSettingValue("AreaGuid", value, False)
        End Set
    End Property

    ''' <summary>
    ''' Reads the value named nci from a current-user registry key, with the empty string as the
    ''' GetValue default; the Using block disposes the key after the read.
    ''' </summary>
    Public ReadOnly Property HomeCloud_DeviceID As String
        Get
            Using regKey As Microsoft.Win32.RegistryKey = OpenCurrentUserReg("SOFTWARE\BRIVERIA\BRIVERIA HOMECLOUD", False)
                Return CStr(regKey.GetValue("nci", ""))
            End Using
        End Get
    End Property

    ''' <summary>
    ''' Plain pass-through of the accesscode setting.
    ''' </summary>
    Public Property HomeCloud_Accesscode As String
        Get
            Return GetSettingValue("accesscode", "", False)
        End Get
        Set(value As String)
            SetSettingValue("accesscode", value, False)
        End Set
    End Property

    ''' <summary>
    ''' Plain pass-through of the SDName setting.
    ''' </summary>
    Public Property HomeCloud_ServerDeviceName As String
        Get
            Return GetSettingValue("SDName", "", False)
        End Get
        Set(value As String)
            SetSettingValue("SDName", value, False)
        End Set
    End Property

    ''' <summary>
    ''' Stored as "1" or "0"; only "1" reads as True, so an unset value means False.
    ''' </summary>
    Public Property HomeCloud_IsLocalAccess As Boolean
        Get
            If GetSettingValue("HCLA", "", False) = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value Then
                SetSettingValue("HCLA", "1", False)
            Else
                SetSettingValue("HCLA", "0", False)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Plain pass-through of the HCSSLStatus setting, despite the NAT wording in the property name.
    ''' </summary>
    Public Property HomeCloud_NAT_Status As String
        Get
            Return GetSettingValue("HCSSLStatus", "", False)
        End Get
        Set(value As String)
            SetSettingValue("HCSSLStatus", value, False)
        End Set
    End Property

    ''' <summary>
    ''' Kept as a string; no numeric or range check is applied on get or set.
    ''' </summary>
    Public Property HomeCloud_SSL_Port As String
        Get
            Return GetSettingValue("HCSSLPort", "", False)
        End Get
        Set(value As String)
            SetSettingValue("HCSSLPort", value, False)
        End Set
    End Property

End Class
