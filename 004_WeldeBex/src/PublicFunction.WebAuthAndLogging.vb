' Provides the shared helpers of this partial class for web sign-in, size display, folder cleanup,
' backup filtering, log4net logging, shortcut creation and per-user registry flags.
' GetWebAuthenString builds a newline-separated record of user ID, password MD5, a millisecond
' timestamp and the password, then encrypts it; GetWebAuthenStringUrlEncode and GetRelayState wrap
' it or device details for use in URLs. Every debugLog overload ends in the typed overload, which
' calls InitLog the first time it finds the shared logger empty. InitLog configures log4net with
' the folder from LogFilePath. The registry helpers use the current user's ID key, falling back to
' GetUID when no user ID is passed.
Imports System.Management
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports log4net
Imports log4net.Layout
Imports log4net.Appender
Imports System.IO
Imports System.Web
Partial Public Class PublicFunction


#Region "Private Object"
    ''' <summary>
    ''' LogFilePath calls GetWorkIDInfo when any of these is empty; an unassigned String is Nothing,
    ''' which VB's = also treats as equal to "".
    ''' </summary>
    Dim strServiceAPFileName As String
    Dim strPanelAPFileName As String
    Dim strWorkID As String

    ''' <summary>
    ''' Filled by Get_MANU_PROD, then sent by GetRelayState as the device mode and maker parameters.
    ''' </summary>
    Dim BRIVETIX_MANU As String
    Dim BRIVETIX_PROD As String

    ''' <summary>
    ''' Shared by all instances; GetMD5 and GetCRC32 both delegate to it.
    ''' </summary>
    Private Shared inCrc32 As crc32

    ''' <summary>
    ''' Shared loggers: log and log_Error are set by InitLog, generallog by debugLog_general, and
    ''' logpath keeps the folder LogFilePath built last, so a failed rebuild reuses the earlier
    ''' value.
    ''' </summary>
    Friend Shared log As log4net.ILog
    Friend Shared log_Error As log4net.ILog
    Friend Shared generallog As log4net.ILog
    Friend Shared logpath As String
#End Region


#Region "Size String"

    ''' <summary>
    ''' Divides by 1024 until the value drops under 1024 and formats it to two decimals with
    ''' FormatNumber, which follows the current culture; for example 1536 gives "1.50 KB" and
    ''' 5,000,000 gives "4.77 MB".
    ''' </summary>
    Public Function SizeStrFromLength(ByVal length As Long, Optional ByVal SizeZeroShowWording As String = "0 Byte") As String
        Dim ret As String = ""
        Try
            ' Negative lengths also get the zero wording.
            If length <= 0 Then
                ret = SizeZeroShowWording
                Return ret
            End If

            Dim KBT As String = ""
            Dim MBT As String = ""
            Dim GBT As String = ""
            Dim gMB As Double = 0

            Dim zx As String = "."

            gMB = length / 1024
            If gMB < 1024 Then
                ' Values under about 102 bytes are raised to 0.1, so 50 bytes shows "0.10 KB"
                ' rather than "0.05 KB".
                If gMB < 0.1 Then gMB = 0.1
                KBT = FormatNumber(gMB, 2)
                ret = KBT & " KB"
                Return ret
            End If

            gMB = length / 1024 / 1024
            If gMB < 1024 Then
                MBT = FormatNumber(gMB, 2)
                ret = MBT & " MB"
                Return ret
            End If

            gMB = length / 1024 / 1024 / 1024
            If gMB < 1024 Then
                GBT = FormatNumber(gMB, 2)
                ret = GBT & " GB"
                Return ret
            End If

            ' TB is the last unit, so 2048 TB shows as "2,048.00 TB".
            gMB = gMB / 1024

            GBT = FormatNumber(gMB, 2)

            ret = GBT & " TB"

        Catch ex As Exception
            ' On failure ret is still "", so the caller gets an empty string.
            debugLog(PublicFunction.debugType.Log_Error, "PF SizeStrFromLength Err:" & length)
        End Try

        Return ret
    End Function

#End Region

