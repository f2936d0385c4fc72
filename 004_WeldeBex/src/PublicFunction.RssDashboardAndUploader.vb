' Helpers for a desktop client, grouped into a few areas. RSS state, dashboard flags and sync
' counters are read and written through GetSettingValue and SetSettingValue. The dashboard,
' uploader, log files and a storage shortcut are found and started by process name, registry paths
' and the WorkFolder and TempFolder prefixes. Upload and action logs are appended as timestamped
' text lines. Strings and byte arrays are encrypted or decrypted, either through an external AES
' helper or through RijndaelManaged with a key and IV derived from the same string.
Imports Microsoft.Win32
Imports System.Text
Imports System.Xml
Imports System.Management
Imports System.IO.Path
Imports System.Security.Cryptography

Partial Public Class PublicFunction

#Region "RSS"

    ''' <summary>
    ''' Setting names under which the three RSS properties below store their values.
    ''' </summary>
    Private Rss_News_LastModified_Name As String = "Rss_News_LastModified"
    Private Rss_News_ETag_Name As String = "Rss_News_ETag"
    Private Rss_News_LastItemTag_Name As String = "Rss_News_LastItemTag"


    Public Property Rss_News_LastModified() As String
        Get
            Return GetSettingValue(Rss_News_LastModified_Name, "", False)
        End Get
        Set(ByVal value As String)
            SetSettingValue(Rss_News_LastModified_Name, value, False)
        End Set
    End Property

    Public Property Rss_News_ETag() As String
        Get
            Return GetSettingValue(Rss_News_ETag_Name, "", False)
        End Get
        Set(ByVal value As String)
            SetSettingValue(Rss_News_ETag_Name, value, False)
        End Set
    End Property

    ''' <summary>
    ''' Stored as text; the getter returns Nothing (DateTime.MinValue) whenever the stored text is
    ''' empty or is not a valid date.
    ''' </summary>
    Public Property Rss_News_LastItemTag() As DateTime
        Get
            Dim DateStr As String
            DateStr = GetSettingValue(Rss_News_LastItemTag_Name, "", False)
            If IsDate(DateStr) Then
                ' Assigns to the property name, so this value is what the getter returns.
                Rss_News_LastItemTag = CDate(DateStr)
            Else
                Rss_News_LastItemTag = Nothing
            End If
        End Get
        Set(ByVal value As DateTime)
            SetSettingValue(Rss_News_LastItemTag_Name, value, False)
        End Set
    End Property
#End Region

#Region "DashBoard"



    ''' <summary>
    ''' Opens the storage view unless both registry views hold the hide marker. The storage folder
    ''' path is copied from the machine key into the user key first, so the user copy always follows
    ''' the machine value.
    ''' </summary>
    Public Sub RunBrivetixStorage()
        Dim q2 As String = ""
        Dim q3 As String = ""
        ' Compared against the registry value as given; the comparison is late-bound between an
        ' Object and a String.
        Dim isDisableBRIVERIA As String = "30332E30"
        Try
            ' OpenSubKey returns Nothing for a missing key, so GetValue then throws and control
            ' moves to the Catch below, which checks only the Wow6432Node view.
            Dim isDisableBRIVERIAString As Object = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\MyComputer\NameSpace\{d6044399-0b9e-4084-a9ac-c4b7c7800fcf}").GetValue("HideBriveriaStorage", "")
            ' Both views must hold the marker to return. If the native view holds any other value,
            ' the method goes on without reading the 32-bit view.
            If isDisableBRIVERIAString = isDisableBRIVERIA Then
                Dim isDisableBRIVERIAString32 As Object = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Explorer\MyComputer\NameSpace\{d6044399-0b9e-4084-a9ac-c4b7c7800fcf}").GetValue("HideBriveriaStorage", "")
                If isDisableBRIVERIAString32 = isDisableBRIVERIA Then
                    Return
                End If
            End If
        Catch ex As Exception
            ' Native view unreadable: the 32-bit view alone decides, and if that also fails the
            ' method returns without doing anything.
            Try
                Dim isDisableBRIVERIAString32 As Object = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Explorer\MyComputer\NameSpace\{d6044399-0b9e-4084-a9ac-c4b7c7800fcf}").GetValue("HideBriveriaStorage", "")
                If isDisableBRIVERIAString32 = isDisableBRIVERIA Then
                    Return
                End If
            Catch ex2 As Exception
                Return
            End Try
        End Try

        Try
            ' If the user key is missing this line throws before the inner Try runs, so q3 stays
            ' empty and both machine reads are skipped.
            q2 = Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("PATH", "")
            Try
                q3 = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\OBSAZA\OmniStore\YoStore").GetValue("PATH", "")
            Catch ex As Exception
            Finally
                ' Runs in Finally, so the native machine key is tried whenever the Wow6432Node
                ' read failed or gave an empty path.
                Try
                    If q3 = "" Then
                        q3 = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("PATH", "")
                    End If
                Catch ex As Exception
                End Try
            End Try
        Catch ex As Exception
        End Try

        Try
            ' Only writes when the two differ. For example, an empty user value and a machine
            ' value of "D:\Store" copies "D:\Store" into the user key. The key is opened writable
            ' here, and a missing key makes SetValue throw, which is swallowed.
            If q2 <> q3 Then
                Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore", True).SetValue("PATH", q3)
            End If
        Catch ex As Exception
        End Try

        Try
            ' Major version 6 and above takes the shortcut route; older systems open the namespace
            ' folder through explorer.
            If System.Environment.OSVersion.Version.Major >= 6 Then

                Dim VRUrlPath As String = ""
                VRUrlPath = q3
                ' Adds a separator only when missing: "D:\Store" and "D:\Store\" both give
                ' "D:\Store\Briveria WebStorage.lnk". An empty q3 gives a path starting at "\".
                VRUrlPath = VRUrlPath & IIf(VRUrlPath.EndsWith("\"), "", "\") & "Briveria WebStorage.lnk"

                ShellApi.ShellExecute(IntPtr.Zero, "", VRUrlPath, "", q3, 1)
            Else
                Dim systemPath As String = ""
                systemPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System)
                ' Turns the system folder into the explorer path, e.g. "C:\Windows\System32"
                ' becomes "C:\WINDOWS\explorer.exe"; the rest of the path is upper-cased by
                ' ToUpper.
                systemPath = systemPath.ToUpper.Replace("SYSTEM32", "explorer.exe")
                Dim startInfo As New System.Diagnostics.ProcessStartInfo(systemPath)
                ' Opens a shell namespace path of two class IDs; the second is the same ID as the
                ' registry key checked at the top.
                startInfo.Arguments = " /n, ::{20D04FE0-3AEA-1069-A2D8-08002B30309D}\::{D6044399-0B9E-4084-A9AC-C4B7C7800FCF}"
                Try
                    startInfo.UseShellExecute = True
                    startInfo.Verb = "open"
                    System.Diagnostics.Process.Start(startInfo)
                Catch ex As Exception
                End Try
                startInfo = Nothing
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds the binary digits from the least significant end by repeated halving. The result is
    ''' left-padded with zeros to 32 characters.
    ''' </summary>
    Public Function DecToBin(ByVal dec As Integer) As String
        Dim tmpValue As String = ""
        Dim sum As Integer = dec
        Dim nodeValue As Integer = 0
        ' Trace for 6: remainder 0 gives "0" and sum becomes 3; 3 is odd, so "10", sum 2, then
        ' halved to 1; the final 1 gives "110", padded to 32 characters. Zero and negative input
        ' never enter the loop, so they give 32 zeros.
        If sum = 1 Then
            tmpValue = "1"
        Else
            While sum > 1
                If sum Mod 2 = 1 Then
                    tmpValue = "1" & tmpValue
                    ' Makes the value even before halving, so the division at the halving step is
                    ' exact and CInt's rounding never applies.
                    sum = sum - 1
                Else
                    tmpValue = "0" & tmpValue
                End If
                If sum > 1 Then
                    sum = CInt(sum / 2)
                    If sum = 1 Then
                        tmpValue = "1" & tmpValue
                        Exit While
                    End If
                End If
            End While
        End If

        While tmpValue.Length < 32
            tmpValue = "0" & tmpValue

        End While
        Return tmpValue
    End Function


    ''' <summary>
    ''' Starts the dashboard executable only when no process with that name is running, so repeated
    ''' calls do not start a second copy.
    ''' </summary>
    Public Sub RunDashBoard(Optional ByVal NotLoadNS As Boolean = False)
        Dim DashBoardProcess() As System.Diagnostics.Process
        DashBoardProcess = Nothing
        Try
            DashBoardProcess = System.Diagnostics.Process.GetProcessesByName("BriveriaWSDashBoard")
        Catch ex As Exception
        End Try
        If DashBoardProcess.Length <= 0 Then
            Dim systemPath As String = ""
            systemPath = WorkFolder
            ' WorkFolder is joined without a separator, so it must already end with one.
            Dim startInfo As New System.Diagnostics.ProcessStartInfo(systemPath & "BriveriaWSDashBoard.exe")
            Try
                startInfo.UseShellExecute = True
                If NotLoadNS Then
                    ' Passed only when NotLoadNS is True; otherwise no arguments are given.
                    startInfo.Arguments = " /s"
                End If
                startInfo.Verb = "open"
                System.Diagnostics.Process.Start(startInfo)
            Catch ex As Exception
            End Try
            startInfo = Nothing
        End If
        DashBoardProcess = Nothing
    End Sub

    ''' <summary>
    ''' A one-shot request slot shared with the dashboard process through a setting. Reading a
    ''' non-empty value clears it, so each request is seen only once.
    ''' </summary>
    Public Property DashBoardShowForm() As DashBoardShowFormType
        Get
            Dim tmpValue As String
            tmpValue = GetSettingValue("DBShowForm", "", False)
            If tmpValue = "" Then
                Return DashBoardShowFormType.Show_None
            Else
                ' Cleared before decoding, so an unknown value is consumed too and maps to
                ' Show_None.
                SetSettingValue("DBShowForm", "", False)
                If tmpValue = "1" Then
                    Return DashBoardShowFormType.Show_BackupSetting
                ElseIf tmpValue = "2" Then
                    Return DashBoardShowFormType.Show_AccountInfo
                ElseIf tmpValue = "3" Then
                    Return DashBoardShowFormType.Show_UploadList
                ElseIf tmpValue = "4" Then
                    Return DashBoardShowFormType.Show_UpdateLogin
                ElseIf tmpValue = "5" Then
                    Return DashBoardShowFormType.Show_Login
                ElseIf tmpValue = "6" Then
                    Return DashBoardShowFormType.Show_Config
                ElseIf tmpValue = "7" Then
                    Return DashBoardShowFormType.Show_Login_NeedShowNS
                ElseIf tmpValue = "8" Then
                    Return DashBoardShowFormType.Show_Config_Backup
                Else
                    Return DashBoardShowFormType.Show_None
                End If
            End If
        End Get
        Set(ByVal value As DashBoardShowFormType)
            ' Ensures the dashboard is started before the request is stored. Trim turns the enum
            ' into its numeric text, and only the digits 1 to 8 decode back to a form in the
            ' getter.
            RunDashBoard()
            SetSettingValue("DBShowForm", Trim(value), False)
        End Set
    End Property

    ''' <summary>
    ''' Read-and-clear mailbox: the getter returns the stored text and empties the setting, so a
    ''' second read returns "" until the setter runs again.
    ''' </summary>
    Public Property PopNewPopWindows() As String
        Get
            Dim tmpStr As String
            tmpStr = GetSettingValue("NewPop", "", False)
            SetSettingValue("NewPop", "", False)
            Return tmpStr
        End Get
        Set(ByVal value As String)
            SetSettingValue("NewPop", value, False)
        End Set
    End Property

#End Region

#Region "Uploader"

    ''' <summary>
    ''' Gives TempFolder + "Log\" + Gid + ".txt", e.g. Gid "42" maps to "...Log\42.txt". TempFolder
    ''' must end with a separator. If the folder cannot be created the error is swallowed and the
    ''' path is still returned.
    ''' </summary>
    Public Function Upload_GetLogFilePathByGid(ByVal Gid As String) As String
        Dim filePath As String = ""
        filePath = TempFolder
        filePath += "Log"
        Try
            If Not IO.Directory.Exists(filePath) Then IO.Directory.CreateDirectory(filePath)
        Catch ex As Exception
        End Try
        filePath += "\" & Gid & ".txt"
        Return filePath
    End Function

    Public Sub Upload_WriteErrorToLogFIle(ByVal Gid As String, ByVal LogString As String)
        Dim LogPath As String = Upload_GetLogFilePathByGid(Gid)
        Dim sw As IO.StreamWriter = Nothing
        Try
            ' True opens in append mode, creating the file when absent. Each call adds one line of
            ' "yyyy/MM/dd HH:mm:ss", four spaces, then the text; any I/O error drops the line
            ' silently.
            sw = New IO.StreamWriter(LogPath, True)
            sw.WriteLine(Format(Now, "yyyy/MM/dd HH:mm:ss") + "    " + LogString)
        Catch ex As Exception
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If
        End Try
    End Sub

    Public Sub Upload_OpenErrorLog(ByVal Gid As String)
        Dim LogPath As String = Upload_GetLogFilePathByGid(Gid)
        Dim startInfo As System.Diagnostics.ProcessStartInfo
        Try
            ' Opens the log with the shell's default handler for .txt. A missing file makes
            ' Process.Start throw, and that is swallowed.
            startInfo = New System.Diagnostics.ProcessStartInfo(LogPath)
            startInfo.UseShellExecute = True
            startInfo.Verb = "open"
            System.Diagnostics.Process.Start(startInfo)
        Catch ex As Exception
        Finally
            startInfo = Nothing
        End Try
    End Sub

#End Region


#Region "RSA"

    ''' <summary>
    ''' Returns a file's length when FPath is a file. Otherwise it sums every file under the folder,
    ''' recursing into subfolders.
    ''' </summary>
    Public Function GetFolderSize(ByVal FPath As String) As Long
        Try
            If System.IO.File.Exists(FPath) Then
                Dim finfo As New System.IO.FileInfo(FPath)
                Return finfo.Length
            End If
        Catch ex As Exception
        End Try

        ' Uses the function name as the running total. If listing fails partway, the sum reached
        ' so far is returned; a folder that does not exist gives 0.
        GetFolderSize = 0
        Try
            Dim FileList() As String = System.IO.Directory.GetFiles(FPath)
            Dim FilePath As String
            If FileList.Length > 0 Then
                For Each FilePath In FileList
                    Dim finfo As System.IO.FileInfo
                    ' A file that cannot be read is skipped, leaving the total unchanged.
                    Try
                        finfo = New System.IO.FileInfo(FilePath)
                        GetFolderSize = GetFolderSize + finfo.Length
                    Catch ex As Exception
                    Finally
                        finfo = Nothing
                    End Try
                Next
            End If
            Dim GFolderList() As String = System.IO.Directory.GetDirectories(FPath)
            If GFolderList.Length > 0 Then
                For Each FilePath In GFolderList
                    ' Recursive call: for a folder holding a 10-byte file and a subfolder with a
                    ' 5-byte file, the total is 15.
                    GetFolderSize = GetFolderSize + GetFolderSize(FilePath)
                Next
            End If
        Catch ex As Exception
        End Try
    End Function

#End Region

#Region "Private Function"
#Region "UploaderOPFolder"

    ''' <summary>
    ''' Returns UploaderOPFolder only if the folder exists after the creation attempt, otherwise "".
    ''' Callers can test for the empty string instead of catching errors.
    ''' </summary>
    Public Function CreateLocalUploaderFolder() As String
        CreateLocalUploaderFolder = ""
        Try
            If Not System.IO.Directory.Exists(UploaderOPFolder) Then System.IO.Directory.CreateDirectory(UploaderOPFolder)
        Catch ex As Exception
        End Try
        If System.IO.Directory.Exists(UploaderOPFolder) Then
            CreateLocalUploaderFolder = UploaderOPFolder
        End If
    End Function

    ''' <summary>
    ''' True when at least one process named "BriveriaWSUploader" is found. A failed lookup leaves
    ''' the array Nothing and gives False.
    ''' </summary>
    Public Function UploaderRunning() As Boolean
        UploaderRunning = False
        Dim ToolBarProcess() As System.Diagnostics.Process
        ToolBarProcess = Nothing
        Try
            ToolBarProcess = System.Diagnostics.Process.GetProcessesByName("BriveriaWSUploader")
        Catch ex As Exception
        End Try
        Try

            If ToolBarProcess Is Nothing Then
                UploaderRunning = False
            ElseIf ToolBarProcess.Length > 0 Then
                UploaderRunning = True
            Else
                UploaderRunning = False
            End If


        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Chooses one log file per action type; any other type falls back to ActionLog.txt. Each
    ''' record is one line with time, action and status separated by Chr(2), so a reader can split
    ''' on that character.
    ''' </summary>
    Public Function ActionLog(ByVal ActionLog_Type As ActionLogType, ByVal Action As String, ByVal Status As String) As Boolean
        Dim LogPath As String = TempFolder + "ActionLog.txt"
        If ActionLog_Type = PublicFunction.ActionLogType.Sync Then
            LogPath = TempFolder + "ActionLog_Sync.txt"
        ElseIf ActionLog_Type = PublicFunction.ActionLogType.Backup Then
            LogPath = TempFolder + "ActionLog_Backup.txt"
        ElseIf ActionLog_Type = PublicFunction.ActionLogType.Upload Then
            LogPath = TempFolder + "ActionLog_Upload.txt"
        ElseIf ActionLog_Type = PublicFunction.ActionLogType.Download Then
            LogPath = TempFolder + "ActionLog_Download.txt"
        End If
        Dim sw As IO.StreamWriter = Nothing

        Try
            sw = New IO.StreamWriter(LogPath, True)
            sw.WriteLine(Format(Now, "yyyy/MM/dd HH:mm:ss") + Chr(2) + Action + Chr(2) + Status)
        Catch ex As Exception
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
            End If

        End Try

    End Function


#End Region

#Region "Sync Uploader"

    Public ReadOnly Property SyncFolderPath() As String
        Get
            Dim MySync As String = ""
            ' No separators are added after the disk and before ProductFullName, so
            ' GetSystemDefaultDisk's result must end in one; the UID makes the folder per user.
            MySync = GetSystemDefaultDisk() + ProductFullName + "\" + GetUID + "\MySyncFolder\"
            Return MySync
        End Get
    End Property

    ''' <summary>
    ''' True when the sync folder is empty apart from the allowed extras. A missing folder or any
    ''' listing error gives False.
    ''' </summary>
    Public ReadOnly Property Sync_NoFitemInSync() As Boolean
        Get
            Dim tmpbool As Boolean
            tmpbool = False
            Try
                Dim mySyncPath As String = Me.SyncFolderPath
                '偵測資料夾內容，是否有資料夾(不算.awo資料夾)
                Dim DirList() As String = System.IO.Directory.GetDirectories(mySyncPath)
                '偵測資料夾內容，是否有檔案內容
                Dim FileList() As String = System.IO.Directory.GetFiles(mySyncPath)
                '1.資料夾內沒有內容(資料夾跟檔案)，或2.有資料夾但開頭是.awo的資料夾，並且 1.沒有檔案存在，或2.有檔案存在，但檔案前面是How to sync files. -> True
                If DirList.Length = 0 Or (DirList.Length = 1 AndAlso GetFileName(DirList(0)).ToLower(Globalization.CultureInfo.InvariantCulture) = ".awo") Then
                    ' Each name is compared lower-cased with the invariant culture, so case
                    ' differences in the folder or help-file name do not matter.
                    If FileList.Length = 0 Or (FileList.Length = 1 AndAlso GetFileName(FileList(0)).ToLower(Globalization.CultureInfo.InvariantCulture).StartsWith("how to sync files.")) Then
                        tmpbool = True
                    End If
                End If
            Catch ex As Exception
            End Try
            Return tmpbool
        End Get
    End Property

    Public ReadOnly Property SyncSettingPath() As String
        Get
            Dim tmpPath As String = TempFolder + "syncfolders.xml"
            Return tmpPath
        End Get
    End Property

    ''' <summary>
    ''' SyncAPPath is the installed copy in WorkFolder, and SyncAPRunPath is the same file name
    ''' under TempFolder; both prefixes must end with a separator.
    ''' </summary>
    Public ReadOnly Property SyncAPPath() As String
        Get
            Dim tmpPath As String = WorkFolder + "BriveriaWSSyncService.exe"
            Return tmpPath
        End Get
    End Property

    Public ReadOnly Property SyncAPRunPath() As String
        Get
            Dim tmpPath As String = TempFolder + "BriveriaWSSyncService.exe"
            Return tmpPath
        End Get
    End Property

    ''' <summary>
    ''' Builds the parent plus "(" + PC name + ")" + the current time as "yyyy-MM-dd HH-mm-ss". For
    ''' parent "D:\Up" and PC "PC1" that is "D:\Up\(PC1)" followed by the time. Hyphens replace
    ''' colons because colons are not allowed in folder names.
    ''' </summary>
    Public Function CreateSubUploadFolderInTimeFormat(ByVal ParentFolderPath As String) As String
        CreateSubUploadFolderInTimeFormat = ""
        Try
            If ParentFolderPath.EndsWith("\") Then
                CreateSubUploadFolderInTimeFormat = ParentFolderPath + "(" + PC_Name_NoillegalChar + ")" + Format(Now, "yyyy-MM-dd HH-mm-ss")

            Else
                CreateSubUploadFolderInTimeFormat = ParentFolderPath + "\(" + PC_Name_NoillegalChar + ")" + Format(Now, "yyyy-MM-dd HH-mm-ss")

            End If
            ' Two calls within the same second return the same folder, which is reused, not
            ' created again.
            If System.IO.Directory.Exists(CreateSubUploadFolderInTimeFormat) Then
            Else
                System.IO.Directory.CreateDirectory(CreateSubUploadFolderInTimeFormat)

            End If
        Catch ex As Exception
            ' The path is assigned before creation, so on a failed CreateDirectory the caller
            ' still receives the path; it is "" only when building the string failed.
            debugLog(debugType.Log_Error, "CreateSubUploadFolderInTimeFormat err:" + ex.Message)
        End Try

        Return CreateSubUploadFolderInTimeFormat
    End Function

    Public ReadOnly Property SyncLastSyncTime() As String
        Get
            ' Read from the per-user registry key under the UID's Stat subkey. A missing or
            ' non-date value gives "".
            Dim SyncLastSyncTimeString As String = GetCurrentUserValue("SOFTWARE\OBSAZA\OmniStore\YoStore\" & GetUID & "\Stat", "LastSyncTime", "")
            If IsDate(SyncLastSyncTimeString) Then
                ' DateDiff counts days from the stored date to the epoch constant, so a value more
                ' than one day before that constant is treated as unset and blanked.
                If DateDiff(DateInterval.Day, CDate(SyncLastSyncTimeString), CDate("1970/1/1")) > 1 Then
                    SyncLastSyncTimeString = ""
                Else
                End If
            Else
                SyncLastSyncTimeString = ""
            End If
            Return SyncLastSyncTimeString
        End Get
    End Property

    Public ReadOnly Property SyncWaitUFiles() As String
        Get
            ' These two counts are returned as text with "0" when the setting is absent; callers
            ' convert them if they need numbers.
            Dim SyncWaitUFilesString As String = GetSettingValue("SyncWaitUFiles", "0", False)
            Return SyncWaitUFilesString
        End Get
    End Property

    Public ReadOnly Property SyncWaitDFiles() As String
        Get
            Dim SyncWaitDFilesString As String = GetSettingValue("SyncWaitDFiles", "0", False)
            Return SyncWaitDFilesString
        End Get
    End Property

#End Region

#End Region

#Region "Interop.SIMPLEAESLib"

    ''' <summary>
    ''' Returns Nothing when NotCallByObsazaAP is True or when decryption fails. Errors are logged,
    ''' not thrown.
    ''' </summary>
    Public Function DecryptString(ByVal sInputString As String, ByVal sKey As String, ByVal UseObsazaAes As Boolean) As String
        Dim tmpStr As String = Nothing
        If NotCallByObsazaAP Then
        Else
            If UseObsazaAes Then
                Try
                    tmpStr = ObsazaAES_StringDecrypt(sInputString, sKey)
                Catch ex As Exception
                    debugLog2("PublicFunction", "DecryptString UseObsazaAes Error:" + ex.Message, PublicFunction.LogLevel.isError)
                End Try
            Else
                Try
                    ' RijndaelManaged defaults to CBC with PKCS7 padding, so input must be Base64
                    ' text from an encryptor with the same settings.
                    Dim rijndael As New RijndaelManaged()
                    Dim keyStr As String = sKey
                    ' Key and IV are the same 16 ASCII bytes. A 16-character key is used as is; a
                    ' longer key keeps only its last 16 characters, so 24- or 32-character keys
                    ' are reduced to 128 bits.
                    If sKey.Length = 16 Then
                        rijndael.IV = Encoding.ASCII.GetBytes(keyStr)
                        rijndael.Key = Encoding.ASCII.GetBytes(sKey)
                    ElseIf sKey.Length > 16 Then
                        keyStr = sKey.Substring(sKey.Length - 16)
                        rijndael.Key = Encoding.ASCII.GetBytes(keyStr)
                        rijndael.IV = Encoding.ASCII.GetBytes(keyStr)
                    ElseIf sKey.Length < 16 Then
                        ' Doubling then taking the last 16: "abcde" grows to 20 characters and
                        ' becomes "eabcdeabcdeabcde". An empty key skips the loop, then Substring
                        ' throws and the method logs and returns Nothing.
                        While keyStr.Length < 16 AndAlso keyStr <> ""
                            keyStr += keyStr
                        End While
                        keyStr = keyStr.Substring(keyStr.Length - 16)
                        rijndael.Key = Encoding.ASCII.GetBytes(keyStr)
                        rijndael.IV = Encoding.ASCII.GetBytes(keyStr)
                    End If
                    Dim ms As New IO.MemoryStream(Convert.FromBase64String(sInputString))
                    Dim decryptor As ICryptoTransform = rijndael.CreateDecryptor()
                    Dim cs As New CryptoStream(ms, decryptor, CryptoStreamMode.Read)
                    ' StreamReader reads the plaintext as UTF-8 by default, so the encrypting side
                    ' must have used a compatible encoding.
                    Dim sr As New IO.StreamReader(cs)
                    tmpStr = sr.ReadToEnd()
                    cs = Nothing
                    ms = Nothing
                    sr = Nothing
                    rijndael = Nothing
                Catch ex As Exception
                    debugLog2("PublicFunction", "DecryptString AES Error:" + ex.Message, PublicFunction.LogLevel.isError)
                End Try
            End If
        End If
        Return tmpStr
    End Function

    ''' <summary>
    ''' Mirrors EncryptByteArray. The output is exactly the input length, with zero padding left in
    ''' place, so trailing zero bytes of the plaintext cannot be told from padding.
    ''' </summary>
    Public Function DecryptByteArray(ByVal sInputByteArray() As Byte, ByVal sKey As String, ByVal UseObsazaAes As Boolean) As Byte()
        Dim tmpBytes() As Byte = Nothing
        If NotCallByObsazaAP Then
        Else
            If UseObsazaAes Then
                Try
                    tmpBytes = inAES.ByteArrayDecrypt(sInputByteArray, sKey)
                Catch ex As Exception
                    debugLog2("PublicFunction", "DecryptByteArray UseObsazaAes Error:" + ex.Message, PublicFunction.LogLevel.isError)
                End Try
            Else
                Try
                    Dim rijndael As New RijndaelManaged()
                    rijndael.Padding = PaddingMode.Zeros
                    ' ValidKeySize accepts 128, 192 and 256 bits, so keys of 16, 24 or 32 ASCII
                    ' characters are used whole. The IV is still built from the last or repeated
                    ' 16 characters.
                    If rijndael.ValidKeySize(sKey.Length * 8) Then rijndael.Key = Encoding.ASCII.GetBytes(sKey)
                    Dim ivStr As String = sKey
                    If sKey.Length = 16 Then
                        rijndael.IV = Encoding.ASCII.GetBytes(ivStr)
                    ElseIf sKey.Length > 16 Then
                        ivStr = sKey.Substring(sKey.Length - 16)
                        rijndael.IV = Encoding.ASCII.GetBytes(ivStr)
                    ElseIf sKey.Length < 16 Then
                        While ivStr.Length < 16 AndAlso ivStr <> ""
                            ivStr += ivStr
                        End While
                        ivStr = ivStr.Substring(ivStr.Length - 16)
                        rijndael.IV = Encoding.ASCII.GetBytes(ivStr)
                    End If
                    ' A key of another length than 16, 24 or 32 is cut or repeated to 16 characters, as in DecryptString.
                    If Not rijndael.ValidKeySize(sKey.Length * 8) Then rijndael.Key = Encoding.ASCII.GetBytes(ivStr)
                    Dim ms As New IO.MemoryStream(sInputByteArray)
                    Dim decryptor As ICryptoTransform = rijndael.CreateDecryptor()
                    Dim cs As New CryptoStream(ms, decryptor, CryptoStreamMode.Read)
                    ' On a Nothing array ReDim Preserve just allocates a buffer the size of the
                    ' ciphertext.
                    ReDim Preserve tmpBytes(sInputByteArray.Length - 1)
                    Try
                        ' One Read call with its errors swallowed: bytes not produced stay zero,
                        ' and a failed read returns a partly or fully zero array with no log
                        ' entry.
                        cs.Read(tmpBytes, 0, sInputByteArray.Length)
                    Catch ex As Exception
                    End Try
                    cs = Nothing
                    ms = Nothing
                    rijndael = Nothing
                Catch ex As Exception
                    debugLog2("PublicFunction", "DecryptByteArray AES Error:" + ex.Message, PublicFunction.LogLevel.isError)
                End Try
            End If
        End If
        Return tmpBytes
    End Function

    ''' <summary>
    ''' Zero padding rounds the output up to a multiple of 16 bytes, e.g. 20 input bytes give 32.
    ''' Input already a multiple of 16 gets no extra block. Key and IV are derived as in
    ''' DecryptByteArray.
    ''' </summary>
    Public Function EncryptByteArray(ByVal sInputByteArray() As Byte, ByVal sKey As String, ByVal UseObsazaAes As Boolean) As Byte()
        Dim tmpBytes() As Byte = Nothing
        If NotCallByObsazaAP Then
        Else
            If UseObsazaAes Then
                Try
                    tmpBytes = inAES.ByteArrayEncrypt(sInputByteArray, sKey)
                Catch ex As Exception
                    debugLog2("PublicFunction", "EncryptByteArray UseObsazaAes Error:" + ex.Message, PublicFunction.LogLevel.isError)
                End Try
            Else
                Try
                    Dim msIn As New IO.MemoryStream(sInputByteArray)
                    Dim msOut As New IO.MemoryStream()
                    Dim rijndael As New RijndaelManaged()
                    If rijndael.ValidKeySize(sKey.Length * 8) Then rijndael.Key = Encoding.ASCII.GetBytes(sKey)
                    rijndael.Padding = PaddingMode.Zeros
                    Dim ivStr As String = sKey
                    If sKey.Length = 16 Then
                        rijndael.IV = Encoding.ASCII.GetBytes(ivStr)
                    ElseIf sKey.Length > 16 Then
                        ivStr = sKey.Substring(sKey.Length - 16)
                        rijndael.IV = Encoding.ASCII.GetBytes(ivStr)
                    ElseIf sKey.Length < 16 Then
                        While ivStr.Length < 16 AndAlso ivStr <> ""
                            ivStr += ivStr
                        End While
                        ivStr = ivStr.Substring(ivStr.Length - 16)
                        rijndael.IV = Encoding.ASCII.GetBytes(ivStr)
                    End If
                    ' A key of another length than 16, 24 or 32 is cut or repeated to 16 characters, as in DecryptString.
                    If Not rijndael.ValidKeySize(sKey.Length * 8) Then rijndael.Key = Encoding.ASCII.GetBytes(ivStr)
                    Dim encryptor As ICryptoTransform = rijndael.CreateEncryptor()
                    Dim cs As New CryptoStream(msOut, encryptor, CryptoStreamMode.Write)
                    ' For empty input this declares an empty array, so nothing is written and the
                    ' result is empty.
                    Dim buffer(CInt(msIn.Length - 1)) As Byte
                    msIn.Read(buffer, 0, buffer.Length)
                    cs.Write(buffer, 0, buffer.Length)
                    ' Close flushes the final padded block into msOut; ToArray before Close would
                    ' miss that last block.
                    cs.Close()
                    tmpBytes = msOut.ToArray()
                    cs = Nothing
                    encryptor = Nothing
                    rijndael = Nothing
                    msOut = Nothing
                    msIn = Nothing
                Catch ex As Exception
                    debugLog2("PublicFunction", "EncryptByteArray AES Error:" + ex.Message, PublicFunction.LogLevel.isError)
                End Try
            End If
        End If
        Return tmpBytes
    End Function

#End Region


End Class
