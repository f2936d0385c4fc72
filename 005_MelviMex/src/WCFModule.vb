' Exposes a WCF service, whose contract is ITorviNia and whose implementation is TorviNia, for
' registering a user account with a remote portal and for switching the machine's wake-on-WAN
' feature on or off. Registration gathers a hardware profile from WMI (manufacturer, product,
' UUID, serial and MAC), caches it encrypted in the YoStore registry key, and posts it as XML. The
' XML goes through postData, which hands the request to a PostData worker thread and polls it for
' the reply. Settings are read from the current-user copy of the YoStore key, which CheckRegVer
' first refreshes from the machine copy whenever the two Version values differ. RunWow only
' schedules WowOP on a timer; WowOP records the support result in marker files and later reapplies
' the wake state when the machine resumes.
Option Explicit On

Imports System.Configuration.Install
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.ServiceModel
Imports System.ServiceProcess
Imports System.ComponentModel
Imports System.Globalization
Imports System.Management


''' <summary>
''' Holds only the service contract and its one implementing class; every helper used by the
''' operations is a private member of TorviNia.
''' </summary>
Module WCFModule

    ''' <summary>
    ''' The WCF contract has five operations: three string-returning registration calls, a liveness
    ''' probe and the wake-on-WAN trigger. Every implementation catches its own exceptions, so a
    ''' failure reaches the client as an empty string, an "ERR:" text or a status code rather than
    ''' as a fault.
    ''' </summary>
    <ServiceContract()>
    Public Interface ITorviNia
        ''' <summary>
        ''' 0:DE_DE;1:EN_US;2:ES_ES;3:FR_FR;4:IT_IT;5:JA_JP;6:KO_KR;7:PT_PT;8:RU_RU;9:ZH_CN;10:ZH_TW
        ''' </summary>
        Enum Language
            DE_DE = 0
            EN_US = 1
            ES_ES = 2
            FR_FR = 3
            IT_IT = 4
            JA_JP = 5
            KO_KR = 6
            PT_PT = 7
            RU_RU = 8
            ZH_CN = 9
            ZH_TW = 10
        End Enum

        ''' <summary>
        ''' Returns "0" on success, a portal status code, an empty string when no status could be
        ''' read, or "ERR:" followed by an exception message.
        ''' </summary>
        <OperationContract()>
        Function NewRegister(ByVal UserID As String, ByVal UserPWD As String, ByVal SID As String) As String

        ''' <summary>
        ''' Builds the same registration XML that NewRegister would post, but returns it encrypted
        ''' instead of sending it, so the client can deliver it another way.
        ''' </summary>
        <OperationContract()>
        Function NewRegisterString(ByVal UserID As String, ByVal UserPWD As String, ByVal SID As String) As String

        ''' <summary>
        ''' Takes an encrypted reply in the format that NewRegisterString produces and returns the
        ''' text of its newregister/status element, or an empty string.
        ''' </summary>
        <OperationContract()>
        Function XmlReturnStatus(ByVal InXml As String) As String

        ''' <summary>
        ''' Answers True whenever the service can be reached, with no further check.
        ''' </summary>
        <OperationContract()>
        Function IsAlive() As Boolean

        ''' <summary>
        ''' Only stores the arguments and starts a short timer; the wake-on-WAN work runs later on
        ''' the timer's thread, so the caller gets no result from it.
        ''' </summary>
        <OperationContract()>
        Sub RunWow(ByVal BriveriaID As String, ByVal DevID As String, ByVal reNew As Boolean)
    End Interface
    ''' <summary>
    ''' All state lives in instance fields, so the WCF instancing mode decides whether caches such
    ''' as SelfActivation_Info and the Wow objects last beyond one call.
    ''' </summary>
    Public Class TorviNia
        Implements ITorviNia

        ''' <summary>
        ''' Becomes True after the first successful Wow_Enable and Wow_Register; while it is True,
        ''' WowOP skips re-registering unless reNew is passed.
        ''' </summary>
        Private isWowInit As Boolean = False
        ''' <summary>
        ''' Created on the first WowOP call and kept for later calls. PowerStateChange does nothing
        ''' until this exists.
        ''' </summary>
        Private objWow As LibraryWow.Wow
        ''' <summary>
        ''' The presence of this file, not its content, decides whether wake-on-WAN is enabled (file
        ''' present) or disabled (file absent) in WowOP and PowerStateChange.
        ''' </summary>
        Public OMNISTORE_Wow_ConfigFile As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\BRIVERIA\WOW\Wow.on"
        ''' <summary>
        ''' Marker created when the support check passes. PowerStateChange ignores resume events
        ''' unless this file exists.
        ''' </summary>
        Public OMNISTORE_WowSupport_File As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\BRIVERIA\WOW\Wow.Support"
        ''' <summary>
        ''' Marker created when the support check fails. WowOP keeps exactly one of the two marker
        ''' files on disk.
        ''' </summary>
        Public OMNISTORE_WowNoSupport_File As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\BRIVERIA\WOW\Wow.NoSupport"
        ''' <summary>
        ''' Identifiers passed to Wow_Enable and Wow_Register. Empty arguments never overwrite a
        ''' value stored earlier, so a later call may leave them out.
        ''' </summary>
        Private HomeCloud_BriveriaID As String = ""
        Private HomeCloud_DevID As String = ""
        Private HomeCloud_reNew As Boolean = False
        ''' <summary>
        ''' Support result in memory from the last WowOP call. It decides whether enabling happens
        ''' and whether power events get hooked.
        ''' </summary>
        Private isWowSupport As Boolean = False
        ''' <summary>
        ''' Created at most once, and only after support is confirmed, so the PowerStateEvent
        ''' handler is attached only once.
        ''' </summary>
        Private ps As PowerStates
        ''' <summary>
        ''' Used only to move WowOP off the calling thread; TimerAction stops it on the first tick.
        ''' </summary>
        Private WithEvents ActionTimer As New Timers.Timer
        ''' <summary>
        ''' Gates every EventLog write in the class. It is False here and never set anywhere shown,
        ''' so all logging stays off.
        ''' </summary>
        Private Logit As Boolean = False

        ''' <summary>
        ''' CheckBriveriaModel maps the decrypted AM registry value to these members by exact name
        ''' match, so renaming a member changes which stored strings are recognised.
        ''' </summary>
        Private Enum BriveriaModel
            BRIVERIA_MODEL_UnKnown
            BRIVERIA_MODEL_Motherboard
            BRIVERIA_MODEL_Desktop
            BRIVERIA_MODEL_AIO_EBOX
            BRIVERIA_MODEL_Error
        End Enum

        ''' <summary>
        ''' Unknow is the default value, and API_NewRegister omits the gender element for it.
        ''' </summary>
        Private Enum Type_gender
            Unknow
            M
            F
        End Enum
        ''' <summary>
        ''' A registration field is only sent when it is non-empty or above zero, except
        ''' isnewssubscribed, which is only sent when False.
        ''' </summary>
        Private Structure NewRegister_UserInfo
            Public gender As Type_gender
            Public careercode As String
            Public isnewssubscribed As Boolean
            Public firstname As String
            Public lastname As String
            Public address As String
            Public zipcode As String
            Public country As String
            Public incomelevel As String
            Public educationlevel As Integer
            Public birthday As String
        End Structure
        ''' <summary>
        ''' Hardware profile sent in the provision element. Its values come from the colon-separated
        ''' pairs built by GetSelfActivation_Info.
        ''' </summary>
        Private Structure NewRegister_Provison
            Public IgnoreHardwareData As Boolean
            Public clienttype As String ' 0 : client
            Public clientversion As String
            Public manufacturer As String
            Public productname As String
            Public machineid As String
            Public uuid As String
            Public mac As String
        End Structure
        ''' <summary>
        ''' stratus holds the portal status text. The two URLs are filled in only when that status
        ''' is "0".
        ''' </summary>
        Private Structure NewRegister_Return
            Public stratus As String
            Public Url_Registration As String
            Public Url_Rejection As String
        End Structure
        ''' <summary>
        ''' stratus starts as "-999" in GetSelfActivationInfo. AutoUserID and AutiUserPwd are read
        ''' only when stratus is "0".
        ''' </summary>
        Private Structure SelfActivation_Return
            Public stratus As String
            Public AutoUserID As String
            Public AutiUserPwd As String
        End Structure

        ''' <summary>
        ''' Cached plain-text hardware profile shaped like
        ''' "manufacturer:..;productname:..;uuid:..;machineid:..;mac:..". An empty value means it
        ''' must be decrypted from the registry or gathered again.
        ''' </summary>
        Private SelfActivation_Info As String = ""
        ''' <summary>
        ''' Last machine PATH value read by WorkFolder. WorkFolder reloads it on every access.
        ''' </summary>
        Private strWorkFolder As String = ""
        ''' <summary>
        ''' Lazy caches filled by GetClientInfo from the hardware profile. t_manufacturer and
        ''' t_productname reload them while they are empty.
        ''' </summary>
        Private in_t_manufacturer As String = ""
        Private in_t_productname As String = ""
        ''' <summary>
        ''' Working variable for LanguageSetCheck_ForServer, which overwrites it on every call.
        ''' </summary>
        Private iLanguageSetForServer As String = ""
        ''' <summary>
        ''' Holds the language in hyphen form, such as "en-us". GetLanguageSet passes it ByRef to
        ''' LanguageSetCheck, which rewrites it in place.
        ''' </summary>
        Private LanguageSet As String = ""

        ''' <summary>
        ''' Base URL for every portal call. Each read goes through GetSettingValue, so it also
        ''' triggers a registry version sync and falls back to a fixed default URL when no setting
        ''' exists.
        ''' </summary>
        Private ReadOnly Property servicePortalURL() As String
            Get
                Return GetSettingValue("servicePortalURL", "http://portal.storage-service.example")
            End Get
        End Property

        ''' <summary>
        ''' Treats the OS as 64-bit when a "ProgramFilesDir (x86)" value exists, looking first in
        ''' the native key and then in the Wow6432Node view.
        ''' </summary>
        Private ReadOnly Property System_OSPlatformIsX64() As Boolean
            Get

                Try
                    Dim strData As String = ""
                    ' A missing key makes OpenSubKey return Nothing, so GetValue throws and the
                    ' Catch returns False.
                    strData = CType(Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion", False).GetValue("ProgramFilesDir (x86)", ""), String)
                    If strData = "" Then
                        ' Looks in the redirected view as well, because a 32-bit process may see
                        ' the value only there.
                        strData = CType(Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion", False).GetValue("ProgramFilesDir (x86)", ""), String)
                        If strData = "" Then
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return True
                    End If
                Catch ex As Exception
                    ' Any registry error counts as a 32-bit OS, which makes OpenLocalMachineReg
                    ' open paths as given.
                    Return False
                End Try

            End Get
        End Property

        ''' <summary>
        ''' Opens a key under HKLM and returns Nothing when neither the given path nor its
        ''' Wow6432Node form exists. On 64-bit Windows other than version 6.0, SOFTWARE paths are
        ''' tried in the Wow6432Node form first.
        ''' </summary>
        Private Function OpenLocalMachineReg(ByVal RegPath As String, Optional ByVal CanWrite As Boolean = False) As Microsoft.Win32.RegistryKey

            ' Upper-casing makes the StartsWith checks case-insensitive. Registry lookups ignore
            ' case, so the key found does not change.
            RegPath = RegPath.ToUpper(Globalization.CultureInfo.InvariantCulture)
            Dim objReg As Microsoft.Win32.RegistryKey = Nothing

            Try
                If System_OSPlatformIsX64 = True Then
                    ' Version 6.0 gets the path as given, with no redirection.
                    If System.Environment.OSVersion.Version.Major = 6 And System.Environment.OSVersion.Version.Minor = 0 Then
                        '' Vista
                        Try
                            objReg = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                        Catch ex As Exception
                            objReg = Nothing
                        End Try
                    Else
                        ''Other windows version
                        If RegPath.StartsWith("SOFTWARE") = True AndAlso RegPath.StartsWith("SOFTWARE\WOW6432NODE\") = False Then
                            If RegPath = "SOFTWARE" Then
                            Else
                                If RegPath.Length < 9 Then
                                Else
                                    ' "SOFTWARE\OBSAZA" -> Substring(8) gives "\OBSAZA" ->
                                    ' "SOFTWARE\WOW6432NODE\OBSAZA". A path equal to "SOFTWARE"
                                    ' is not rewritten.
                                    RegPath = RegPath.Substring(8)
                                    RegPath = "SOFTWARE\WOW6432NODE" & RegPath
                                End If
                            End If
                            ' Reached only for SOFTWARE paths not already under WOW6432NODE. Other
                            ' paths leave objReg as Nothing, and the fallback below opens them
                            ' unchanged.
                            Try
                                objReg = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                            Catch ex As Exception
                                objReg = Nothing
                            End Try
                        End If
                    End If
                Else
                    ' On a 32-bit OS the path is opened exactly as given.
                    objReg = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                End If

            Catch ex As Exception

            End Try
            ' The fallback opens RegPath as it now stands, which may already be the rewritten
            ' Wow6432Node form. Only if that also fails and the path is not yet redirected is the
            ' redirected form tried.
            If objReg Is Nothing Then
                objReg = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                If objReg Is Nothing Then
                    ' Repeats the rewrite from above: "SOFTWARE\OBSAZA\X" becomes
                    ' "SOFTWARE\WOW6432NODE\OBSAZA\X" for a second attempt.
                    If RegPath.StartsWith("SOFTWARE") = True AndAlso RegPath.StartsWith("SOFTWARE\WOW6432NODE\") = False Then
                        If RegPath = "SOFTWARE" Then
                        Else
                            If RegPath.Length < 9 Then
                            Else
                                RegPath = RegPath.Substring(8)
                                RegPath = "SOFTWARE\WOW6432NODE" & RegPath
                            End If
                        End If
                        Try
                            objReg = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                        Catch ex As Exception
                            objReg = Nothing
                        End Try
                    End If
                End If
            End If
            ' Callers chain GetValue straight onto this result inside a Try, so a missing key
            ' shows up there as an exception that is caught.
            Return objReg


        End Function

        ''' <summary>
        ''' CreateSubKey opens the key if it exists and creates it if not, always with read-write
        ''' access. CanWrite has no effect, and the result is not Nothing in normal operation.
        ''' </summary>
        Private Function OpenCurrentUserReg(ByVal RegPath As String, Optional ByVal CanWrite As Boolean = False) As Microsoft.Win32.RegistryKey

            Dim objReg As Microsoft.Win32.RegistryKey = Nothing
            ' ReadWriteSubTree lets the returned key be written to, which CheckRegVer, WorkFolder
            ' and SetSettingValue depend on.
            objReg = Registry.CurrentUser.CreateSubKey(RegPath, RegistryKeyPermissionCheck.ReadWriteSubTree)
            Return objReg

        End Function

        ''' <summary>
        ''' Copies every value from the machine YoStore key into the current user's key when their
        ''' Version values differ, so per-user settings follow a newer install. User proxy values
        ''' that are already set are kept.
        ''' </summary>
        Private Sub CheckRegVer()
            Dim objRegUser As Microsoft.Win32.RegistryKey = Nothing
            Dim objRegMachine As Microsoft.Win32.RegistryKey = Nothing
            Try
                Dim strMachineVer As String = ""
                Dim strUser As String = ""
                Try
                    If OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False) Is Nothing Then
                        Try
                            Registry.CurrentUser.CreateSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore")
                        Catch ex As Exception

                        End Try
                    End If
                    ' A missing Version value reads as "".
                    strUser = CType(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("Version", ""), String)
                Catch ex As Exception

                End Try

                Try
                    ' If the machine key cannot be opened, the exception leaves strMachineVer as
                    ' "", and the comparison below still runs.
                    strMachineVer = CType(OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("Version", ""), String)
                Catch ex As Exception

                End Try

                ' With matching versions, "1.2" and "1.2" or both empty, nothing is copied. This
                ' is the usual fast path for each setting read.
                If strUser = strMachineVer Then
                    Exit Try
                Else
                    If IsNothing(objRegMachine) = False Then
                        objRegMachine.Close()
                        objRegMachine = Nothing
                    End If
                    Try
                        ' Reopened here so the copy loop reads from a fresh handle. If this
                        ' returns Nothing, the loop below throws and the outer Catch ends the
                        ' sync.
                        objRegMachine = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False)
                    Catch ex As Exception

                    End Try
                    Try
                        ' The user key is opened for writing because every machine value, Version
                        ' included, is copied into it.
                        objRegUser = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", True)
                    Catch ex As Exception

                    End Try


                    Dim ii As Integer
                    ' Copies by index over the value names. With machine values {Version=2.0,
                    ' ProxyUrl=p} and user values {Version=1.0, ProxyUrl=q}, the user ends with
                    ' Version=2.0, and ProxyUrl stays q because it is not empty.
                    For ii = 0 To objRegMachine.ValueCount - 1
                        Dim strKey As String = ""
                        Try
                            strKey = CType(objRegMachine.GetValueNames.GetValue(ii), String)
                            ' Any name containing "proxy" in any case is copied only when the user
                            ' value is empty, so the user's own proxy settings survive a version
                            ' change.
                            If strKey.ToLower().IndexOf("proxy") >= 0 Then
                                If CStr(objRegUser.GetValue(strKey, "")).Length = 0 Then
                                    objRegUser.SetValue(strKey, objRegMachine.GetValue(objRegMachine.GetValueNames.GetValue(ii), ""))
                                End If
                            Else
                                objRegUser.SetValue(strKey, objRegMachine.GetValue(objRegMachine.GetValueNames.GetValue(ii), ""))
                            End If
                        Catch ex As Exception

                        End Try

                    Next

                    Try
                        ' Makes sure a CurrentUser value exists after the sync. An existing
                        ' non-empty value is left as it is.
                        If objRegUser.GetValue("CurrentUser", "") = "" Then
                            objRegUser.SetValue("CurrentUser", "")
                        End If
                    Catch ex As Exception

                    End Try

                    ' Both handles are closed here only on the copy path. When versions match,
                    ' nothing was opened into these variables.
                    If IsNothing(objRegMachine) = False Then
                        objRegMachine.Close()
                        objRegMachine = Nothing
                    End If
                    If IsNothing(objRegUser) = False Then
                        objRegUser.Close()
                        objRegUser = Nothing
                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Returns a trimmed YoStore setting, falling back to IfNullString. Every call first runs
        ''' CheckRegVer, so reading a setting may also rewrite the user key.
        ''' </summary>
        Private Function GetSettingValue(ByVal SettingKey As String, ByVal IfNullString As String _
        ) As String
            Dim gCname As String
            gCname = IfNullString
            ' Syncing first means the user key holds the machine values whenever the installed
            ' version changed.
            Call CheckRegVer()
            Try

                Try

                    ' Using disposes the handle that OpenCurrentUserReg created. The value is read
                    ' from the user key only.
                    Using objKey As Microsoft.Win32.RegistryKey = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False)
                        gCname = CType(objKey.GetValue(SettingKey, IfNullString), String)
                    End Using
                Catch ex As Exception
                    ' The machine key is consulted only if reading the user key threw, not when
                    ' the user value is just missing.
                    Try

                        gCname = CType(OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue(SettingKey, IfNullString), String)
                    Catch ex2 As Exception
                    End Try
                End Try

            Catch ex As Exception
            Finally
            End Try
            ' Appending "" turns Nothing into "" before Trim$, so " 2.0 " becomes "2.0" and a
            ' missing value becomes IfNullString trimmed.
            GetSettingValue = Trim$(gCname & "")
        End Function

        ''' <summary>
        ''' Builds a 16-character machine string from the first disk's PNPDeviceID, or from the
        ''' processor ID if the disk query throws. It serves as the outer encryption key for SINFO
        ''' and AM, so any change to it makes stored values unreadable.
        ''' </summary>
        Private Function GetPC_ID() As String
            Dim strOut As String = ""
            Dim objWMIService As ManagementObject
            Dim objSearch As ManagementObjectSearcher
            Try
                ' Takes the first drive with a non-empty PNPDeviceID. A null property makes Length
                ' throw, which moves to the processor query.
                objSearch = New ManagementObjectSearcher("SELECT PNPDeviceID FROM Win32_DiskDrive")
                For Each objWMIService In objSearch.Get()
                    strOut = objWMIService("PNPDeviceID")
                    If strOut.Length > 0 Then Exit For
                Next
                objSearch = Nothing
            Catch ex As Exception
                ' The processor query runs only when the disk query throws. An empty disk result
                ' simply stays empty.
                Try
                    Dim objWMIService1 As ManagementObject
                    Dim objSearch1 As ManagementObjectSearcher
                    objSearch1 = New ManagementObjectSearcher("SELECT ProcessorId FROM Win32_Processor")
                    For Each objWMIService1 In objSearch1.Get()
                        strOut = objWMIService1("ProcessorId")
                        If strOut.Length > 0 Then Exit For
                    Next
                    objSearch1 = Nothing
                Catch exx As Exception
                End Try
            End Try
            ' Normalises to 16 characters. A 20-character ID keeps its last 16. "ABC123" doubles
            ' to "ABC123ABC123", then to 24 characters, and the first 16 "ABC123ABC123ABC1" are
            ' kept. An empty string stays empty, and exactly 16 is left alone.
            If strOut.Length > 16 Then
                strOut = strOut.Substring(strOut.Length - 16, 16)
            ElseIf strOut.Length > 0 AndAlso strOut.Length < 16 Then
                While strOut.Length < 16
                    strOut = strOut & strOut
                End While
                strOut = strOut.Substring(0, 16)
            End If
            Return strOut

        End Function

        ''' <summary>
        ''' Reads the AM value and decrypts it the same way as SINFO. Only exact enum-name strings
        ''' map to a model. An empty value, an unmatched string or a decrypt failure all yield
        ''' BRIVERIA_MODEL_UnKnown.
        ''' </summary>
        Private Function CheckBriveriaModel() As BriveriaModel
            CheckBriveriaModel = BriveriaModel.BRIVERIA_MODEL_UnKnown
            Dim strModel As String

            ' The AM value is read through the redirection logic of OpenLocalMachineReg, so it
            ' comes from the same view that GetSelfActivation_Info writes SINFO to.
            strModel = CType(OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("AM", ""), String)
            If strModel = "" Then Exit Function

            Try
                Dim objRijndael As CRijndael
                objRijndael = New CRijndael
                strModel = objRijndael.StringDecrypt(objRijndael.StringDecrypt(strModel, GetPC_ID()), "")
                objRijndael = Nothing
                If strModel = "BRIVERIA_MODEL_Motherboard" Then
                    Return BriveriaModel.BRIVERIA_MODEL_Motherboard
                ElseIf strModel = "BRIVERIA_MODEL_Desktop" Then
                    Return BriveriaModel.BRIVERIA_MODEL_Desktop
                ElseIf strModel = "BRIVERIA_MODEL_AIO_EBOX" Then
                    Return BriveriaModel.BRIVERIA_MODEL_AIO_EBOX
                ElseIf strModel = "BRIVERIA_MODEL_UnKnown" Then
                    Return BriveriaModel.BRIVERIA_MODEL_UnKnown
                ElseIf strModel = "BRIVERIA_MODEL_Error" Then
                    Return BriveriaModel.BRIVERIA_MODEL_Error
                End If
            Catch ex As Exception

            End Try

        End Function

        ''' <summary>
        ''' Returns the hardware profile string. It uses the field cache first, then the encrypted
        ''' SINFO registry value, and only then gathers the profile again from WMI and writes it
        ''' back encrypted, so WMI is queried only when both caches are empty.
        ''' </summary>
        Private Function GetSelfActivation_Info() As String
            Dim strOut As String = ""
            Dim strTmp As String
            Dim strTmp1 As String
            Dim strTmp2 As String


            ' A whitespace-only cache counts as empty and is reset before decryption is tried.
            If SelfActivation_Info.Trim() = "" Then
                SelfActivation_Info = ""
                Try

                    Dim objRijndael As CRijndael
                    objRijndael = New CRijndael
                    Try
                        ' SINFO is encrypted twice, the outer layer keyed by GetPC_ID, and the
                        ' layers are removed in reverse order. A missing value or a changed disk
                        ' ID makes decryption fail and forces a fresh gather.
                        Dim SINFO As String = CType(OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("SINFO", ""), String)
                        SelfActivation_Info = objRijndael.StringDecrypt(objRijndael.StringDecrypt(SINFO, GetPC_ID()), "")
                    Catch ex3 As Exception

                    End Try

                    objRijndael = Nothing
                Catch ex As Exception

                End Try
            End If
            ' Gather path: WMI values are collected into local variables and joined into the
            ' profile string only at the end.
            If SelfActivation_Info = "" Then
                strOut = ""
                Try

                    strOut = ""
                    Dim objWMIService As ManagementObject = Nothing
                    Dim objSearch As ManagementObjectSearcher = Nothing
                    Dim strOEM As String = "" ' manufacturer
                    Dim strModel As String = "" ' productname
                    Dim strUUID As String = "" ' uuid
                    Dim strSerialNumber As String = "" ' machineid



                    Try
                        ' Stops at the first system entry with both Manufacturer and Model set. A
                        ' null property is caught per field and leaves the earlier value.
                        objSearch = New ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
                        For Each objWMIService In objSearch.Get()
                            Try
                                strOEM = objWMIService("Manufacturer")
                            Catch ex As Exception
                            End Try
                            Try
                                strModel = objWMIService("Model")
                            Catch ex As Exception
                            End Try
                            ' Or here evaluates both sides, so the loop continues while either
                            ' value is empty.
                            If strOEM = "" Or strModel = "" Then
                            Else
                                Exit For
                            End If
                        Next

                        objSearch = Nothing
                    Catch ex As Exception

                    End Try

                    strSerialNumber = ""
                    Dim mtBriveriaModel As BriveriaModel
                    ' The machine model stored in the registry decides whether the board's
                    ' identity replaces the system's. Desktop and AIO_EBOX keep the system values.
                    mtBriveriaModel = CheckBriveriaModel()
                    ' Motherboard builds always report the baseboard's manufacturer, product and
                    ' serial, since the system entry may describe the enclosing computer instead.
                    If mtBriveriaModel = BriveriaModel.BRIVERIA_MODEL_Motherboard Then
                        Try
                            strOEM = ""
                            strModel = ""
                            objSearch = New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
                            For Each objWMIService In objSearch.Get()
                                Try
                                    strOEM = objWMIService("Manufacturer")
                                Catch ex As Exception
                                End Try
                                Try
                                    strModel = objWMIService("Product")
                                    ' A baseboard whose manufacturer contains "briveria" gets
                                    ' "(N)" appended to its product name. This is done in both
                                    ' baseboard branches.
                                    If strOEM.ToLower(Globalization.CultureInfo.InvariantCulture).IndexOf("briveria") >= 0 Then
                                        strModel = strModel & "(N)"
                                    End If
                                Catch ex As Exception
                                End Try
                                Try
                                    strSerialNumber = objWMIService("SerialNumber")
                                Catch ex As Exception
                                End Try
                                ' All three values must be non-empty to stop. Otherwise the last
                                ' board entry's values remain.
                                If strOEM = "" Or strModel = "" Or strSerialNumber = "" Then
                                Else
                                    Exit For
                                End If
                            Next

                        Catch ex As Exception

                        End Try

                    ElseIf mtBriveriaModel = BriveriaModel.BRIVERIA_MODEL_AIO_EBOX Then
                        '' nothing to do
                    ElseIf mtBriveriaModel = BriveriaModel.BRIVERIA_MODEL_Desktop Then
                        '' nothing to do
                    Else
                        ' For other models, the baseboard is used only when the system entry
                        ' reports the placeholder pair "system manufacturer" and "system product
                        ' name", in any case. Real system values are kept.
                        Try
                            If strOEM.ToLower(Globalization.CultureInfo.InvariantCulture).IndexOf("system manufacturer") >= 0 And _
                                strModel.ToLower(Globalization.CultureInfo.InvariantCulture).IndexOf("system product name") >= 0 Then

                                strOEM = ""
                                strModel = ""
                                objSearch = New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
                                For Each objWMIService In objSearch.Get()
                                    Try
                                        strOEM = objWMIService("Manufacturer")
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        strModel = objWMIService("Product")
                                        If strOEM.ToLower(Globalization.CultureInfo.InvariantCulture).IndexOf("briveria") >= 0 Then
                                            strModel = strModel & "(N)"
                                        End If
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        strSerialNumber = objWMIService("SerialNumber")
                                    Catch ex As Exception
                                    End Try
                                    If strOEM = "" Or strModel = "" Or strSerialNumber = "" Then
                                    Else
                                        Exit For
                                    End If
                                Next
                            End If
                        Catch ex As Exception

                        End Try
                    End If
#Region "GetUUID"
                    ''''' get uuid
                    Try
                        ' Only the last product entry's values survive the loop, and it normally
                        ' returns a single entry.
                        objSearch = New ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystemProduct")
                        For Each objWMIService In objSearch.Get()
                            Try

                                strTmp = objWMIService("UUID")
                                ' Every dash group except the last has its two-character pairs
                                ' reversed. "12345678-ABCD-EF01-2345-6789ABCDEF01" becomes
                                ' "78563412-CDAB-01EF-4523-6789ABCDEF01".
                                Dim strs As String() = strTmp.Split("-"c)
                                strTmp = ""
                                For i As Integer = 0 To strs.Length - 2
                                    For j As Integer = 1 To CInt(strs(i).Length / 2)
                                        strTmp = strTmp & strs(i).Substring(strs(i).Length - j * 2, 2)
                                    Next
                                    strTmp = strTmp & "-"
                                Next
                                strTmp = strTmp & strs(strs.Length - 1)
                                strUUID = strTmp.Trim()
                                ' The product IdentifyingNumber becomes machineid only when no
                                ' board serial was found above.
                                If strSerialNumber = "" Then
                                    strTmp = objWMIService("IdentifyingNumber")
                                    strSerialNumber = strTmp.Trim()
                                End If
                            Catch ex As Exception
                            End Try

                        Next

                        objSearch = Nothing
                    Catch ex As Exception

                    End Try