#Region "GetWebAuthenStringUrlEncode"
    ''' <summary>
    ''' Calls GetWebAuthenString with no arguments, so the token carries the current user's stored
    ''' ID and password.
    ''' </summary>
    Public Function GetWebAuthenStringUrlEncode() As String
        Return HttpUtility.UrlEncode(GetWebAuthenString())
    End Function
    Public Function GetRelayState(ByVal sgdomain As String) As String
        ' Runs before BRIVETIX_PROD and BRIVETIX_MANU are read below.
        Get_MANU_PROD()

        Dim NewSGDomainBuilder As New System.Text.StringBuilder

        If sgdomain.ToLower.StartsWith("http:") = True Or _
            sgdomain.ToLower.StartsWith("https:") = True Then

        Else
            NewSGDomainBuilder.Append("https://")
        End If
        NewSGDomainBuilder.Append(sgdomain)
        NewSGDomainBuilder.Append("?x-asc-sid=")
        ' SID fills both the session ID and the device ID parameters.
        NewSGDomainBuilder.Append(SID)
        NewSGDomainBuilder.Append("&x-asc-sid-version=")
        NewSGDomainBuilder.Append(ClientVersion)
        NewSGDomainBuilder.Append("&x-asc-device-id=")
        NewSGDomainBuilder.Append(SID)
        NewSGDomainBuilder.Append("&x-asc-device-name=")
        ' GetMachineName returns Base64, whose '+', '/' and '=' are escaped by the outer encoding
        ' pass.
        NewSGDomainBuilder.Append(GetMachineName)
        NewSGDomainBuilder.Append("&x-asc-device-mode=")
        NewSGDomainBuilder.Append(BRIVETIX_PROD)
        NewSGDomainBuilder.Append("&x-asc-device-maker=")
        NewSGDomainBuilder.Append(BRIVETIX_MANU)
        NewSGDomainBuilder.Append("&x-asc-os-version=")
        NewSGDomainBuilder.Append(GetWindowsVersionName)

        ' The built URL is URL-encoded as a whole, since it travels as the RelayState value.
        Dim _relay As String = "?RelayState=" & UrlEncode(NewSGDomainBuilder.ToString, System.Text.Encoding.UTF8)
        Return _relay
    End Function

    ''' <summary>
    ''' Encodes one character at a time with HttpUtility.UrlEncode and uppercases only characters
    ''' that changed, so ":" becomes "%3A" while letters keep their case; a space becomes "+".
    ''' </summary>
    Private Shared Function UrlEncode(ByVal temp As String, ByVal encoding As System.Text.Encoding) As String
        Dim result As New Text.StringBuilder()
        Dim c As String
        Dim e As String
        Dim j As Integer
        j = 0
        Do While (j < temp.Length)
            c = temp.Chars(j).ToString()
            e = HttpUtility.UrlEncode(c, encoding)
            If c = e Then
                result.Append(c)
            Else
                result.Append(e.ToUpper())
            End If
            j += 1
        Loop
        Return result.ToString
    End Function
#End Region

