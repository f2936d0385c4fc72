' Builds a ready PublicFunction instance and provides the registry, settings, language, path and
' network helpers that the other partial files call. GetPF sets the work folder before
' GetWorkIDInfo runs, because GetWorkIDInfo finds the product by matching registry folder values
' against that folder. Once the product name and service file name are known,
' GetRealProductCurrentUserRegPath moves registry paths into the product's own subkey, and every
' Open*Reg helper and settings accessor goes through it. GetPF also creates any missing database
' files before NewClientDB runs. LanguageSetCheck_ForServer turns the user's or the system's
' language into the underscore code sent to the server.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>
''' The factory GetPF and the helpers that the other PublicFunction files call on themselves.
''' The registry and language helpers are the copies of UpdateClass (001) and WCFModule (005).
''' </summary>
Partial Public Class PublicFunction

#Region "GetPF"
    ''' <summary>
    ''' Creates PF through the constructor (only the caller key 200809170900 unlocks the crypto
    ''' members), seeds WorkFolder from StartupPath when it is a folder, sets up the fields nothing
    ''' else initialises and opens the local database, creating client.db and client.db1 from the
    ''' ReBuild* schema when they are missing.
    ''' </summary>
    Public Shared Function GetPF(ByVal InAtt As String, ByVal StartupPath As String) As PublicFunction
        Dim nPF As New PublicFunction(InAtt, True)
        If Not String.IsNullOrEmpty(StartupPath) AndAlso Directory.Exists(StartupPath) Then
            ' Adds a trailing backslash only when one is missing, so "C:\App" and "C:\App\" both
            ' become "C:\App\".
            nPF.strWorkFolder = StartupPath & IIf(StartupPath.EndsWith("\"), "", "\")
        End If
        nPF.inAES = New CRijndael
        ' inCrc32 is used unqualified inside a Shared function, so it is shared. It is created
        ' once and reused by every instance.
        If inCrc32 Is Nothing Then inCrc32 = New crc32
        nPF.PassSslErrUrl = New ArrayList
        nPF.SelfActivation_Info = ""
        nPF.TempUID = ""
        nPF.inIsPrivateClient = -1
        nPF.inHomeCloud_IsHomeCloud = -1
        nPF.PrivateClient_IsOpenIDLogin = -1
        ' Registry lookup failures are swallowed, so an instance is still returned with empty
        ' product fields. OpenCurrentUserReg retries GetWorkIDInfo later while those fields stay
        ' empty.
        Try
            nPF.GetWorkIDInfo()
        Catch ex As Exception
        End Try
        ' Existing database files are left untouched. Only missing ones are built, and both paths
        ' must exist before NewClientDB opens the database.
        If Not File.Exists(nPF.Backup_DB_Path) Then nPF.ReBuild_NewDBFIle(nPF.Backup_DB_Path)
        If Not File.Exists(nPF.Backup_DBBack_Path) Then nPF.ReBuild_NewDBFIle(nPF.Backup_DBBack_Path)
        nPF.NewClientDB()
        Return nPF
    End Function
#End Region

#Region "Product and registry"
    ''' <summary>
    ''' Filled only by GetWorkIDInfo when a Product registry value matches the work folder. While it
    ''' is empty, no path mapping changes the registry paths.
    ''' </summary>
    Private strProductName As String = ""
    Public ReadOnly Property ProductFullName() As String
        Get
            ' Returned when the PFNAME value was missing or empty, or when no product matched.
            If strProductFullName = "" Then
                Return "BRIVERIA WebStorage"
            Else
                Return strProductFullName
            End If
        End Get
    End Property
    Public ReadOnly Property WorkID() As String
        Get
            Return strWorkID
        End Get
    End Property

    ''' <summary>
    ''' Each value under the Product key names a product and holds its install folder. Both sides
    ''' are lower-cased and given a trailing backslash before comparing, and the loop does not stop
    ''' at a match, so the last matching value wins. Only after a match are the four per-product
    ''' values read.
    ''' </summary>
    Private Sub GetWorkIDInfo()
        Dim strProduct As String = ""
        If String.IsNullOrEmpty(WorkFolder.Trim) = False Then
            ' Paths under the Product prefix skip the product mapping inside OpenLocalMachineReg.
            ' A missing key leaves every product field as it was.
            Dim ProductsKey As RegistryKey = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product")
            If ProductsKey Is Nothing Then Exit Sub
            Dim AllProducts As String() = ProductsKey.GetValueNames()
            If AllProducts IsNot Nothing Then
                If AllProducts.Length > 0 Then
                    Dim tmpCWorkFolder As String = WorkFolder.ToLower(System.Globalization.CultureInfo.CurrentCulture)
                    If tmpCWorkFolder.EndsWith("\") = False Then
                        tmpCWorkFolder = tmpCWorkFolder & "\"
                    End If
                    For Each strProduct In AllProducts
                        ' The key is reopened for each value name. A value that is absent reads as
                        ' "" and so never matches a non-empty folder.
                        Dim tmpReg_WorkFolder As String = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product").GetValue(strProduct, "").ToString.ToLower(System.Globalization.CultureInfo.CurrentCulture)
                        If tmpReg_WorkFolder.EndsWith("\") = False Then
                            tmpReg_WorkFolder = tmpReg_WorkFolder & "\"
                        End If
                        ' Example: a registry value "C:\App" and a work folder "c:\app\" both
                        ' normalise to "c:\app\" and match.
                        If tmpReg_WorkFolder = tmpCWorkFolder Then
                            strProductName = strProduct
                        End If
                    Next
                End If
            End If
        End If
        If String.IsNullOrEmpty(strProductName.Trim) = False Then
            ' If one of these subkeys is missing, OpenLocalMachineReg returns Nothing and the
            ' GetValue call throws, so the exception leaves this method. GetPF catches it;
            ' OpenCurrentUserReg does not.
            strWorkID = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product\WORKID").GetValue(strProductName, "")
            strPanelAPFileName = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product\PNAME").GetValue(strProductName, "")
            strProductFullName = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product\PFNAME").GetValue(strProductName, "")
            strServiceAPFileName = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product\SNAME").GetValue(strProductName, "")
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until strServiceAPFileName is known. A path that already holds the product
    ''' segment is returned unchanged. Otherwise "\yostore" under the base is swapped for the
    ''' product name, or the product name is inserted after the base. Both rewrites lower-case the
    ''' whole path. Example with product "abc": "&lt;base&gt;\YoStore\X" becomes
    ''' "&lt;base&gt;\abc\x".
    ''' </summary>
    Public Function GetRealProductCurrentUserRegPath(ByVal RegPath As String) As String
        Dim tmpRe As String = RegPath
        Dim tmpNormalRegPath As String = "SOFTWARE\OBSAZA\OmniStore"
        tmpNormalRegPath = tmpNormalRegPath.ToLower
        If String.IsNullOrEmpty(strServiceAPFileName) = False Then
            ' The first test lower-cases only the path, not strProductName, so a product name with
            ' capitals never matches here.
            If RegPath.ToLower.IndexOf(tmpNormalRegPath & "\" & strProductName) >= 0 Then
            ElseIf RegPath.ToLower.IndexOf(tmpNormalRegPath & "\yostore") >= 0 Then
                tmpRe = RegPath.ToLower.Replace(tmpNormalRegPath & "\yostore", tmpNormalRegPath & "\" & strProductName)
            Else
                ' A path that does not contain the base at all passes through this Replace
                ' unchanged, apart from being lower-cased.
                tmpRe = RegPath.ToLower.Replace(tmpNormalRegPath, tmpNormalRegPath & "\" & strProductName)
            End If
        End If
        Return tmpRe
    End Function

    ''' <summary>
    ''' CanWrite has no effect here: CreateSubKey always opens the key read-write and creates it
    ''' when absent, so even a read creates the key.
    ''' </summary>
    Public Function OpenCurrentUserReg(ByVal RegPath As String, Optional ByVal CanWrite As Boolean = False) As Microsoft.Win32.RegistryKey
        If String.IsNullOrEmpty(WorkFolder.Trim) = False Then
            ' Reloads the product fields lazily whenever one of them is still empty, so the
            ' mapping below can use them.
            If strServiceAPFileName = "" OrElse strPanelAPFileName = "" OrElse strWorkID = "" Then
                GetWorkIDInfo()
            End If
        End If
        RegPath = GetRealProductCurrentUserRegPath(RegPath)
        Return Registry.CurrentUser.CreateSubKey(RegPath, RegistryKeyPermissionCheck.ReadWriteSubTree)
    End Function

    Public Function CreateCurrentUserReg(ByVal RegPath As String) As Microsoft.Win32.RegistryKey
        Return OpenCurrentUserReg(RegPath, True)
    End Function

    ''' <summary>
    ''' Returns Nothing when no attempt opens a key; callers chaining GetValue must handle that.
    ''' Paths are upper-cased first, and the mapping lower-cases only the paths it rewrites.
    ''' </summary>
    Public Function OpenLocalMachineReg(ByVal RegPath As String, Optional ByVal CanWrite As Boolean = False) As Microsoft.Win32.RegistryKey

        RegPath = RegPath.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
        ' The Product keys are read before the product is known. Mapping them would rewrite them
        ' into a product subkey, so they are exempt.
        If RegPath.StartsWith("SOFTWARE\OBSAZA\OmniStore\Product".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) = False Then
            RegPath = GetRealProductCurrentUserRegPath(RegPath)
        End If

        Dim tmpRe As Microsoft.Win32.RegistryKey = Nothing

        Try
            ' Version 6.0 gets a plain open. Other versions of a 64-bit OS try the WOW6432NODE
            ' form first for any SOFTWARE path.
            If Env.Is64bitOS Then
                If Environment.OSVersion.Version.Major = 6 AndAlso Environment.OSVersion.Version.Minor = 0 Then
                    Try
                        tmpRe = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                    Catch ex As Exception
                        tmpRe = Nothing
                    End Try
                Else
                    ' Example: "SOFTWARE\X\Y" drops its first 8 characters to give "\X\Y" and
                    ' becomes "SOFTWARE\WOW6432NODE\X\Y".
                    If RegPath.StartsWith("SOFTWARE") Then
                        If RegPath.StartsWith("SOFTWARE\WOW6432NODE\") = False Then
                            If RegPath <> "SOFTWARE" Then
                                If RegPath.Length >= 9 Then
                                    ' 8 + 1 = man NN\a
                                    RegPath = RegPath.Substring(8)
                                    RegPath = "SOFTWARE\WOW6432NODE" & RegPath
                                End If
                            End If
                            Try
                                tmpRe = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                            Catch ex As Exception
                                tmpRe = Nothing
                            End Try
                        End If
                    End If
                End If
            Else
                tmpRe = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
            End If
        Catch ex As Exception
        End Try

        ' The fallback opens RegPath as it now stands. If the 64-bit branch already rewrote it,
        ' this retries the WOW6432NODE form, and the test below skips a second rewrite.
        If tmpRe Is Nothing Then
            tmpRe = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
            If tmpRe Is Nothing Then
                If RegPath.StartsWith("SOFTWARE") Then
                    If RegPath.StartsWith("SOFTWARE\WOW6432NODE\") = False Then
                        If RegPath <> "SOFTWARE" Then
                            If RegPath.Length >= 9 Then
                                ' 8 + 1 = man NN\a
                                RegPath = RegPath.Substring(8)
                                RegPath = "SOFTWARE\WOW6432NODE" & RegPath
                            End If
                        End If
                        Try
                            tmpRe = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                        Catch ex As Exception
                            tmpRe = Nothing
                        End Try
                    End If
                End If
            End If
        End If

        Return tmpRe
    End Function

    ''' <summary>
    ''' Settings are values of HKCU SOFTWARE\OBSAZA\OmniStore\YoStore (mapped to the product's
    ''' key), kept in step with HKLM by CheckRegVer. SharedKey True keeps the value under the common
    ''' YoStore key, where the service reads it too.
    ''' </summary>
    Public Function GetSettingValue(ByVal SettingKey As String, ByVal IfNullString As String, Optional ByVal SharedKey As Boolean = False) As String
        ' Whatever ends up here is trimmed, and a Nothing value becomes "" through the
        ' concatenation.
        Dim gCname As String
        gCname = IfNullString
        ' Called outside any Try, so an exception from CheckRegVer reaches the caller.
        ' SetSettingValue ignores such errors instead.
        Call CheckRegVer()
        Try
            gCname = CType(SettingKeyReg(SharedKey).GetValue(SettingKey, IfNullString), String)
        Catch ex As Exception
            Try
                ' Reached only when the HKCU read throws. This HKLM path is not under the Product
                ' prefix, so it is mapped to the product key as well.
                gCname = CType(OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue(SettingKey, IfNullString), String)
            Catch ex2 As Exception
            End Try
        End Try
        GetSettingValue = Trim$(gCname & "")
    End Function

    Public Function SetSettingValue(ByVal SettingKey As String, ByVal SettingValue As String, Optional ByVal SharedKey As Boolean = False) As Boolean
        ' Reports True unless SetValue throws. A failing CheckRegVer does not change the result.
        SetSettingValue = True
        Try
            Call CheckRegVer()
        Catch ex As Exception
        End Try
        Try
            SettingKeyReg(SharedKey).SetValue(SettingKey, SettingValue)
        Catch ex As Exception
            SetSettingValue = False
        End Try
    End Function

    Public Sub DelSettingValue(ByVal SettingKey As String)
        Try
            ' Only the product-mapped key is touched, never the shared key. DeleteValue with False
            ' ignores a value that is absent.
            OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", True).DeleteValue(SettingKey, False)
        Catch ex As Exception
        End Try
    End Sub

    Private Function SettingKeyReg(ByVal SharedKey As Boolean) As RegistryKey
        ' The shared path goes straight to CreateSubKey, bypassing both the product mapping and
        ' the lazy GetWorkIDInfo reload.
        If SharedKey Then Return Registry.CurrentUser.CreateSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore", RegistryKeyPermissionCheck.ReadWriteSubTree)
        Return OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", True)
    End Function

    Public Function GetCurrentUserValue(ByVal RegPath As String, ByVal ValueName As String, ByVal IfNullString As String) As String
        Try
            ' The read value is trimmed. Any failure returns IfNullString exactly as given,
            ' untrimmed.
            Return Trim$(CType(OpenCurrentUserReg(RegPath, False).GetValue(ValueName, IfNullString), String) & "")
        Catch ex As Exception
            Return IfNullString
        End Try
    End Function

    Public Function SetCurrentUserValue(ByVal RegPath As String, ByVal ValueName As String, ByVal Value As String) As Boolean
        Try
            OpenCurrentUserReg(RegPath, True).SetValue(ValueName, Value)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' The result is stored in iLanguageSetForServer and returned. Trace: "zh-TW" is lower-cased to
    ''' "zh-tw", gets the prefix "zh" and becomes "zh_TW"; "pt-PT" becomes "pt_PT". A code shorter
    ''' than two characters makes Substring throw, and the outer Catch returns "en_US".
    ''' </summary>
    Private Function LanguageSetCheck_ForServer() As String
        LanguageSetCheck_ForServer = ""
        Dim dw As Integer
        Try
            Try
                iLanguageSetForServer = GetLanguageSet()
                If iLanguageSetForServer = "" Then
                    ' This step runs only when GetLanguageSet returns "". The system LANGID is
                    ' turned into a 4-digit hex key for the Rfc1766 MIME table.
                    dw = GetSystemDefaultLangID()
                    iLanguageSetForServer = Hex(dw)
                    ' Left-pads with zeros to four digits, e.g. "ABC" -> "0ABC".
                    If iLanguageSetForServer.Length = 1 Then
                        iLanguageSetForServer = "000" & iLanguageSetForServer
                    ElseIf iLanguageSetForServer.Length = 2 Then
                        iLanguageSetForServer = "00" & iLanguageSetForServer
                    ElseIf iLanguageSetForServer.Length = 3 Then
                        iLanguageSetForServer = "0" & iLanguageSetForServer
                    End If


                    ' Table values carry extra text after ';', and only the part before it is
                    ' kept. A missing entry falls back to "en-us".
                    iLanguageSetForServer = CType(OpenLocalMachineReg("SOFTWARE\Classes\MIME\Database\Rfc1766", False).GetValue(iLanguageSetForServer, "en-us"), String).Split(";"c).GetValue(0)
                End If
            Catch ex2 As Exception
            End Try
            ' Codes already in underscore form keep their case. Others are lower-cased so the
            ' exact "zh-tw"/"pt-br" comparisons below can match.
            If iLanguageSetForServer.IndexOf("_") > 0 Then
            Else
                iLanguageSetForServer = iLanguageSetForServer.ToLower(Globalization.CultureInfo.InvariantCulture)
            End If

            ' The first two letters pick the branch. A code that is already in underscore form,
            ' such as "en_GB", still reaches the matching branch.
            Dim s4a As String = iLanguageSetForServer.Substring(0, 2).ToLower(Globalization.CultureInfo.InvariantCulture)
            ' Chinese or Portuguese variants that are not listed here are sent unchanged.
            If s4a = "zh" Then
                If iLanguageSetForServer = "zh-tw" Then
                    iLanguageSetForServer = "zh_TW"
                ElseIf iLanguageSetForServer = "zh-cn" Then
                    iLanguageSetForServer = "zh_CN"
                ElseIf iLanguageSetForServer = "zh-hk" Then
                    iLanguageSetForServer = "zh_TW"
                ElseIf iLanguageSetForServer = "zh-sg" Then
                    iLanguageSetForServer = "zh_CN"
                ElseIf iLanguageSetForServer = "zh-mo" Then
                    iLanguageSetForServer = "zh_TW"
                End If

            ElseIf s4a = "en" Then
                ' Every English variant collapses to en_US, so the region part is discarded. Most
                ' single-region languages below do the same.
                iLanguageSetForServer = "en_US"
            ElseIf s4a = "fr" Then
                iLanguageSetForServer = "fr_FR"
            ElseIf s4a = "de" Then
                iLanguageSetForServer = "de_DE"
            ElseIf s4a = "es" Then
                iLanguageSetForServer = "es_ES"
            ElseIf s4a = "ru" Then
                iLanguageSetForServer = "ru_RU"
            ElseIf s4a = "it" Then
                iLanguageSetForServer = "it_IT"
            ElseIf s4a = "ko" Then
                iLanguageSetForServer = "ko_KR"
            ElseIf s4a = "ja" Then
                iLanguageSetForServer = "ja_JP"
            ElseIf s4a = "ar" Then
                iLanguageSetForServer = "ar_AE"
            ElseIf s4a = "cs" Then
                iLanguageSetForServer = "cs_CZ"
            ElseIf s4a = "da" Then
                iLanguageSetForServer = "da_DK"
            ElseIf s4a = "el" Then
                iLanguageSetForServer = "el_GR"
            ElseIf s4a = "fi" Then
                iLanguageSetForServer = "fi_FI"
            ElseIf s4a = "hu" Then
                iLanguageSetForServer = "hu_HU"
            ElseIf s4a = "nl" Then
                iLanguageSetForServer = "nl_NL"
            ElseIf s4a = "nb" Then
                iLanguageSetForServer = "nb_NO"
            ElseIf s4a = "no" Then
                ' "no" shares nb_NO with "nb".
                iLanguageSetForServer = "nb_NO"
            ElseIf s4a = "pl" Then
                iLanguageSetForServer = "pl_PL"
            ElseIf s4a = "pt" Then
                If iLanguageSetForServer = "pt-br" Then
                    iLanguageSetForServer = "pt_BR"
                ElseIf iLanguageSetForServer = "pt" Then
                    iLanguageSetForServer = "pt_PT"
                ElseIf iLanguageSetForServer = "pt-pt" Then
                    iLanguageSetForServer = "pt_PT"
                End If
            ElseIf s4a = "sk" Then
                iLanguageSetForServer = "sk_SK"
            ElseIf s4a = "sv" Then
                iLanguageSetForServer = "sv_SE"
            ElseIf s4a = "th" Then
                iLanguageSetForServer = "th_TH"
            ElseIf s4a = "tr" Then
                iLanguageSetForServer = "tr_TR"
            ElseIf s4a = "vi" Then
                iLanguageSetForServer = "vi_VN"
            Else
                ' Unlisted languages become "xy-xy" and are sent as "xy_XY" only when
                ' WorkFolder has Language\xy-xy.resx. Otherwise "en_US" is sent.
                iLanguageSetForServer = iLanguageSetForServer.Substring(0, 2).ToLower(Globalization.CultureInfo.InvariantCulture) & "-" & iLanguageSetForServer.Substring(0, 2).ToLower(Globalization.CultureInfo.InvariantCulture)
                ' Example: "sr-latn" becomes "sr-sr", so Language\sr-sr.resx under WorkFolder
                ' decides between "sr_SR" and "en_US". The original region is never looked at.
                If File.Exists(WorkFolder & "Language\" & iLanguageSetForServer & ".resx") Then
                    iLanguageSetForServer = iLanguageSetForServer.Substring(0, 2).ToLower(Globalization.CultureInfo.InvariantCulture) & "_" & iLanguageSetForServer.Substring(0, 2).ToUpper(Globalization.CultureInfo.InvariantCulture)
                Else
                    iLanguageSetForServer = "en_US"
                End If
            End If

        Catch ex As Exception
            iLanguageSetForServer = "en_US"
        End Try
        LanguageSetCheck_ForServer = iLanguageSetForServer
    End Function

#Region "Logging, paths, network"
    ''' <summary>Logs through debugLog2 and raises LogEventR for whoever listens.</summary>
    Public Sub LogEvent(ByVal LogFrom As String, ByVal LogMsg As String, ByVal LogLevel As LogLevel)
        ' The local log is written before listeners get the event, so a handler that throws does
        ' not lose the log line.
        debugLog2(LogFrom, LogMsg, LogLevel)
        RaiseEvent LogEventR(LogFrom, LogMsg, LogLevel)
    End Sub

    ''' <summary>Set from the "logit" setting "all" by whoever turns full tracing on.</summary>
    Public DebugShowAll As Boolean = False

    ''' <summary>The last path segment, ignoring one trailing backslash; "" when there is none.</summary>
    Public Function GetNameFromPath(ByVal inPath As String) As String
        ' Example: "C:\a\b\" splits to "C:","a","b","" and gives "b"; "C:\a\b" gives "b" too. ""
        ' splits to one empty item and returns "".
        Dim gadgetSpit() As String = inPath.Split("\")
        If inPath.EndsWith("\") Then
            Try
                Return gadgetSpit(gadgetSpit.Length - 2)
            Catch ex As Exception
                Return ""
            End Try
        Else
            Try
                Return gadgetSpit(gadgetSpit.Length - 1)
            Catch ex As Exception
                Return ""
            End Try
        End If
    End Function

    ''' <summary>The path without its last segment: C:\a\b.txt gives C:\a; "" when there is none.</summary>
    Public Function GetParentPathFromPath(ByVal inPath As String) As String
        ' All trailing backslashes are removed first: "C:\a\" gives "C:", and "C:\" trims to "C:"
        ' with no backslash, so it returns "".
        Dim p As String = inPath.TrimEnd("\"c)
        Dim i As Integer = p.LastIndexOf("\")
        If i < 0 Then Return ""
        Return p.Substring(0, i)
    End Function

    ''' <summary>Applies the system proxy to a request.</summary>
    Public Sub AutoProxy(ByRef request As WebRequest)
        request.Proxy = WebRequest.DefaultWebProxy
    End Sub
    Public Sub AutoProxy(ByRef request As HttpWebRequest)
        request.Proxy = WebRequest.DefaultWebProxy
    End Sub
    Public Sub AutoProxy(ByRef request As WebClient)
        request.Proxy = WebRequest.DefaultWebProxy
    End Sub

    ''' <summary>MD5 of the UTF-8 text as lower-case hex.</summary>
    Public Function MD5(ByVal inStr As String) As String
        ' Covers instances not built through GetPF, which creates the shared inCrc32 itself.
        If inCrc32 Is Nothing Then inCrc32 = New crc32
        Return inCrc32.Data_MD5(System.Text.Encoding.UTF8.GetBytes(inStr))
    End Function

    ''' <summary>GetPC_ID followed by the address of the first network adapter that has one.</summary>
    Public Function GetPC_ID2() As String
        ' If enumeration fails or no adapter reports an address, mac stays "" and the result is
        ' GetPC_ID alone. PhysicalAddress.ToString gives hex digits with no separators.
        Dim mac As String = ""
        Try
            For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                mac = nic.GetPhysicalAddress().ToString()
                If mac <> "" Then Exit For
            Next
        Catch ex As Exception
        End Try
        Return GetPC_ID() & mac
    End Function

    Private Const SHCNE_ASSOCCHANGED As Integer = &H8000000
    Private Const SHCNF_IDLIST As Integer = 0
    Private Declare Unicode Function SendMessage Lib "user32" Alias "SendMessageW" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As Byte()) As IntPtr
#End Region

#Region "Values the other files read"
    Public SID As String = "10001"
    Public PRODUCT_NAME As String = "BRIVERIA WebStorage"
    Public ReadOnly Property USERID_Is_Null() As Boolean
        Get
            Return USERID = ""
        End Get
    End Property
    Public ReadOnly Property PC_Name_NoillegalChar() As String
        Get
            Dim n As String = PC_Name
            ' Each character that is invalid in a file name becomes "_", e.g. "PC:1" gives "PC_1".
            For Each c As Char In Path.GetInvalidFileNameChars()
                n = n.Replace(c, "_"c)
            Next
            Return n
        End Get
    End Property
    Public ReadOnly Property UploaderOPFolder() As String
        Get
            ' Plain concatenation, so TempFolder must already end with a backslash.
            Return TempFolder & "Uploader\"
        End Get
    End Property
    Public Property SelfActivationInfo() As String
        Get
            ' Reading and writing are asymmetric: the setter writes the SelfActivation_Info field,
            ' while the getter returns whatever GetSelfActivation_Info computes.
            Return GetSelfActivation_Info()
        End Get
        Set(ByVal value As String)
            SelfActivation_Info = value
        End Set
    End Property

    Public Info_BackupWaitFiles As Long
    Public Info_BackupFinishFiles As Long
    Public Info_BackupPercent As Integer
    Public Info_BackupWillFinishTime As String = ""
    Public Info_BackupWaitSize As Long
    Public Info_BackupFinishSize As Long
    Public Info_SyncPercent As Integer
    Public Info_SyncWaitFiles As Long
    Public Info_SyncFinishFiles As Long
    Public Info_SyncWillFinishTime As String = ""
    Public Backup_GetStat As Boolean
#End Region

End Class