#End Region

                    ' Joins the fields with ";" and ":", giving
                    ' "manufacturer:M;productname:P;uuid:U;machineid:S". Readers split on ":" and
                    ' take the second part, so a value that itself holds a colon is cut short
                    ' there.
                    strOut = strOut & IIf(strOut = "", "", ";") & "manufacturer" & ":" & strOEM.Trim()
                    strOut = strOut & IIf(strOut = "", "", ";") & "productname" & ":" & strModel.Trim()
                    strOut = strOut & IIf(strOut = "", "", ";") & "uuid" & ":" & strUUID
                    strOut = strOut & IIf(strOut = "", "", ";") & "machineid" & ":" & strSerialNumber
                    strTmp1 = ""
                    strTmp = ""
                    Try
                        ' Two candidates are tracked: strTmp1 is the first adapter with any MAC,
                        ' and strTmp is the first adapter whose description matches a wired
                        ' pattern.
                        objSearch = New ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapter")
                        For Each objWMIService In objSearch.Get()
                            Try
                                ' Only the first non-empty MAC is kept. Colons are removed, so
                                ' "00:11:22:33:44:55" becomes "001122334455" and cannot break the
                                ' ":" parsing.
                                If Not Trim(objWMIService("MACAddress") & "") = "" And strTmp1.Length = 0 Then
                                    strTmp1 = Trim(objWMIService("MACAddress") & "")
                                    strTmp1 = strTmp1.Replace(":", "")
                                End If
                                strTmp2 = Trim(CStr(objWMIService("Description") & ""))
                                ' IndexOf > 0 needs the text after the first character, so "Intel
                                ' Ethernet" matches but a description that begins with "Ethernet"
                                ' does not.
                                If strTmp2.IndexOf("10/100") > 0 Or strTmp2.IndexOf("Ethernet") > 0 Then
                                    strTmp = Trim(objWMIService("MACAddress") & "")
                                    strTmp = strTmp.Replace(":", "")
                                    Exit For
                                End If

                            Catch ex As Exception

                            End Try

                        Next

                        objSearch = Nothing
                    Catch ex As Exception

                    End Try

                    ' The wired match is preferred. Otherwise the first adapter with a MAC is
                    ' used, or an empty mac field if none exists.
                    If strTmp = "" Then
                        strOut = strOut & IIf(strOut = "", "", ";") & "mac" & ":" & strTmp1.Trim()
                    Else
                        strOut = strOut & IIf(strOut = "", "", ";") & "mac" & ":" & strTmp.Trim()
                    End If
                Catch ex As Exception
                End Try
                ' Nothing is stored when gathering produced no text.
                If strOut.Trim() = "" Then
                Else
                    Try

                        Dim objRijndael As CRijndael
                        objRijndael = New CRijndael
                        CType(OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\YoStore", True), Microsoft.Win32.RegistryKey).SetValue("SINFO", objRijndael.StringEncrypt(objRijndael.StringEncrypt(strOut, ""), GetPC_ID()))
                        objRijndael = Nothing
                        SelfActivation_Info = strOut
                    Catch ex As Exception

                    End Try

                End If
            Else
                strOut = SelfActivation_Info
            End If

            Return SelfActivation_Info
        End Function

        ''' <summary>
        ''' Posts the email and hashed password to the portal's resend endpoint and returns the
        ''' resendregistrationemail/status text, or "" on any failure.
        ''' </summary>
        Private Function API_ResendRegistrationEmail(ByVal InEmail As String, ByVal NowUserPassword As String) As String
            Dim sReturn As String = ""
            Dim XMLdoc As System.Xml.XmlDocument
            Dim XMLactionstr As String = "API_ResendRegistrationEmail"
            Dim XMLStr As String = ""
            Dim rNode As System.Xml.XmlElement
            Dim Node As System.Xml.XmlElement
            Dim rStr As String = "resendregistrationemail"
            Dim Sout As String = ""

            Try

                XMLdoc = New System.Xml.XmlDocument
                rNode = XMLdoc.CreateElement(rStr)
                XMLdoc.AppendChild(rNode)

                Node = XMLdoc.CreateElement("email", "")
                Node.InnerText = InEmail
                rNode.AppendChild(Node)

                Node = XMLdoc.CreateElement("hashpwd", "")
                Node.InnerText = NowUserPassword
                rNode.AppendChild(Node)

                XMLStr = XMLdoc.OuterXml()
                Node = Nothing
                rNode = Nothing
                XMLdoc = Nothing


                ' Waits 30 seconds over HTTPS, without the AP proxy, and with the default SID from
                ' GetSID.
                Sout = postData(servicePortalURL & "/member/resendregistrationemail/", XMLStr, 30, "", False, True, "")

                XMLdoc = New System.Xml.XmlDocument()
                ' With XmlResolver set to Nothing, LoadXml does not fetch external DTDs or
                ' entities named in the portal's reply.
                XMLdoc.XmlResolver = Nothing
                XMLdoc.LoadXml(Sout)
                Dim nodes As System.Xml.XmlNodeList = XMLdoc.SelectNodes(rStr)

                ' A reply whose root is not resendregistrationemail, or that has no status, leaves
                ' the return value as "".
                If nodes.Count = 0 Then
                    Exit Try
                End If

                If nodes.Item(0).SelectNodes("status").Count = 0 Then
                    Exit Try
                End If

                Dim strResult As String = nodes.Item(0).SelectNodes("status").Item(0).InnerText
                sReturn = strResult
            Catch ex As Exception

            End Try

            Return sReturn
        End Function

        ''' <summary>
        ''' Asks the portal for automatically issued credentials for this hardware. It returns the
        ''' status, and the user ID and password only when the status is "0". Failures give "-999",
        ''' or text recovered from a reply that is not XML.
        ''' </summary>
        Private Function GetSelfActivationInfo(ByVal UserID As String, ByVal UserPWD As String, ByVal SID As String) As SelfActivation_Return
            Dim XMLdoc As System.Xml.XmlDocument
            GetSelfActivationInfo = New SelfActivation_Return
            GetSelfActivationInfo.stratus = "-999"
            GetSelfActivationInfo.AutoUserID = ""
            GetSelfActivationInfo.AutiUserPwd = ""

            Dim Sin As String = ""
            Dim SelfActivationInfo As String = GetSelfActivation_Info()
            ' Fields come from the same profile string as registration. Unknown keys are ignored,
            ' and a field that is missing stays "".
            Dim InfoArray() As String = SelfActivationInfo.Split(";"c)
            Dim rNode As System.Xml.XmlElement
            Dim Node As System.Xml.XmlElement

            Dim strOEM As String = ""
            Dim strModel As String = ""
            Dim strMachineID As String = ""
            Dim strUUID As String = ""
            Dim strMac As String = ""
            Try

                For ii As Integer = 0 To InfoArray.Length - 1
                    ' GetValue(1) throws on an entry with no colon. The surrounding Try then skips
                    ' the whole request and keeps "-999".
                    If InfoArray(ii).Split(":"c).GetValue(0) = "manufacturer" Then
                        strOEM = InfoArray(ii).Split(":"c).GetValue(1)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "productname" Then
                        strModel = InfoArray(ii).Split(":"c).GetValue(1)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "machineid" Then
                        strMachineID = InfoArray(ii).Split(":"c).GetValue(1)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "mac" Then
                        strMac = InfoArray(ii).Split(":"c).GetValue(1)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "uuid" Then
                        strUUID = InfoArray(ii).Split(":"c).GetValue(1)
                    End If
                Next

                XMLdoc = New System.Xml.XmlDocument()
                rNode = XMLdoc.CreateElement("selfactivation")
                XMLdoc.AppendChild(rNode)

                Node = XMLdoc.CreateElement("language", "")
                Node.InnerText = LanguageSetCheck_ForServer()
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("service", "")
                Node.InnerText = "1"
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("time", "")
                ' This request sends the time as raw DateTime ticks, while newregister sends a
                ' formatted date.
                Node.InnerText = Now.Ticks
                rNode.AppendChild(Node)

                Node = XMLdoc.CreateElement("provision", "")
                rNode.AppendChild(Node)
                Dim SNode As System.Xml.XmlElement
                SNode = XMLdoc.CreateElement("clienttype", "")
                SNode.InnerText = "0"
                Node.AppendChild(SNode)
                SNode = XMLdoc.CreateElement("clientversion", "")
                ' Reading the version through GetSettingValue also runs the registry version sync.
                SNode.InnerText = GetSettingValue("Version", "")
                Node.AppendChild(SNode)
                SNode = XMLdoc.CreateElement("manufacturer", "")
                SNode.InnerText = strOEM
                Node.AppendChild(SNode)
                SNode = XMLdoc.CreateElement("productname", "")
                SNode.InnerText = strModel
                Node.AppendChild(SNode)
                SNode = XMLdoc.CreateElement("machineid", "")
                SNode.InnerText = strMachineID
                Node.AppendChild(SNode)
                SNode = XMLdoc.CreateElement("uuid", "")
                SNode.InnerText = strUUID
                Node.AppendChild(SNode)
                SNode = XMLdoc.CreateElement("mac", "")
                SNode.InnerText = strMac
                Node.AppendChild(SNode)

                Sin = XMLdoc.OuterXml()
                Node = Nothing
                rNode = Nothing
                XMLdoc = Nothing


                Dim Sout As String = ""
                Dim PostBuf As String
                Dim nodes As System.Xml.XmlNodeList = Nothing
                PostBuf = Sin
                ' Uses a 10-second timeout, plain HTTP and the SID passed by the caller. postData
                ' falls back to GetSID only when SID is empty.
                Sout = postData(servicePortalURL & "/member/selfactivation/", PostBuf, 10, "", False, False, SID)

                XMLdoc = New System.Xml.XmlDocument()
                XMLdoc.XmlResolver = Nothing


                ' If the reply is not XML, nodes stays Nothing and the raw text is examined below.
                Try
                    XMLdoc.LoadXml(Sout)
                    nodes = XMLdoc.SelectNodes("selfactivation")
                Catch ex As Exception
                    GetSelfActivationInfo.stratus = "-999"
                End Try

                ' For a reply that is not XML, any "999" substring gives status "999". Otherwise
                ' the trimmed text becomes the status with status tags removed, so
                ' "<status>7</status>" gives "7".
                If IsNothing(nodes) Then
                    If Sout.IndexOf("999") >= 0 Then
                        GetSelfActivationInfo.stratus = "999"
                    ElseIf Sout.Trim().Length > 0 Then
                        GetSelfActivationInfo.stratus = Sout.Trim().Replace("<status>", "").Replace("</status>", "")
                    End If
                    Exit Try
                ElseIf nodes.Count = 0 Then
                    GetSelfActivationInfo.stratus = "-999"
                    Exit Try
                End If

                If nodes.Item(0).SelectNodes("status").Count = 0 Then
                    GetSelfActivationInfo.stratus = "-999"
                    Exit Try
                End If

                Dim strResult As String = nodes.Item(0).SelectNodes("status").Item(0).InnerText
                GetSelfActivationInfo.stratus = strResult
                ' Credentials are read only for status "0". A missing userid or userpwd element
                ' leaves that field "".
                If strResult.Trim() = "0" Then
                    Try
                        GetSelfActivationInfo.AutoUserID = nodes.Item(0).SelectNodes("userid").Item(0).InnerText
                    Catch ex As Exception

                    End Try
                    Try
                        GetSelfActivationInfo.AutiUserPwd = nodes.Item(0).SelectNodes("userpwd").Item(0).InnerText
                    Catch ex As Exception

                    End Try
                End If

                nodes = Nothing
            Catch ex As Exception

            End Try

            XMLdoc = Nothing

            Return GetSelfActivationInfo
        End Function

        ''' <summary>
        ''' Builds a newregister request from the hardware profile, the account and the optional
        ''' profile fields, posts it, and returns the status along with the registration and
        ''' rejection URLs. A stratus of "" means no status was obtained.
        ''' </summary>
        Private Function API_NewRegister(ByVal HardwareData As NewRegister_Provison, _
                                        ByVal language As String, _
                                        ByVal Email As String, _
                                        ByVal Password As String, _
                                        ByVal UserInfo As NewRegister_UserInfo, _
                                        Optional ByVal service As String = "1", _
                                        Optional ByVal referralactionuri As String = "", _
                                        Optional ByVal activationcode As String = "") As NewRegister_Return

            '' language;service;{provision{clienttype, clientversion, manufacturer, productname},hashpwd,userid{email, hashpwd, userid},{gender, careercode, isnewssubscribed, firstname, lastname, address, zipcode, country, incomelevel, educationlevel, birthday}}
            API_NewRegister = New NewRegister_Return
            ' "" stays the result when the post, the parse or the status lookup fails. NewRegister
            ' then passes it on unchanged.
            API_NewRegister.stratus = ""
            Dim XMLdoc As System.Xml.XmlDocument
            Dim XMLactionstr As String = "API_NewRegister"
            Dim XMLStr As String = ""
            Dim Node As System.Xml.XmlElement
            Dim rNode As System.Xml.XmlElement
            Dim rStr As String = "newregister"
            Dim Sout As String = ""

            Try

                XMLdoc = New System.Xml.XmlDocument()
                rNode = XMLdoc.CreateElement(rStr)
                XMLdoc.AppendChild(rNode)

                ' The referral and activation elements are sent only when they hold more than
                ' whitespace. NewRegister always passes "" for both.
                If referralactionuri.Trim().Length > 0 Then
                    Node = XMLdoc.CreateElement("referralactionuri", "")
                    Node.InnerText = referralactionuri
                    rNode.AppendChild(Node)
                End If
                If activationcode.Trim().Length > 0 Then
                    Node = XMLdoc.CreateElement("activationcode", "")
                    Node.InnerText = activationcode
                    rNode.AppendChild(Node)
                End If


                Node = XMLdoc.CreateElement("language", "")
                Node.InnerText = language
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("service", "")
                Node.InnerText = service
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("time", "")
                ' Local time formatted as "2024/01/31 13:05:09". Format uses the pattern as
                ' written, with 24-hour clock.
                Node.InnerText = Format(Now, "yyyy/MM/dd HH:mm:ss")
                rNode.AppendChild(Node)


                ' The two branches build the same provision block and differ only in the
                ' ignorehardwaredata flag, "1" or "0". NewRegister sets the flag to retry after
                ' statuses 3 and 256.
                If HardwareData.IgnoreHardwareData Then
                    Node = XMLdoc.CreateElement("ignorehardwaredata", "")
                    Node.InnerText = "1"
                    rNode.AppendChild(Node)
                    Node = XMLdoc.CreateElement("provision", "")
                    rNode.AppendChild(Node)
                    Dim SNode As System.Xml.XmlElement
                    SNode = XMLdoc.CreateElement("clienttype", "")
                    SNode.InnerText = HardwareData.clienttype
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("clientversion", "")
                    SNode.InnerText = HardwareData.clientversion
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("manufacturer", "")
                    SNode.InnerText = HardwareData.manufacturer
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("productname", "")
                    SNode.InnerText = HardwareData.productname
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("machineid", "")
                    SNode.InnerText = HardwareData.machineid
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("uuid", "")
                    SNode.InnerText = HardwareData.uuid
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("mac", "")
                    SNode.InnerText = HardwareData.mac
                    Node.AppendChild(SNode)

                Else
                    Node = XMLdoc.CreateElement("ignorehardwaredata", "")
                    Node.InnerText = "0"
                    rNode.AppendChild(Node)

                    Node = XMLdoc.CreateElement("provision", "")
                    rNode.AppendChild(Node)
                    Dim SNode As System.Xml.XmlElement
                    SNode = XMLdoc.CreateElement("clienttype", "")
                    SNode.InnerText = HardwareData.clienttype
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("clientversion", "")
                    SNode.InnerText = HardwareData.clientversion
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("manufacturer", "")
                    SNode.InnerText = HardwareData.manufacturer
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("productname", "")
                    SNode.InnerText = HardwareData.productname
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("machineid", "")
                    SNode.InnerText = HardwareData.machineid
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("uuid", "")
                    SNode.InnerText = HardwareData.uuid
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("mac", "")
                    SNode.InnerText = HardwareData.mac
                    Node.AppendChild(SNode)
                End If


                ' The email is sent twice, as email and as userid, so the account ID is always the
                ' email address.
                Node = XMLdoc.CreateElement("hashpwd", "")
                Node.InnerText = Password
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("email", "")
                Node.InnerText = Email
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("userid", "")
                Node.InnerText = Email
                rNode.AppendChild(Node)


                ' Unknow sends no element. Only M and F produce one.
                If UserInfo.gender <> Type_gender.Unknow Then
                    Node = XMLdoc.CreateElement("gender", "")
                    If UserInfo.gender = Type_gender.M Then
                        Node.InnerText = "M"
                        rNode.AppendChild(Node)
                    ElseIf UserInfo.gender = Type_gender.F Then
                        Node.InnerText = "F"
                        rNode.AppendChild(Node)
                    End If
                End If
                If UserInfo.careercode <> "" Then
                    Node = XMLdoc.CreateElement("careercode", "")
                    Node.InnerText = UserInfo.careercode
                    rNode.AppendChild(Node)
                End If
                ' News subscription is reported only when False, as "0". True sends no element.
                If UserInfo.isnewssubscribed = False Then
                    Node = XMLdoc.CreateElement("isnewssubscribed", "")
                    Node.InnerText = "0"
                    rNode.AppendChild(Node)
                End If
                If UserInfo.firstname <> "" Then
                    Node = XMLdoc.CreateElement("firstname", "")
                    Node.InnerText = UserInfo.firstname
                    rNode.AppendChild(Node)
                End If
                If UserInfo.lastname <> "" Then
                    Node = XMLdoc.CreateElement("lastname", "")
                    Node.InnerText = UserInfo.lastname
                    rNode.AppendChild(Node)
                End If
                If UserInfo.address <> "" Then
                    Node = XMLdoc.CreateElement("address", "")
                    Node.InnerText = UserInfo.address
                    rNode.AppendChild(Node)
                End If
                If UserInfo.zipcode <> "" Then
                    Node = XMLdoc.CreateElement("zipcode", "")
                    Node.InnerText = UserInfo.zipcode
                    rNode.AppendChild(Node)
                End If
                If UserInfo.country <> "" Then
                    Node = XMLdoc.CreateElement("country", "")
                    Node.InnerText = UserInfo.country
                    rNode.AppendChild(Node)
                End If
                If UserInfo.incomelevel <> "" Then
                    Node = XMLdoc.CreateElement("incomelevel", "")
                    Node.InnerText = UserInfo.incomelevel
                    rNode.AppendChild(Node)
                End If
                ' Zero or a negative education level is omitted.
                If UserInfo.educationlevel > 0 Then
                    Node = XMLdoc.CreateElement("educationlevel", "")
                    Node.InnerText = UserInfo.educationlevel
                    rNode.AppendChild(Node)
                End If
                If UserInfo.birthday <> "" Then
                    Node = XMLdoc.CreateElement("birthday", "")
                    Node.InnerText = UserInfo.birthday
                    rNode.AppendChild(Node)
                End If

                XMLStr = XMLdoc.OuterXml()
                Node = Nothing
                rNode = Nothing
                XMLdoc = Nothing

                ' These writes never happen while Logit is False.
                If Logit Then EventLog.WriteEntry("AWS", "newregister url: " & servicePortalURL & "/member/newregister/", EventLogEntryType.Information)
                If Logit Then EventLog.WriteEntry("AWS", "newregister Send: " & XMLStr, EventLogEntryType.Information)

                ' 30-second timeout over HTTPS. An empty reply makes LoadXml throw, leaving
                ' stratus "".
                Sout = postData(servicePortalURL & "/member/newregister/", XMLStr, 30, "", False, True, "")

                If Logit Then EventLog.WriteEntry("AWS", "newregister Response: " & Sout, EventLogEntryType.Information)

                XMLdoc = New System.Xml.XmlDocument()
                XMLdoc.XmlResolver = Nothing
                XMLdoc.LoadXml(Sout)
                Dim nodes As System.Xml.XmlNodeList = XMLdoc.SelectNodes(rStr)

                If nodes.Count = 0 Then
                    Exit Try
                End If

                If nodes.Item(0).SelectNodes("status").Count = 0 Then
                    Exit Try
                End If

                Dim strResult As String = nodes.Item(0).SelectNodes("status").Item(0).InnerText
                API_NewRegister.stratus = strResult
                ' URLs missing from a successful reply become "". For other statuses they stay
                ' Nothing.
                If strResult = "0" Then
                    If nodes.Item(0).SelectNodes("registrationuri").Count > 0 Then
                        API_NewRegister.Url_Registration = nodes.Item(0).SelectNodes("registrationuri").Item(0).InnerText
                    Else
                        API_NewRegister.Url_Registration = ""
                    End If
                    If nodes.Item(0).SelectNodes("rejectionuri").Count > 0 Then
                        API_NewRegister.Url_Rejection = nodes.Item(0).SelectNodes("rejectionuri").Item(0).InnerText
                    Else
                        API_NewRegister.Url_Rejection = ""
                    End If
                End If
            Catch ex As Exception

            End Try

            Return API_NewRegister
        End Function

        ''' <summary>
        ''' Uses the automatically issued credentials to rename that account to the user's chosen
        ''' ID, password and email. It returns the status text, or "999" if no status was read.
        ''' </summary>
        Private Function API_UpdateLogin(ByVal NewId As String, ByVal NewPwd As String, ByVal NewEmail As String, _
            ByVal AutoUserID As String, ByVal AutoUserPassword As String) As String
            ' Stays "999" when posting, parsing or finding the status fails.
            Dim sReturn As String = "999"
            Dim XMLdoc As System.Xml.XmlDocument
            Dim XMLStr As String = ""
            Dim Node As System.Xml.XmlElement
            Dim rNode As System.Xml.XmlElement
            Dim postRec As String = ""
            Dim nodes As System.Xml.XmlNodeList
            Dim strResult As String

            Try


                XMLdoc = New System.Xml.XmlDocument()
                rNode = XMLdoc.CreateElement("updatelogin")
                XMLdoc.AppendChild(rNode)

                ' The existing auto account is identified by userid and hashpwd, and the new login
                ' goes in newid, newpwd and newmail.
                Node = XMLdoc.CreateElement("userid", "")
                Node.InnerText = AutoUserID
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("hashpwd", "")
                Node.InnerText = AutoUserPassword
                rNode.AppendChild(Node)

                Node = XMLdoc.CreateElement("newid", "")
                Node.InnerText = NewId
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("newpwd", "")
                Node.InnerText = NewPwd
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("newmail", "")
                Node.InnerText = NewEmail
                rNode.AppendChild(Node)

                Node = XMLdoc.CreateElement("language", "")
                Node.InnerText = LanguageSetCheck_ForServer()
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("service", "")
                Node.InnerText = "1"
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("time", "")
                Node.InnerText = Now.Ticks
                rNode.AppendChild(Node)

                XMLStr = XMLdoc.OuterXml()
                Node = Nothing
                rNode = Nothing
                XMLdoc = Nothing

                If Logit Then EventLog.WriteEntry("AWS", "updatelogin url: " & servicePortalURL & "/member/updatelogin/", EventLogEntryType.Information)
                If Logit Then EventLog.WriteEntry("AWS", "updatelogin Send: " & XMLStr, EventLogEntryType.Information)
                ' Allows a much longer 180-second timeout than the other portal calls.
                postRec = postData(servicePortalURL & "/member/updatelogin/", XMLStr, 180, "", False, True, "")

                If Logit Then EventLog.WriteEntry("AWS", "updatelogin Response: " & postRec, EventLogEntryType.Information)

                XMLdoc = New System.Xml.XmlDocument()
                XMLdoc.XmlResolver = Nothing
                XMLdoc.LoadXml(postRec)
                nodes = XMLdoc.SelectNodes("updatelogin")

                If nodes.Count = 0 Then
                    Exit Try
                End If

                If nodes.Item(0).SelectNodes("status").Count = 0 Then
                    Exit Try
                End If

                strResult = nodes.Item(0).SelectNodes("status").Item(0).InnerText

                If strResult = "0" Then
                    sReturn = strResult
                Else
                    sReturn = strResult
                End If
            Catch ex As Exception

            End Try
            nodes = Nothing
            XMLdoc = Nothing
            Return sReturn
        End Function

        ''' <summary>
        ''' Client version string from the settings. Each read runs the version sync in
        ''' GetSettingValue.
        ''' </summary>
        Private ReadOnly Property ClientVersion() As String
            Get
                Return GetSettingValue("Version", "")
            End Get
        End Property

        ''' <summary>
        ''' Returns one of two fixed service IDs, depending on whether a particular backup
        ''' executable is present in WorkFolder.
        ''' </summary>
        Private ReadOnly Property GetSID() As String
            Get

                If File.Exists(WorkFolder & "ASUSWSSCBackup.exe") Then
                    GetSID = "10041"
                Else
                    GetSID = "10000"
                End If

            End Get
        End Property

        ''' <summary>
        ''' Returns the install folder, preferring the machine PATH value and copying it into the
        ''' user key when they differ. The result is used as a direct prefix for file names with no
        ''' separator added.
        ''' </summary>
        Private ReadOnly Property WorkFolder() As String
            Get
                Dim UserStr As String = ""
                Try
                    UserStr = CType(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("PATH", ""), String)
                    ' If the user read throws, the machine read in the same Try is skipped too,
                    ' leaving strWorkFolder as its earlier value.
                    strWorkFolder = CType(OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("PATH", ""), String)
                Catch ex As Exception

                End Try
                Try
                    If strWorkFolder = "" Then
                        ' The explicit Wow6432Node path is tried when the redirected lookup gave
                        ' nothing.
                        strWorkFolder = CType(OpenLocalMachineReg("SOFTWARE\Wow6432Node\OBSAZA\OmniStore\YoStore", False).GetValue("PATH", ""), String)
                    End If
                Catch ex As Exception

                End Try
                Try
                    ' A different, non-empty machine path overwrites the user value and is
                    ' returned at once.
                    If UserStr <> strWorkFolder And strWorkFolder.Trim().Length > 0 Then
                        OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", True).SetValue("PATH", strWorkFolder)
                        Return strWorkFolder
                    End If
                Catch ex As Exception

                End Try
                Try
                    UserStr = CType(OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("PATH", ""), String)
                Catch ex As Exception

                End Try
                ' Reached when the paths already match or the machine path is empty, so the user's
                ' own value is returned.
                Return UserStr
            End Get
        End Property

        ''' <summary>
        ''' Writes a setting to the user key only, after a version sync. It returns False only when
        ''' the write throws.
        ''' </summary>
        Private Function SetSettingValue(ByVal SettingKey As String, ByVal SettingValue As String) As Boolean
            SetSettingValue = True
            Try
                Call CheckRegVer()
            Catch ex As Exception

            End Try
            Try
                OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", True).SetValue(SettingKey, SettingValue)
            Catch ex As Exception
                SetSettingValue = False
            End Try

        End Function

        ''' <summary>
        ''' Loaded on first use from the hardware profile. While the profile gives no manufacturer,
        ''' every read runs GetClientInfo again.
        ''' </summary>
        Private ReadOnly Property t_manufacturer() As String
            Get
                If in_t_manufacturer = "" Then
                    GetClientInfo()
                End If
                Return in_t_manufacturer
            End Get
        End Property
        Private ReadOnly Property t_productname() As String
            Get
                If in_t_productname = "" Then
                    GetClientInfo()
                End If
                Return in_t_productname
            End Get
        End Property

        ''' <summary>
        ''' Fills both client info fields from the profile string. It runs only while either one is
        ''' still empty, so a filled pair never changes.
        ''' </summary>
        Private Sub GetClientInfo()
            Try
                If in_t_manufacturer = "" Or in_t_productname = "" Then

                    Dim SelfActivationInfo As String = GetSelfActivation_Info()
                    Dim InfoArray() As String = SelfActivationInfo.Split(";"c)

                    For ii As Integer = 0 To InfoArray.Length - 1
                        If InfoArray(ii).Split(":"c).GetValue(0) = "manufacturer" Then
                            in_t_manufacturer = InfoArray(ii).Split(":"c).GetValue(1)
                        ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "productname" Then
                            in_t_productname = InfoArray(ii).Split(":"c).GetValue(1)
                        End If
                    Next

                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Downloads a URL as UTF-8 text using the proxy mode stored under UseProxy. It returns ""
        ''' on any error.
        ''' </summary>
        Private Function SimplyGet(ByVal url As String) As String
            Dim objWebClient As New System.Net.WebClient
            Dim encoder As New Text.UTF8Encoding
            Dim webproxy As System.Net.WebProxy

            Dim proxyurl As String = ""
            Dim proxyport As String = ""
            Dim proxyusername As String = ""
            Dim proxypassword As String = ""

            webproxy = Nothing

            ' UseProxy "N" turns the proxy off. "A", or a missing value, uses the system proxy
            ' through AutoProxy. Any other value uses the stored ProxyUrl, ProxyPort and
            ' credentials.
            If Not (Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("UseProxy", "A") = "N") Then
                If (Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("UseProxy", "A") = "A") Then
                    AutoProxy(objWebClient)
                Else
                    proxyurl = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyUrl", ""), String)
                    proxyport = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyPort", ""), String)
                    proxyusername = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyUID", ""), String)
                    proxypassword = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyPassword", ""), String)

                    webproxy = New System.Net.WebProxy

                    If webproxy Is Nothing Then
                        objWebClient.Proxy = Nothing
                    Else
                        ' An empty ProxyUrl means a direct connection even in manual mode.
                        If proxyurl = "" Then
                            objWebClient.Proxy = Nothing
                        Else
                            ' The port is used only when numeric. With "8080" the proxy is host
                            ' plus 8080, while "" or "x8" uses ProxyUrl alone.
                            If proxyport = "" Then
                                webproxy = New System.Net.WebProxy(proxyurl)
                            ElseIf IsNumeric(proxyport) Then
                                webproxy = New System.Net.WebProxy(proxyurl, CInt(proxyport))
                            Else
                                webproxy = New System.Net.WebProxy(proxyurl)
                            End If

                            ' Credentials are attached only when a proxy user name is stored, and
                            ' the password may be empty.
                            If proxyusername <> "" Then
                                webproxy.Credentials = New System.Net.NetworkCredential(proxyusername, proxypassword)
                            End If

                            objWebClient.Proxy = webproxy
                        End If
                    End If

                End If
            Else
                objWebClient.Proxy = Nothing
                webproxy = Nothing
            End If

            Dim st As System.IO.Stream = Nothing
            Dim sr As System.IO.StreamReader = Nothing
            Try
                ' Opening the URL throws on HTTP and network errors, which end in the empty
                ' result.
                st = objWebClient.OpenRead(url)

                sr = New System.IO.StreamReader(st, encoder)
                Dim sb As New Text.StringBuilder
                Dim sLine As String = ""

                'Readin buffer
                sLine = sr.ReadLine
                sb.Append(sLine)
                ' Reading stops at the first line that is empty or only whitespace, or at end of
                ' stream, where ReadLine gives Nothing. Lines are joined with no separator, so
                ' "a", "b", "" yields "ab".
                Do While Trim$(sLine & "").Length > 0
                    'Write data to buffer
                    sLine = sr.ReadLine
                    sb.Append(sLine)
                Loop
                st.Close()
                ' The Finally block below also closes the reader and stream and disposes the
                ' client on both paths.
                SimplyGet = sb.ToString
            Catch ex As Exception
                SimplyGet = ""
            Finally
                If sr IsNot Nothing Then sr.Close()
                If st IsNot Nothing Then st.Close()
                objWebClient.Dispose()
            End Try

        End Function

        ''/**
        ' * Check the proxy setting from system and apply to the WebConnection
        ' * @param request The WebConnection to apply proxy
        ' */
        Private Sub AutoProxy(ByRef request As System.Net.WebClient)
            ' Copies the current user's system proxy settings onto the client. It uses the "http="
            ' entry when the list is per protocol and the default network credentials, and uses no
            ' proxy when proxying is disabled.
            Dim proxyEnable As Integer = 0
            Dim proxyServer As String = ""
            ' CreateSubKey creates the Internet Settings key if it is missing, so Key is not
            ' Nothing and the Close below can run.
            Dim Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\")
            Try
                ' A missing ProxyEnable makes the cast give 0. A failure in either read resets
                ' both values, which leaves the proxy disabled.
                proxyEnable = CType(Key.GetValue("ProxyEnable"), Integer)
                proxyServer = DirectCast(Key.GetValue("ProxyServer"), String)
            Catch ex As Exception
                proxyEnable = 0
                proxyServer = ""
            End Try
            Key.Close()
            If proxyEnable = 1 Then
                ' This changes a process-wide setting, so every later HTTP request in the service
                ' stops sending Expect: 100-continue.
                System.Net.ServicePointManager.Expect100Continue = False
                ' "http=p1:8080;https=p2:8443" gives "p1:8080". A plain "p1:8080" has no "http="
                ' entry and is used whole.
                Dim proxyServerArr() As String = proxyServer.Split(";"c)
                For Each serverInfo As String In proxyServerArr
                    If serverInfo.IndexOf("http=") >= 0 Then
                        proxyServer = serverInfo.Substring(serverInfo.IndexOf("http=") + 5)
                        Exit For
                    End If
                Next
                Dim proxy As New System.Net.WebProxy(proxyServer)
                proxy.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
                request.Proxy = proxy
            Else
                request.Proxy = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Sends one portal request through a PostData worker on its own thread and waits for its
        ''' reply text. It returns "" when the worker fails or the wait throws.
        ''' </summary>
        Private Function postData(ByVal rUrl As String, Optional ByVal dataStr As String = "", _
                                Optional ByVal TimeOut As Integer = 10, Optional ByVal inRequestPercentMode As String = "", _
                                Optional ByVal UseAPProxy As Boolean = False, Optional UseHttps As Boolean = True, Optional SID As String = "") As String
            Dim rstr As String = ""
            Dim OnPost As PostData = Nothing
            Dim actionstr As String
            Dim ReturnResult As String = ""
            Try
                ' The worker receives URL and body as one string joined by ";", so the first ";"
                ' separates them.
                actionstr = rUrl & ";" & dataStr
                Dim PostAsynchThread As System.Threading.Thread
                Dim startTime As Date
                Dim nowTime As Date
                Dim PostModDT As String
                Dim QueryAgain As Boolean
                PostModDT = ""
                Try

                Catch ex As Exception
                End Try
                If Logit Then EventLog.WriteEntry("AWS", "actionstr:" & actionstr, EventLogEntryType.Information)
                ' An empty SID means the default from GetSID.
                If SID = "" Then
                    OnPost = New PostData(actionstr, True, "1.0", ClientVersion, "0", GetSID, PostModDT, TimeOut, False)
                Else
                    OnPost = New PostData(actionstr, True, "1.0", ClientVersion, "0", SID, PostModDT, TimeOut, False)
                End If
                OnPost.logit = Logit
                OnPost.UseHttpsConn = UseHttps


                ' Loads the manufacturer and product before they are read, so the worker can send
                ' them with the request.
                GetClientInfo()

                Try
                    OnPost.BRIVETIX_MANU = t_manufacturer
                    OnPost.BRIVETIX_PROD = t_productname
                    OnPost.OS_VER = Environment.OSVersion.Version.Major & " " & Environment.OSVersion.Version.Minor
                Catch ex As Exception

                End Try
                ' UseAPProxy chooses PostDataByAPProxy as the worker method. Every caller shown
                ' passes False, so ResponseReceived runs.
                If UseAPProxy Then
                    PostAsynchThread = New System.Threading.Thread(AddressOf OnPost.PostDataByAPProxy)
                Else
                    PostAsynchThread = New System.Threading.Thread(AddressOf OnPost.ResponseReceived)
                End If

                PostAsynchThread.Start()
                startTime = Now
                nowTime = Now
                QueryAgain = True

                ' Spins until rstr moves off its WaitRstr placeholder, or reading it throws. An
                ' error marker is returned like any other reply, and any time limit is left to the
                ' worker's TimeOut.
                While QueryAgain
                    Try
                        If OnPost.rstr = OnPost.WaitRstr Then
                            'do nothing
                        ElseIf OnPost.rstr.IndexOf("ToYoStoreServerError") >= 0 Then
                            ReturnResult = OnPost.rstr
                            QueryAgain = False
                            Exit While
                        Else
                            ReturnResult = OnPost.rstr
                            QueryAgain = False
                            Exit While
                        End If
                    Catch ex As Exception
                        QueryAgain = False
                        Exit While
                    End Try

                    nowTime = Now

                End While

                OnPost = Nothing
            Catch ex As Exception

            End Try
            ' "" when nothing was received or an exception occurred.
            postData = ReturnResult
        End Function

        ''' <summary>
        ''' Returns the system default LANGID as a 16-bit value. It is used only when no language is
        ''' set.
        ''' </summary>
        Declare Function GetSystemDefaultLangID Lib "kernel32" () As Short

        ''' <summary>
        ''' Returns the language code in the server's underscore form, such as "en_US", from the
        ''' user or UI language. A code with no resource file becomes "en_US", as does any error.
        ''' </summary>
        Private Function LanguageSetCheck_ForServer() As String
            LanguageSetCheck_ForServer = ""
            Dim dw As Integer
            Try
                Try
                    ' GetLanguageSet normally returns a hyphen code such as "fr-fr", so the system
                    ' LANGID path runs only when it returns "".
                    iLanguageSetForServer = GetLanguageSet()
                    If iLanguageSetForServer = "" Then
                        ' Hex is padded to four digits, so 0x409 gives "409", then "0409", the
                        ' value name used in the Rfc1766 key.
                        dw = GetSystemDefaultLangID()
                        iLanguageSetForServer = Hex(dw)
                        If iLanguageSetForServer.Length = 1 Then
                            iLanguageSetForServer = "000" & iLanguageSetForServer
                        ElseIf iLanguageSetForServer.Length = 2 Then
                            iLanguageSetForServer = "00" & iLanguageSetForServer
                        ElseIf iLanguageSetForServer.Length = 3 Then
                            iLanguageSetForServer = "0" & iLanguageSetForServer
                        End If


                        ' Takes the part before ";" of the MIME database entry, and defaults to
                        ' "en-us" when that LANGID has no value.
                        iLanguageSetForServer = CType(OpenLocalMachineReg("SOFTWARE\Classes\MIME\Database\Rfc1766", False).GetValue(iLanguageSetForServer, "en-us"), String).Split(";"c).GetValue(0)
                    End If
                Catch ex2 As Exception
                End Try
                ' Codes already holding an underscore after the first character keep their case.
                ' Everything else is lower-cased, so the exact matches below see, for example,
                ' "zh-tw".
                If iLanguageSetForServer.IndexOf("_") > 0 Then
                Else
                    iLanguageSetForServer = iLanguageSetForServer.ToLower(Globalization.CultureInfo.InvariantCulture)
                End If

                ' Mapping uses the first two letters only, so "fr-ca" becomes "fr_FR" and "en-gb"
                ' becomes "en_US". A code shorter than two characters throws here and ends as
                ' "en_US".
                Dim s4a As String = iLanguageSetForServer.Substring(0, 2).ToLower(Globalization.CultureInfo.InvariantCulture)
                ' Only the five exact Chinese codes are rewritten, so "zh-tw" and "zh-hk" give
                ' "zh_TW" and "zh-sg" gives "zh_CN". Any other zh code passes through unchanged.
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
                    iLanguageSetForServer = "nb_NO"
                ElseIf s4a = "pl" Then
                    iLanguageSetForServer = "pl_PL"
                ElseIf s4a = "pt" Then
                    ' Only "pt-br", "pt" and "pt-pt" are mapped. Another pt variant is returned as
                    ' it came.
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
                    ' An unlisted language such as "hr-hr" is probed as "hr-hr.resx" under
                    ' WorkFolder\Language. "hr_HR" is used if the file exists and "en_US"
                    ' otherwise.
                    iLanguageSetForServer = iLanguageSetForServer.Substring(0, 2).ToLower(Globalization.CultureInfo.InvariantCulture) & "-" & iLanguageSetForServer.Substring(0, 2).ToLower(Globalization.CultureInfo.InvariantCulture)
                    If File.Exists(WorkFolder & "Language\" & iLanguageSetForServer & ".resx") Then
                        iLanguageSetForServer = iLanguageSetForServer.Substring(0, 2).ToLower(Globalization.CultureInfo.InvariantCulture) & "_" & iLanguageSetForServer.Substring(0, 2).ToUpper(Globalization.CultureInfo.InvariantCulture)
                    Else
                        iLanguageSetForServer = "en_US"
                    End If
                End If

            Catch ex As Exception
                ' Any failure, including a WorkFolder error, falls back to "en_US".
                iLanguageSetForServer = "en_US"
            End Try
            LanguageSetCheck_ForServer = iLanguageSetForServer
        End Function

        ''' <summary>
        ''' Returns the UI language in hyphen form. An explicit user choice wins when its resource
        ''' file exists. Otherwise the current UI culture, normalised by LanguageSetCheck, is used.
        ''' </summary>
        Private ReadOnly Property GetLanguageSet() As String
            Get

                ' UserLanguage already has "_" replaced by "-", so a stored "de_DE" is probed as
                ' "de-DE.resx".
                Dim UserLangSet As String = UserLanguage

                If UserLangSet = "" Then
                    Try
                        LanguageSet = Globalization.CultureInfo.CurrentUICulture.Name.ToLower(Globalization.CultureInfo.InvariantCulture)
                    Catch ex As Exception
                    End Try
                    LanguageSetCheck(LanguageSet)
                ElseIf File.Exists(WorkFolder & "Language\" & UserLangSet & ".resx") Then
                    ' The user's choice is used as stored, without the normalisation applied on
                    ' the other paths.
                    LanguageSet = UserLangSet
                Else
                    Try
                        LanguageSet = Globalization.CultureInfo.CurrentUICulture.Name.ToLower(Globalization.CultureInfo.InvariantCulture)
                    Catch ex As Exception
                    End Try
                    LanguageSetCheck(LanguageSet)
                End If
                GetLanguageSet = LanguageSet
            End Get
        End Property

        ''' <summary>
        ''' Rewrites the code in place into a supported hyphen code, ending in "en-us" when no
        ''' matching resource file exists under WorkFolder\Language. The parameter shadows the
        ''' LanguageSet field, and the field itself is what GetLanguageSet passes.
        ''' </summary>
        Private Sub LanguageSetCheck(ByRef LanguageSet As String)
            Try
                ' An empty input is replaced by the current UI culture, for example "fr-ca".
                If LanguageSet = "" Then
                    LanguageSet = Globalization.CultureInfo.CurrentUICulture.Name.ToLower(Globalization.CultureInfo.InvariantCulture)
                End If
                Try
                    Dim s4a As String = LanguageSet.Substring(0, 2).ToLower(Globalization.CultureInfo.InvariantCulture)
                    ' Chinese codes fold to zh-tw or zh-cn. Unlisted variants go by suffix, with
                    ' zh-tw as the default, so "zh-hant-tw" gives "zh-tw" and "zh-hans" also gives
                    ' "zh-tw".
                    If s4a = "zh" Then
                        If LanguageSet = "zh-tw" Then
                            LanguageSet = "zh-tw"
                        ElseIf LanguageSet = "zh-cn" Then
                            LanguageSet = "zh-cn"
                        ElseIf LanguageSet = "zh-hk" Then
                            LanguageSet = "zh-tw"
                        ElseIf LanguageSet = "zh-sg" Then
                            LanguageSet = "zh-cn"
                        ElseIf LanguageSet = "zh-mo" Then
                            LanguageSet = "zh-tw"
                        Else
                            If LanguageSet.EndsWith("-tw") Then
                                LanguageSet = "zh-tw"
                            ElseIf LanguageSet.EndsWith("-cn") Then
                                LanguageSet = "zh-cn"
                            Else
                                LanguageSet = "zh-tw"
                            End If
                        End If
                    ElseIf s4a = "en" Then
                        LanguageSet = "en-us"
                    ElseIf s4a = "fr" Then
                        LanguageSet = "fr-fr"
                    ElseIf s4a = "de" Then
                        LanguageSet = "de-de"
                    ElseIf s4a = "es" Then
                        LanguageSet = "es-es"
                    ElseIf s4a = "ru" Then
                        LanguageSet = "ru-ru"
                    ElseIf s4a = "it" Then
                        LanguageSet = "it-it"
                    ElseIf s4a = "ko" Then
                        LanguageSet = "ko-kr"
                    ElseIf s4a = "ja" Then
                        LanguageSet = "ja-jp"
                    ElseIf s4a = "ar" Then
                        LanguageSet = "ar-ae"
                    ElseIf s4a = "cs" Then
                        LanguageSet = "cs-cz"
                    ElseIf s4a = "da" Then
                        LanguageSet = "da-dk"
                    ElseIf s4a = "el" Then
                        LanguageSet = "el-gr"
                    ElseIf s4a = "fi" Then
                        LanguageSet = "fi-fi"
                    ElseIf s4a = "hu" Then
                        LanguageSet = "hu-hu"
                    ElseIf s4a = "nl" Then
                        LanguageSet = "nl-nl"
                    ElseIf s4a = "nb" Then
                        LanguageSet = "nb-no"
                    ElseIf s4a = "no" Then
                        LanguageSet = "nb-no"
                    ElseIf s4a = "pl" Then
                        LanguageSet = "pl-pl"
                    ElseIf s4a = "pt" Then
                        If LanguageSet = "pt-br" Then
                            LanguageSet = "pt-br"
                        ElseIf LanguageSet = "pt" Then
                            LanguageSet = "pt-pt"
                        ElseIf LanguageSet = "pt-pt" Then
                            LanguageSet = "pt-pt"
                        End If
                    ElseIf s4a = "sk" Then
                        LanguageSet = "sk-sk"
                    ElseIf s4a = "sv" Then
                        LanguageSet = "sv-se"
                    ElseIf s4a = "th" Then
                        LanguageSet = "th-th"
                    ElseIf s4a = "tr" Then
                        LanguageSet = "tr-tr"
                    ElseIf s4a = "vi" Then
                        LanguageSet = "vi-vn"
                    Else
                        ' For unlisted languages the two-letter prefix is doubled, "hr" into
                        ' "hr-hr", and kept only if that resource file exists.
                        LanguageSet = s4a & "-" & s4a
                        LanguageSet = LanguageSet.ToLower(Globalization.CultureInfo.InvariantCulture)
                        If File.Exists(WorkFolder & "Language\" & LanguageSet & ".resx") Then
                        Else
                            LanguageSet = "en-us"
                        End If
                    End If
                Catch ex As Exception
                    LanguageSet = "en-us"
                End Try
            Catch ex2 As Exception
                LanguageSet = "en-us"
            End Try
            ' Every result, including mapped ones such as "ko-kr", must have a resource file, or
            ' it becomes "en-us".
            If File.Exists(WorkFolder & "Language\" & LanguageSet & ".resx") Then
            Else
                LanguageSet = "en-us"
            End If
        End Sub

        ''' <summary>
        ''' The stored setting may use "_" or "-". Reads always return the hyphen form, while writes
        ''' store the value exactly as given.
        ''' </summary>
        Private Property UserLanguage() As String
            Get
                Return GetSettingValue("UserLanguage", "").Replace("_", "-")
            End Get
            Set(ByVal Value As String)
                SetSettingValue("UserLanguage", Value)
            End Set
        End Property

        ''' <summary>
        ''' Runs on a thread-pool thread when the timer fires. Stopping the timer first keeps the
        ''' auto-reset timer from running WowOP again every 100 ms.
        ''' </summary>
        Private Sub TimerAction(ByVal source As Object, ByVal e As Timers.ElapsedEventArgs)
            ActionTimer.Stop()
            ActionTimer.Enabled = False
            WowOP(HomeCloud_BriveriaID, HomeCloud_DevID, HomeCloud_reNew)

        End Sub

        ''' <summary>
        ''' Returns at once. WowOP runs about 100 ms later on the timer's thread, with this reNew.
        ''' Empty IDs keep the previously stored values.
        ''' </summary>
        Private Sub RunWow(ByVal BriveriaID As String, ByVal DevID As String, ByVal reNew As Boolean) Implements ITorviNia.RunWow
            HomeCloud_reNew = reNew
            Try
                If String.IsNullOrEmpty(BriveriaID) = False Then
                    HomeCloud_BriveriaID = BriveriaID
                End If
                If String.IsNullOrEmpty(DevID) = False Then
                    HomeCloud_DevID = DevID
                End If

            Catch ex As Exception

            End Try
            ' Removing before adding keeps exactly one Elapsed subscription, however often RunWow
            ' is called, so WowOP runs once per tick and not once per earlier call.
            RemoveHandler ActionTimer.Elapsed, AddressOf TimerAction
            AddHandler ActionTimer.Elapsed, AddressOf TimerAction
            ' Setting the interval and starting again also restarts a tick still pending, so rapid
            ' calls combine into one WowOP run with the latest arguments.
            ActionTimer.Interval = 100
            ActionTimer.Enabled = True
            ActionTimer.Start()
        End Sub

        ''' <summary>
        ''' Checks wake-on-WAN support with the configured server, records the result in marker
        ''' files, enables and registers or disables according to the Wow.on file, and hooks resume
        ''' events once support is known.
        ''' </summary>
        Private Sub WowOP(ByVal BriveriaID As String, ByVal DevID As String, ByVal reNew As Boolean)
            Try
                ' Creates the folder that holds the config and marker files. CreateDirectory does
                ' nothing if the folder already exists.
                System.IO.Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\BRIVERIA\WOW")
            Catch ex As Exception

            End Try
            Try
                If String.IsNullOrEmpty(BriveriaID) = False Then
                    HomeCloud_BriveriaID = BriveriaID
                End If
                If String.IsNullOrEmpty(DevID) = False Then
                    HomeCloud_DevID = DevID
                End If

            Catch ex As Exception

            End Try
            Try
                ' Support is checked again on every call, so the marker files always follow the
                ' most recent check.
                If objWow Is Nothing Then objWow = New LibraryWow.Wow
                ' The support result is kept on disk as Wow.Support or Wow.NoSupport, with exactly
                ' one present afterwards. PowerStateChange reads Wow.Support.
                ' The wake-on-WAN server is taken from the settings, with the fixed address as default.
                If objWow.Wow_Support(GetSettingValue("WowServerIP", "203.0.113.10"), GetSettingValue("WowServerPort", "8888")).isSupport Then
                    isWowSupport = True
                    System.IO.File.Create(OMNISTORE_WowSupport_File).Dispose()
                    System.IO.File.Delete(OMNISTORE_WowNoSupport_File)
                Else
                    isWowSupport = False
                    System.IO.File.Delete(OMNISTORE_WowSupport_File)
                    System.IO.File.Create(OMNISTORE_WowNoSupport_File).Dispose()
                End If
            Catch ex As Exception

            End Try
            Try
                ' Enabling happens only when the config file exists, support is confirmed, and
                ' this is the first run or reNew is True. Without the config file, Disable runs
                ' twice on every call.
                If System.IO.File.Exists(OMNISTORE_Wow_ConfigFile) Then
                    If isWowInit = False Or reNew Then
                        If isWowSupport Then
                            objWow.Wow_Enable(HomeCloud_BriveriaID, HomeCloud_DevID)
                            objWow.Wow_Register(HomeCloud_BriveriaID, HomeCloud_DevID)
                            isWowInit = True
                        End If
                    End If
                Else
                    ' If the support check threw before objWow was created, this call throws and
                    ' the Catch skips the disabling.
                    objWow.Wow_Disable()
                    objWow.Wow_Disable()
                End If
            Catch ex As Exception

            End Try

            Try
                If isWowSupport Then
                    ' The power event handler is attached once, and only after a successful
                    ' support check.
                    If ps Is Nothing Then
                        ps = New PowerStates
                        AddHandler ps.PowerStateEvent, AddressOf PowerStateChange
                    End If
                End If
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' After an automatic resume from sleep, brings the wake-on-WAN state back in line with the
        ''' Wow.on file, using the IDs stored earlier. Other power states are ignored.
        ''' </summary>
        Private Sub PowerStateChange(ByVal stateResume As String)
            Try
                If stateResume = "Resume Automatic" Then
                    If Not System.IO.File.Exists(OMNISTORE_WowSupport_File) Then Exit Sub
                    If objWow Is Nothing Then Exit Sub
                    ' With the config present, the feature is disabled twice and then enabled and
                    ' registered again for a fresh state after resume.
                    If System.IO.File.Exists(OMNISTORE_Wow_ConfigFile) Then
                        objWow.Wow_Disable()
                        objWow.Wow_Disable()
                        objWow.Wow_Enable(HomeCloud_BriveriaID, HomeCloud_DevID)
                        objWow.Wow_Register(HomeCloud_BriveriaID, HomeCloud_DevID)
                    Else
                        ' Without the config, it is enabled once and then disabled twice, ending
                        ' disabled.
                        objWow.Wow_Enable(HomeCloud_BriveriaID, HomeCloud_DevID)
                        objWow.Wow_Disable()
                        objWow.Wow_Disable()
                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Produces the encrypted newregister XML without posting it. Its elements match those of
        ''' API_NewRegister for the same hardware profile and credentials. A failure returns "ERR:"
        ''' followed by the message instead of XML.
        ''' </summary>
        Private Function NewRegisterString(ByVal UserID As String, ByVal UserPWD As String, ByVal SID As String) As String Implements ITorviNia.NewRegisterString
            Dim NewRegisterString_Out As String = ""
            Dim NewRegisterString_midout As String = ""
            Dim RegisterInfo As NewRegister_Return = New NewRegister_Return
            Dim NewRegisterString_UserProvison As NewRegister_Provison = New NewRegister_Provison
            Dim NewRegisterString_UserInfo As NewRegister_UserInfo = New NewRegister_UserInfo
            Dim SelfActivationInfo As String = ""

            Try

                NewRegisterString_UserProvison.IgnoreHardwareData = False
                SelfActivationInfo = GetSelfActivation_Info()
                Dim InfoArray() As String = SelfActivationInfo.Split(";"c)
                For ii As Integer = 0 To InfoArray.Length - 1
                    If InfoArray(ii).Split(":"c).GetValue(0) = "manufacturer" Then
                        NewRegisterString_UserProvison.manufacturer = CType(InfoArray(ii).Split(":"c).GetValue(1), String)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "productname" Then
                        NewRegisterString_UserProvison.productname = CType(InfoArray(ii).Split(":"c).GetValue(1), String)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "machineid" Then
                        NewRegisterString_UserProvison.machineid = CType(InfoArray(ii).Split(":"c).GetValue(1), String)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "mac" Then
                        NewRegisterString_UserProvison.mac = CType(InfoArray(ii).Split(":"c).GetValue(1), String)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "uuid" Then
                        NewRegisterString_UserProvison.uuid = CType(InfoArray(ii).Split(":"c).GetValue(1), String)
                    End If
                Next

                ' A missing MAC is sent as the fixed text MAC_ADDR_NA rather than as an empty
                ' element.
                If NewRegisterString_UserProvison.mac = "" Then
                    NewRegisterString_UserProvison.mac = "MAC_ADDR_NA"
                End If

                NewRegisterString_UserProvison.clienttype = "0"
                NewRegisterString_UserProvison.clientversion = ClientVersion

                Dim XMLdoc As System.Xml.XmlDocument
                Dim Node As System.Xml.XmlElement
                Dim rNode As System.Xml.XmlElement

                XMLdoc = New System.Xml.XmlDocument()
                rNode = XMLdoc.CreateElement("newregister")
                XMLdoc.AppendChild(rNode)

                Node = XMLdoc.CreateElement("language", "")
                Node.InnerText = LanguageSetCheck_ForServer()
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("service", "")
                Node.InnerText = "1"
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("time", "")
                Node.InnerText = Format(Now, "yyyy/MM/dd HH:mm:ss")
                rNode.AppendChild(Node)


                If NewRegisterString_UserProvison.IgnoreHardwareData Then
                    Node = XMLdoc.CreateElement("ignorehardwaredata", "")
                    Node.InnerText = "1"
                    rNode.AppendChild(Node)
                    Node = XMLdoc.CreateElement("provision", "")
                    rNode.AppendChild(Node)
                    Dim SNode As System.Xml.XmlElement
                    SNode = XMLdoc.CreateElement("clienttype", "")
                    SNode.InnerText = NewRegisterString_UserProvison.clienttype
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("clientversion", "")
                    SNode.InnerText = NewRegisterString_UserProvison.clientversion
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("manufacturer", "")
                    SNode.InnerText = NewRegisterString_UserProvison.manufacturer
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("productname", "")
                    SNode.InnerText = NewRegisterString_UserProvison.productname
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("machineid", "")
                    SNode.InnerText = NewRegisterString_UserProvison.machineid
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("uuid", "")
                    SNode.InnerText = NewRegisterString_UserProvison.uuid
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("mac", "")
                    SNode.InnerText = NewRegisterString_UserProvison.mac
                    Node.AppendChild(SNode)

                Else
                    Node = XMLdoc.CreateElement("ignorehardwaredata", "")
                    Node.InnerText = "0"
                    rNode.AppendChild(Node)

                    Node = XMLdoc.CreateElement("provision", "")
                    rNode.AppendChild(Node)
                    Dim SNode As System.Xml.XmlElement
                    SNode = XMLdoc.CreateElement("clienttype", "")
                    SNode.InnerText = NewRegisterString_UserProvison.clienttype
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("clientversion", "")
                    SNode.InnerText = NewRegisterString_UserProvison.clientversion
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("manufacturer", "")
                    SNode.InnerText = NewRegisterString_UserProvison.manufacturer
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("productname", "")
                    SNode.InnerText = NewRegisterString_UserProvison.productname
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("machineid", "")
                    SNode.InnerText = NewRegisterString_UserProvison.machineid
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("uuid", "")
                    SNode.InnerText = NewRegisterString_UserProvison.uuid
                    Node.AppendChild(SNode)
                    SNode = XMLdoc.CreateElement("mac", "")
                    SNode.InnerText = NewRegisterString_UserProvison.mac
                    Node.AppendChild(SNode)
                End If
                Node = XMLdoc.CreateElement("hashpwd", "")
                Node.InnerText = UserPWD
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("email", "")
                Node.InnerText = UserID
                rNode.AppendChild(Node)
                Node = XMLdoc.CreateElement("userid", "")
                Node.InnerText = UserID
                rNode.AppendChild(Node)

                ' This UserInfo is never filled in, so gender, the strings and educationlevel are
                ' all omitted. The only user element emitted is isnewssubscribed with "0", because
                ' its default is False.
                If NewRegisterString_UserInfo.gender <> Type_gender.Unknow Then
                    Node = XMLdoc.CreateElement("gender", "")
                    If NewRegisterString_UserInfo.gender = Type_gender.M Then
                        Node.InnerText = "M"
                        rNode.AppendChild(Node)
                    ElseIf NewRegisterString_UserInfo.gender = Type_gender.F Then
                        Node.InnerText = "F"
                        rNode.AppendChild(Node)
                    End If
                End If
                If NewRegisterString_UserInfo.careercode <> "" Then
                    Node = XMLdoc.CreateElement("careercode", "")
                    Node.InnerText = NewRegisterString_UserInfo.careercode
                    rNode.AppendChild(Node)
                End If
                If NewRegisterString_UserInfo.isnewssubscribed = False Then
                    Node = XMLdoc.CreateElement("isnewssubscribed", "")
                    Node.InnerText = "0"
                    rNode.AppendChild(Node)
                End If
                If NewRegisterString_UserInfo.firstname <> "" Then
                    Node = XMLdoc.CreateElement("firstname", "")
                    Node.InnerText = NewRegisterString_UserInfo.firstname
                    rNode.AppendChild(Node)
                End If
                If NewRegisterString_UserInfo.lastname <> "" Then
                    Node = XMLdoc.CreateElement("lastname", "")
                    Node.InnerText = NewRegisterString_UserInfo.lastname
                    rNode.AppendChild(Node)
                End If
                If NewRegisterString_UserInfo.address <> "" Then
                    Node = XMLdoc.CreateElement("address", "")
                    Node.InnerText = NewRegisterString_UserInfo.address
                    rNode.AppendChild(Node)
                End If
                If NewRegisterString_UserInfo.zipcode <> "" Then
                    Node = XMLdoc.CreateElement("zipcode", "")
                    Node.InnerText = NewRegisterString_UserInfo.zipcode
                    rNode.AppendChild(Node)
                End If
                If NewRegisterString_UserInfo.country <> "" Then
                    Node = XMLdoc.CreateElement("country", "")
                    Node.InnerText = NewRegisterString_UserInfo.country
                    rNode.AppendChild(Node)
                End If
                If NewRegisterString_UserInfo.incomelevel <> "" Then
                    Node = XMLdoc.CreateElement("incomelevel", "")
                    Node.InnerText = NewRegisterString_UserInfo.incomelevel
                    rNode.AppendChild(Node)
                End If
                If NewRegisterString_UserInfo.educationlevel > 0 Then
                    Node = XMLdoc.CreateElement("educationlevel", "")
                    Node.InnerText = NewRegisterString_UserInfo.educationlevel
                    rNode.AppendChild(Node)
                End If
                If NewRegisterString_UserInfo.birthday <> "" Then
                    Node = XMLdoc.CreateElement("birthday", "")
                    Node.InnerText = NewRegisterString_UserInfo.birthday
                    rNode.AppendChild(Node)
                End If

                NewRegisterString_midout = XMLdoc.OuterXml()
                Node = Nothing
                rNode = Nothing
                XMLdoc = Nothing

                If Logit Then EventLog.WriteEntry("AWS", "NewRegisterString XML: " & NewRegisterString_midout, EventLogEntryType.Information)
                ' Encrypted in a single layer with no machine key, which is the layer that
                ' XmlReturnStatus removes on the way back.
                Dim objRijndael As New CRijndael
                NewRegisterString_midout = objRijndael.StringEncrypt(NewRegisterString_midout, "")
                objRijndael = Nothing
            Catch ex As Exception
                If Logit Then EventLog.WriteEntry("AWS", "NewRegisterString Err: " & ex.Message, EventLogEntryType.Error)
                ' Callers can tell an error from encrypted output by the "ERR:" prefix.
                NewRegisterString_midout = "ERR:" & ex.Message
            End Try

            Return NewRegisterString_midout
        End Function
        ''' <summary>
        ''' Registers the account with the hardware profile and reacts to the first status. Statuses
        ''' 3 and 256 retry once with ignorehardwaredata set. Status 255 obtains auto-issued
        ''' credentials and renames that account to the user's. Any other status is returned as it
        ''' stands.
        ''' </summary>
        Private Function NewRegister(ByVal UserID As String, ByVal UserPWD As String, ByVal SID As String) As String Implements ITorviNia.NewRegister
            Dim NewRegisterOP_Out As String = ""
            Dim RegisterInfo As NewRegister_Return = New NewRegister_Return
            Dim NewRegisterOP_UserProvison As NewRegister_Provison = New NewRegister_Provison
            Dim NewRegisterOP_UserInfo As NewRegister_UserInfo = New NewRegister_UserInfo
            Dim SelfActivationInfo As String = ""

            Try

                NewRegisterOP_UserProvison.IgnoreHardwareData = False
                SelfActivationInfo = GetSelfActivation_Info()
                Dim InfoArray() As String = SelfActivationInfo.Split(";"c)
                For ii As Integer = 0 To InfoArray.Length - 1
                    If InfoArray(ii).Split(":"c).GetValue(0) = "manufacturer" Then
                        NewRegisterOP_UserProvison.manufacturer = CType(InfoArray(ii).Split(":"c).GetValue(1), String)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "productname" Then
                        NewRegisterOP_UserProvison.productname = CType(InfoArray(ii).Split(":"c).GetValue(1), String)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "machineid" Then
                        NewRegisterOP_UserProvison.machineid = CType(InfoArray(ii).Split(":"c).GetValue(1), String)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "mac" Then
                        NewRegisterOP_UserProvison.mac = CType(InfoArray(ii).Split(":"c).GetValue(1), String)
                    ElseIf InfoArray(ii).Split(":"c).GetValue(0) = "uuid" Then
                        NewRegisterOP_UserProvison.uuid = CType(InfoArray(ii).Split(":"c).GetValue(1), String)
                    End If
                Next

                If NewRegisterOP_UserProvison.mac = "" Then
                    NewRegisterOP_UserProvison.mac = "MAC_ADDR_NA"
                End If

                NewRegisterOP_UserProvison.clienttype = "0"
                NewRegisterOP_UserProvison.clientversion = ClientVersion

                RegisterInfo = API_NewRegister(NewRegisterOP_UserProvison, _
                            LanguageSetCheck_ForServer(), UserID.Trim(), UserPWD.Trim(), _
                            NewRegisterOP_UserInfo, "1", "", "")

                If Logit Then EventLog.WriteEntry("AWS", "NewRegister 1: " & RegisterInfo.stratus, EventLogEntryType.Information)
                If RegisterInfo.stratus = "0" Then
                    NewRegisterOP_Out = "0"
                ElseIf RegisterInfo.stratus = "3" Then
                    ' Retries the same request with ignorehardwaredata "1", and the retry's status
                    ' becomes the result.
                    NewRegisterOP_UserProvison.IgnoreHardwareData = True
                    RegisterInfo = API_NewRegister(NewRegisterOP_UserProvison, _
                            LanguageSetCheck_ForServer(), UserID.Trim(), UserPWD.Trim(), _
                            NewRegisterOP_UserInfo, "1", "", "")
                    If Logit Then EventLog.WriteEntry("AWS", "NewRegister 2: " & RegisterInfo.stratus, EventLogEntryType.Information)
                    If RegisterInfo.stratus = "0" Then
                        NewRegisterOP_Out = "0"
                    Else
                        NewRegisterOP_Out = RegisterInfo.stratus
                    End If

                ElseIf RegisterInfo.stratus = "255" Then
                    ' Status 255 goes through self-activation with the caller's SID. If that
                    ' returns "0", API_UpdateLogin moves the auto account to the user's ID and
                    ' password. Otherwise the self-activation status is returned.
                    Dim objlogin As SelfActivation_Return = GetSelfActivationInfo(UserID.Trim(), UserPWD.Trim(), SID)
                    If objlogin.stratus = "0" Then
                        Dim ss1 As String = API_UpdateLogin(UserID.Trim(), UserPWD.Trim(), UserID.Trim(), objlogin.AutoUserID, objlogin.AutiUserPwd)
                        If Logit Then EventLog.WriteEntry("AWS", "UpdateLogin 1: " & RegisterInfo.stratus, EventLogEntryType.Information)
                        If ss1 = "0" Then
                            NewRegisterOP_Out = "0"
                        Else
                            NewRegisterOP_Out = ss1
                        End If
                    Else
                        NewRegisterOP_Out = objlogin.stratus
                    End If

                ElseIf RegisterInfo.stratus = "256" Then
                    ' Handled in the same way as status 3: one retry with the hardware flag set.
                    NewRegisterOP_UserProvison.IgnoreHardwareData = True
                    RegisterInfo = API_NewRegister(NewRegisterOP_UserProvison, _
                            LanguageSetCheck_ForServer(), UserID.Trim(), UserPWD.Trim(), _
                            NewRegisterOP_UserInfo, "1", "", "")
                    If Logit Then EventLog.WriteEntry("AWS", "NewRegister 3: " & RegisterInfo.stratus, EventLogEntryType.Information)
                    If RegisterInfo.stratus = "0" Then
                        NewRegisterOP_Out = "0"
                    Else
                        NewRegisterOP_Out = RegisterInfo.stratus
                    End If
                ElseIf RegisterInfo.stratus = "234" Then
                    NewRegisterOP_Out = "234"
                Else
                    ' Any other status, including "" when the request failed, is returned to the
                    ' caller unchanged.
                    NewRegisterOP_Out = RegisterInfo.stratus
                End If

            Catch ex As Exception
                If Logit Then EventLog.WriteEntry("AWS", "NewRegisterOP Err: " & ex.Message, EventLogEntryType.Error)
                ' Exceptions outside the helpers, such as parsing a malformed profile entry,
                ' surface as "ERR:" text.
                NewRegisterOP_Out = "ERR:" & ex.Message
            End Try

            Return NewRegisterOP_Out
        End Function

        ''' <summary>
        ''' Decrypts the single layer added by NewRegisterString's format and returns
        ''' newregister/status, or "" when decryption, parsing or the lookup fails.
        ''' </summary>
        Private Function XmlReturnStatus(ByVal InXml As String) As String Implements ITorviNia.XmlReturnStatus
            Dim NewInXml As String = ""
            Dim rStatus As String = ""
            Dim XmlReturnStatus_Out As String
            Try
                Dim objRijndael As New CRijndael
                ' A decryption failure throws into the Catch, leaving the result "".
                NewInXml = objRijndael.StringDecrypt(InXml, "")
                objRijndael = Nothing
                If Logit Then EventLog.WriteEntry("AWS", "XmlReturnStatus XML: " & NewInXml, EventLogEntryType.Information)
                Dim XMLdoc As System.Xml.XmlDocument
                XMLdoc = New System.Xml.XmlDocument()
                XMLdoc.XmlResolver = Nothing
                XMLdoc.LoadXml(NewInXml)
                Dim nodes As System.Xml.XmlNodeList = XMLdoc.SelectNodes("newregister")

                If nodes.Count = 0 Then
                    Exit Try
                End If
                '' newregister
                If nodes.Item(0).SelectNodes("status").Count = 0 Then
                    Exit Try
                End If
                rStatus = nodes.Item(0).SelectNodes("status").Item(0).InnerText
            Catch ex As Exception
                If Logit Then EventLog.WriteEntry("AWS", "XmlReturnStatus Err: " & ex.Message, EventLogEntryType.Error)
            End Try
            ' "" when the root is not newregister or it has no status element.
            XmlReturnStatus_Out = rStatus
            Return XmlReturnStatus_Out
        End Function

        ''' <summary>
        ''' No state or dependency is checked, so True only shows that the service host answered.
        ''' </summary>
        Private Function IsAlive() As Boolean Implements ITorviNia.IsAlive
            IsAlive = True
        End Function

    End Class

End Module