#Region "GetWebAuthenString"
    ''' <summary>
    ''' With no arguments it uses GetUID and the stored userPassword. A stored value with an
    ''' "Encrypt" or "Encrypt2" prefix is decrypted twice: first with the key from GetPC_ID or
    ''' GetPC_ID2, then with an empty key. Any other stored value is used as it is. An empty
    ''' decryption result makes the method return "". The record is then encrypted with an empty
    ''' key.
    ''' </summary>
    Public Function GetWebAuthenString(Optional ByVal NowUserID As String = "", Optional ByVal NowUserPWd As String = "") As String

        Dim wbstring As String = ""
        Dim longnowtimestamp As Long
        Dim intnowrandom As Integer
        Dim strMachineID As String
        Dim strMachineID2 As String
        longnowtimestamp = Now.Ticks
        intnowrandom = longnowtimestamp Mod 17

        strMachineID = GetPC_ID()
        strMachineID2 = GetPC_ID2()

        'Check NowUserID
        If NowUserID = "" Then NowUserID = GetUID

        If NowUserPWd = "" Then

            NowUserPWd = userPassword

            ' Split(":")(1) is only the text between the first and second colons, so a decrypted
            ' payload can't itself contain a colon.
            If NowUserPWd.Split(CChar(":")).GetValue(0) = "Encrypt" Then
                NowUserPWd = ObsazaAES_StringDecrypt(ObsazaAES_StringDecrypt(NowUserPWd.Split(CChar(":")).GetValue(1), strMachineID), "")
                If NowUserPWd = "" Then Return ""
            ElseIf NowUserPWd.Split(CChar(":")).GetValue(0) = "Encrypt2" Then
                NowUserPWd = ObsazaAES_StringDecrypt(ObsazaAES_StringDecrypt(NowUserPWd.Split(CChar(":")).GetValue(1), strMachineID2), "")
                If NowUserPWd = "" Then Return ""
            End If
        Else

        End If
        Dim PD_MD5 As String = ""

        ' The MD5 is taken over the UTF-8 bytes of the plain password, so the server receives both
        ' the hash and the password.
        PD_MD5 = GetMD5(Text.Encoding.UTF8.GetBytes(NowUserPWd))

        wbstring = NowUserID & ControlChars.Lf
        wbstring &= PD_MD5 & ControlChars.Lf

        ' Unix time in whole seconds times 1000.
        Dim intLaTiCounter As Long = DateDiff(DateInterval.Second, New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc), DateTime.UtcNow) * 1000
        wbstring &= intLaTiCounter.ToString
        ' Each of the four fields ends in a line feed: ID, MD5, timestamp, password.
        wbstring &= ControlChars.Lf & NowUserPWd & ControlChars.Lf
        wbstring = ObsazaAES_StringEncrypt(wbstring, "")

        Return wbstring

    End Function
#End Region

#Region "10 Web Country Language Set"
    ''' <summary>
    ''' Lowercases LanguageSetForServer and keeps it only if it is one of ten supported codes;
    ''' "ZH_TW" becomes "zh_tw", while "pt_br" or a hyphenated "zh-tw" falls back to "en_us".
    ''' </summary>
    Public Function GetWeb10CountryLanguageSet() As String
        Dim rList As String = ""

        Dim RNowLangSet As String = ""

        RNowLangSet = LanguageSetForServer.ToLower(System.Globalization.CultureInfo.InvariantCulture)

        If RNowLangSet = "en_us" Then rList = RNowLangSet
        If RNowLangSet = "zh_tw" Then rList = RNowLangSet
        If RNowLangSet = "ja_jp" Then rList = RNowLangSet
        If RNowLangSet = "de_de" Then rList = RNowLangSet
        If RNowLangSet = "fr_fr" Then rList = RNowLangSet
        If RNowLangSet = "zh_cn" Then rList = RNowLangSet
        If RNowLangSet = "it_it" Then rList = RNowLangSet
        If RNowLangSet = "ko_kr" Then rList = RNowLangSet
        If RNowLangSet = "es_es" Then rList = RNowLangSet
        If RNowLangSet = "ru_ru" Then rList = RNowLangSet

        If rList = "" Then rList = "en_us"
        Return rList

    End Function
#End Region

#Region "DeleteAllMaskedSubFolders"
    ''' <summary>
    ''' Clears ReadOnly and then System so the later FileInfo.Delete on the same path is not refused
    ''' for these attributes.
    ''' </summary>
    Private Sub RemoveReadOnlyOnFile(ByVal path As String)
        Dim attributes As FileAttributes = File.GetAttributes(path)
        If (attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
            attributes = attributes And Not FileAttributes.ReadOnly
            File.SetAttributes(path, attributes)
        End If
        ' attributes was already updated above, so this write keeps ReadOnly cleared while it
        ' removes System.
        If (attributes And FileAttributes.System) = FileAttributes.System Then
            File.SetAttributes(path, attributes And Not FileAttributes.System)
        End If
    End Sub
    ''' <summary>
    ''' Walks the subfolders of StartPath, which itself is never deleted. With an empty mask every
    ''' subfolder is removed. With a mask, only folders whose name equals it exactly,
    ''' case-sensitively, are removed, and folders that don't match are searched deeper. For
    ''' example, with mask "tmp", A\tmp goes and A stays.
    ''' </summary>
    Public Sub DeleteAllMaskedSubFolders(ByVal StartPath As String, Optional ByVal mask As String = "")
        Try
            debugLog(PublicFunction.debugType.Log_Info, "DeleteAllMaskedSubFolders StartPath=" & StartPath)
            Dim dir As New DirectoryInfo(StartPath)
            Dim di() As DirectoryInfo = dir.GetDirectories()
            Dim filelist() As FileInfo

            For Each dirs As DirectoryInfo In di
                ' Or evaluates both sides, so mask must not be Nothing.
                If mask.Length = 0 Or (dirs.Name = mask) Then
                    filelist = dirs.GetFiles
                    For Each curfile As FileInfo In filelist
                        RemoveReadOnlyOnFile(curfile.FullName)
                        debugLog(PublicFunction.debugType.Log_Info, "FullName = " & curfile.FullName)
                        curfile.Delete()
                    Next
                    ' Recursing without a mask makes every nested folder match, so files at each
                    ' depth have their attributes cleared and are deleted before the recursive
                    ' Directory.Delete.
                    DeleteAllMaskedSubFolders(dirs.FullName)
                    System.IO.Directory.Delete(dirs.FullName & "\", True)

                Else
                    DeleteAllMaskedSubFolders(dirs.FullName, mask)
                End If
            Next

        Catch ex As Exception
            ' An exception stops only the loop at this depth; each recursive call has its own Try.
            debugLog(PublicFunction.debugType.Log_Error, "DeleteAllMaskedSubFolders Err:" & ex.Message)
        End Try
    End Sub
#End Region

#Region "IsFitemCanBackup"
    Public Function IsFitemCanBackup(ByVal FitemPath As String) As Boolean
        Try

            Dim boolCannotCopy As Boolean = False
            Dim strCurrentPath As String = ""
            Dim strExceptionStartString As String = ""   'don't remove the item starting with this string
            Dim boolDoingAutoTesting As Boolean = False


            strExceptionStartString = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            strExceptionStartString = strExceptionStartString.Substring(0, strExceptionStartString.LastIndexOf("\"))
            strExceptionStartString &= "\"

            Dim strDesktopDriver As String = ""
            ' The first two characters give the drive, such as "C:".
            strDesktopDriver = strExceptionStartString.Substring(0, 2)

            Try

                Try
                    'Some Items maybe NULL, skip it
                    If FitemPath.EndsWith(":") Or FitemPath.EndsWith(":\") Or FitemPath.Trim.Length = "1" Then
                        'this item is unknow
                        boolDoingAutoTesting = True
                    End If
                Catch ex As Exception

                End Try

                If System.IO.File.Exists(FitemPath) = True Then

                    Dim info As System.IO.FileInfo _
                        = New System.IO.FileInfo(FitemPath)
                    If (info.Attributes And System.IO.FileAttributes.System) <> 0 Then
                        'this item is system file, cannot copy or delete
                        boolCannotCopy = True
                    End If
                    info = Nothing
                ElseIf System.IO.Directory.Exists(FitemPath) = True Then

                    ' FileInfo.Attributes reads the attributes of any existing path, so this also
                    ' works for folders.
                    Dim info As System.IO.FileInfo _
                        = New System.IO.FileInfo(FitemPath)
                    If (info.Attributes And System.IO.FileAttributes.System) <> 0 Then
                        'this item is system file, cannot copy or delete
                        boolCannotCopy = True
                    End If
                    info = Nothing
                End If

                ' Both checks are case-insensitive prefix tests: same drive as the profile, then
                ' inside the profile folder.
                If FitemPath.ToLower(System.Globalization.CultureInfo.InvariantCulture).IndexOf(strDesktopDriver.ToLower(System.Globalization.CultureInfo.InvariantCulture)) = 0 Then
                    'this item is under Desktop Driver
                    If FitemPath.ToLower(System.Globalization.CultureInfo.InvariantCulture).IndexOf(strExceptionStartString.ToLower(System.Globalization.CultureInfo.InvariantCulture)) = 0 Then

                    Else
                        boolCannotCopy = True
                    End If
                End If

            Catch ex As Exception

            End Try

            If boolCannotCopy = True Then
                'this item is Inaccessible, Can't Bakup 
                Return False
            ElseIf boolDoingAutoTesting = True Then

                Return False
            Else
                Return True
            End If


        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region


    Public ReadOnly Property LogFilePath()
        Get
            Try

                If strServiceAPFileName = "" _
                    Or strPanelAPFileName = "" _
                    Or strWorkID = "" _
                    Or strProductFullName = "" Then
                    GetWorkIDInfo()
                End If

            Catch ex As Exception

            End Try
            Try
                logpath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                    System.IO.Path.DirectorySeparatorChar & _
                    ProductFullName & System.IO.Path.DirectorySeparatorChar

            Catch ex As Exception

            End Try
            Return logpath & ("Logs")

        End Get
    End Property

    ''' <summary>
    ''' Sets the LogPath and Guid global properties before XmlConfigurator.Configure reads the
    ''' config file from WorkFolder, so the appenders set up during configuration can see them. If
    ''' anything throws, log stays Nothing, and the next debugLog call tries InitLog again.
    ''' </summary>
    Private Sub InitLog()

        Dim current As Process = Process.GetCurrentProcess
        Dim name As String

        Try
            name = current.ProcessName
            log4net.GlobalContext.Properties("LogPath") = LogFilePath
            log4net.GlobalContext.Properties("Guid") = "-" & name

            log4net.Config.XmlConfigurator.Configure(New System.IO.FileInfo(WorkFolder & "XpClient.config"))

            log = log4net.LogManager.GetLogger("XpClient")
            log_Error = log4net.LogManager.GetLogger("Errorlog")

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Levels whose numeric value is above 4 are written as info, and all others as errors.
    ''' </summary>
    Public Overloads Sub debugLog2(ByVal LogFrom As String, ByVal LogMsg As String, Optional ByVal LogLevel As LogLevel = LogLevel.Msg)
        If LogLevel > 4 Then
            debugLog(PublicFunction.debugType.Log_Info, LogFrom & "-" & LogMsg)
        Else
            debugLog(PublicFunction.debugType.Log_Error, LogFrom & "-" & LogMsg)
        End If
    End Sub
    ''' <summary>
    ''' Only LogLevel.isError goes to the error level; every other level is written as info.
    ''' </summary>
    Public Overloads Sub debugLog(ByVal strLog As String, ByVal elv As LogLevel)
        If elv = LogLevel.isError Then
            debugLog(PublicFunction.debugType.Log_Error, strLog)
        Else
            debugLog(PublicFunction.debugType.Log_Info, strLog)
        End If

    End Sub

    ''' <summary>
    ''' Both steps swallow exceptions, so logging never throws to its caller; a debugType other than
    ''' Log_Error or Log_Info writes nothing.
    ''' </summary>
    Public Overloads Sub debugLog(ByVal type As debugType, ByVal strLog As String)


        Try
            If log Is Nothing Then
                InitLog()
            End If
        Catch ex As Exception

        End Try

        Try
            If type = PublicFunction.debugType.Log_Error Then
                log.Error(strLog)
            ElseIf type = PublicFunction.debugType.Log_Info Then
                log.Info(strLog)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Login, network and server-connect failures get named Error entries on the error logger.
    ''' Every other type is written at Info level, with &amp; turning the enum into its numeric
    ''' value. A failure here is reported through the main logger.
    ''' </summary>
    Public Sub debugLog_Error(ByVal EType As Log_Error_Type, ByVal strLog As String)
        Try
            If log_Error Is Nothing Then
                InitLog()
            End If
        Catch ex As Exception

        End Try
        Try

            Select Case EType
                Case PublicFunction.Log_Error_Type.LoginFail
                    log_Error.Error("LoginFail: " & strLog)
                Case PublicFunction.Log_Error_Type.NetworkError
                    log_Error.Error("NetworkError: " & strLog)
                Case PublicFunction.Log_Error_Type.ServerConnectError
                    log_Error.Error("ServerConnectError: " & strLog)
                Case Else
                    log_Error.Info("ErrorEvent " & EType & ": " & strLog)
            End Select

        Catch ex As Exception
            debugLog(PublicFunction.debugType.Log_Error, "debugLog_Error Error:" & ex.Message)
        End Try
    End Sub

#Region "debugLog"
    ''' <summary>
    ''' Reconfigures log4net on every call with LogPath set to a fixed folder under ApplicationData.
    ''' GlobalContext and XmlConfigurator are process-wide, so each call replaces the LogPath that
    ''' InitLog set. The message is always written at Error level.
    ''' </summary>
    Public Sub debugLog_general(ByVal strLog As String)
        Dim current As Process = Process.GetCurrentProcess
        Dim name As String
        Try
            name = current.ProcessName
            log4net.GlobalContext.Properties("LogPath") = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) _
            & System.IO.Path.DirectorySeparatorChar & "AWS_General" & System.IO.Path.DirectorySeparatorChar & "Logs"
            log4net.GlobalContext.Properties("Guid") = "-" & name
            log4net.Config.XmlConfigurator.Configure(New System.IO.FileInfo(WorkFolder & "XpClient.config"))
            generallog = log4net.LogManager.GetLogger("XpClient")
        Catch ex As Exception

        End Try

        Try
            generallog.Error(strLog)
        Catch ex As Exception
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Truncates the name to 20 characters and returns the Base64 of its UTF-8 bytes, so "PC1"
    ''' gives "UEMx" and a 20-character ASCII name gives 28 characters; it returns "" on failure.
    ''' </summary>
    Public Function GetMachineName() As String
        Dim ret As String = ""
        Dim sMachnineName As String = System.Environment.MachineName
        Try
            If sMachnineName.Length > 20 Then
                sMachnineName = sMachnineName.Substring(0, 20)
            End If

            Dim bytContent() As Byte
            bytContent = System.Text.Encoding.UTF8.GetBytes(sMachnineName)
            ret = System.Convert.ToBase64String(bytContent) '內容轉成base64
        Catch ex As Exception

        End Try


        Return ret
    End Function

    ''' <summary>
    ''' Builds the .lnk path by adding a backslash only when creationDir lacks one. Any COM or file
    ''' error returns False instead of throwing.
    ''' </summary>
    Public Function CreateShortCut(ByVal shortcutName As String, ByVal creationDir As String, _
                      ByVal targetFullpath As String, ByVal workingDir As String, _
                      ByVal iconFile As String, ByVal iconNumber As Integer) As Boolean
        Try
            Dim myTargetShortcut As IWshRuntimeLibrary.IWshShortcut

            Dim wshShell As IWshRuntimeLibrary.WshShell = New IWshRuntimeLibrary.WshShell()
            'don't use WshShellClass;
            myTargetShortcut = wshShell.CreateShortcut( _
            creationDir & IIf(creationDir.EndsWith("\"), "", "\") & shortcutName & ".lnk")
            'document the target of the link. This properties carries
            'the path and file name of the actual file ..
            myTargetShortcut.TargetPath = targetFullpath
            'Carries level of the IWshRuntimeLibrary.WindowStyle for
            'the link
            myTargetShortcut.WindowStyle = 1 'Normal Window
            'A free form string ( as entered by user) containing a
            'description of the link


            myTargetShortcut.Description = shortcutName
            'Carriers the working directory for the link
            myTargetShortcut.WorkingDirectory = workingDir
            'Define the first icon the shortcut uses
            myTargetShortcut.IconLocation = iconFile & ", " & iconNumber
            'Attribute change does not effect system until this 
            'method is called
            myTargetShortcut.Save()
            wshShell = Nothing

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function GetMD5(ByRef DataB() As Byte) As String

        ' The hashing is done by the shared inCrc32 instance.
        Return inCrc32.Data_MD5(DataB)
    End Function
    Public Function GetCRC32(ByRef trunkBodyBinary() As Byte) As Integer
        ' Reads the first four bytes of the hash as an Int32 in the platform's byte order.
        Return BitConverter.ToInt32(inCrc32.ComputeHash(trunkBodyBinary), 0)
    End Function

    'AWS_Enable
    Public Property AWS_Enable() As Boolean
        Get
            ' Stored as the string "1" or "0"; a missing value or any other content reads as
            ' False. If the read throws, the BackupSetting subkey is created under the user's key
            ' and the read is tried once more. If that also fails, Result keeps its default False.
            Dim Result As Boolean
            Try
                Result = (OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue(Backup_EnableName, "") = "1")
            Catch ex As Exception
                Try
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID, True).CreateSubKey("BackupSetting")
                    Result = (OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", False).GetValue(Backup_EnableName, "") = "1")
                Catch ex1 As Exception

                End Try
            End Try
            Return Result
        End Get

        Set(ByVal Value As Boolean)

            ' Makes sure the BackupSetting subkey exists before the value is written. The value is
            ' stored as a string to match the getter's comparison with "1".
            Try
                If OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True) Is Nothing Then
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID, True).CreateSubKey("BackupSetting")
                End If
            Catch ex As Exception
                Try
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID, True).CreateSubKey("BackupSetting")
                Catch ex1 As Exception

                End Try
            End Try

            If Value Then
                Try
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue(Backup_EnableName, "1")
                Catch ex As Exception
                End Try
            Else
                Try
                    OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\BackupSetting", True).SetValue(Backup_EnableName, "0")
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
#Region "SetFunctionWizardHadRun"

    ''' <summary>
    ''' Writes "WizardFinish_" plus FunctionName under the user's key and the RegKeyName subkey,
    ''' both created if missing. Clearing writes "" rather than deleting the value;
    ''' CheckFunctionWizardHadRun treats anything except "1" as not run. Every failure returns
    ''' silently.
    ''' </summary>
    Public Sub SetFunctionWizardHadRun(ByVal RegKeyName As String, ByVal FunctionName As String, ByVal userid As String, Optional ByVal HadRun As Boolean = True)
        Dim rk As Microsoft.Win32.RegistryKey
        Dim rk1 As Microsoft.Win32.RegistryKey

        Try

            If userid = "" Then
                rk = Microsoft.Win32.Registry.CurrentUser.CreateSubKey( _
                    GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID, _
                    Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            Else
                rk = Microsoft.Win32.Registry.CurrentUser.CreateSubKey( _
                    GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & userid, _
                    Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If
        Catch ex As Exception

            Exit Sub
        End Try


        If rk Is Nothing Then

            Exit Sub
        End If

        Try
            rk1 = rk.CreateSubKey(RegKeyName, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        Catch ex As Exception
            Exit Sub
        End Try

        If rk1 Is Nothing Then
            Exit Sub
        End If

        Try
            If HadRun Then
                rk1.SetValue("WizardFinish_" & FunctionName, "1")
            Else
                rk1.SetValue("WizardFinish_" & FunctionName, "")
            End If

        Catch ex As Exception

        End Try

    End Sub
    Public Function CheckFunctionWizardHadRun(ByVal RegKeyName As String, ByVal FunctionName As String, ByVal userid As String) As Boolean
        Dim rk As Microsoft.Win32.RegistryKey
        Dim rk1 As Microsoft.Win32.RegistryKey

        Try

            ' With no known user ID and none passed, the answer is False and the registry is not
            ' touched.
            If USERID_Is_Null And userid = "" Then
                Return False
            End If

            Try
                If userid = "" Then
                    ' CreateSubKey also creates missing keys, so a check can leave empty keys
                    ' behind.
                    rk = Microsoft.Win32.Registry.CurrentUser.CreateSubKey( _
                        GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID, _
                        Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                Else
                    rk = Microsoft.Win32.Registry.CurrentUser.CreateSubKey( _
                        GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & userid, _
                        Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                End If


            Catch ex As Exception
                Return False
            End Try


            If rk Is Nothing Then
                Return False
            End If

            Try
                rk1 = rk.CreateSubKey(RegKeyName, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            Catch ex As Exception
                Return False
            End Try

            If rk1 Is Nothing Then
                Return False
            End If

            If rk1.GetValue("WizardFinish_" & FunctionName, "") = "1" Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Marks a wizard to run again by writing "1" to "WizardRunAgain_" plus FunctionName. It opens
    ''' the key the same way as SetFunctionWizardHadRun and also returns silently on any failure.
    ''' </summary>
    Public Sub SetFunctionWizardRunAgain(ByVal RegKeyName As String, ByVal FunctionName As String, ByVal userid As String)
        Dim rk As Microsoft.Win32.RegistryKey
        Dim rk1 As Microsoft.Win32.RegistryKey

        Try
            If userid = "" Then
                rk = Microsoft.Win32.Registry.CurrentUser.CreateSubKey( _
                    GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & GetUID, _
                    Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            Else
                rk = Microsoft.Win32.Registry.CurrentUser.CreateSubKey( _
                    GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore\") & userid, _
                    Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If

        Catch ex As Exception
            Exit Sub
        End Try


        If rk Is Nothing Then
            Exit Sub
        End If

        Try
            rk1 = rk.CreateSubKey(RegKeyName, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        Catch ex As Exception
            Exit Sub
        End Try

        If rk1 Is Nothing Then
            Exit Sub
        End If

        Try
            rk1.SetValue("WizardRunAgain_" & FunctionName, "1")
        Catch ex As Exception
        End Try

    End Sub
#End Region

End Class
