' Installs a Windows Sidebar gadget by copying its folder into the per-user Sidebar Gadgets
' directory and registering it in the Sidebar's UTF-16 Settings.ini through the Win32
' private-profile API. Init must run first, because it derives the target folder from the source
' folder, and every other method reads the paths it stores. InstallGadget drives the whole
' sequence: it stops running sidebar processes, normalizes the settings file, replaces the target
' folder, adds Hashes, Root and per-gadget section entries, then restarts sidebar.exe.
' IsGadgetInstall reports success only when the Hashes entry, the folder and a matching gadget.xml
' version are all present.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports System.Xml

Public Class GadgetInstaller

    ''' <summary>
    ''' IniReadValue passes a StringBuilder as the buffer, so overload resolution binds those calls
    ''' to this declaration rather than the String-buffer one below.
    ''' </summary>
    <DllImport("kernel32", EntryPoint:="GetPrivateProfileString")> _
    Private Shared Function GetPrivateProfileString(ByVal lpApplicationName As String, _
    ByVal lpKeyName As String, _
    ByVal nDefault As String, _
    ByVal lpretrunedstring As System.Text.StringBuilder, _
    ByVal nSize As Int32, _
    ByVal lpFileName As String) As Int32
    End Function

    <DllImport("KERNEL32.DLL", EntryPoint:="GetPrivateProfileStringW", SetLastError:=True, CharSet:=CharSet.Auto, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function GetPrivateProfileString(ByVal lpApplicationName As String, _
    ByVal lpKeyName As String, _
    ByVal nDefault As String, _
    ByVal lpretrunedstring As String, _
    ByVal nSize As Int32, _
    ByVal lpFileName As String) As Int32
    End Function

    ''' <summary>
    ''' Returns nonzero on success; IniWriteValue turns that into True and zero into False.
    ''' </summary>
    <DllImport("kernel32", EntryPoint:="WritePrivateProfileStringW", SetLastError:=True, CharSet:=CharSet.Unicode, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function WritePrivateProfileString(ByVal lpApplicationName As String, _
      ByVal lpKeyName As String, _
      ByVal lpString As String, _
      ByVal lpFilename As String _
                                       ) As Long
    End Function

    Private GadgetPath As String = ""
    Private GadgetName As String = ""
    ''' <summary>
    ''' Fixed location of the Sidebar settings file under the current user's local application data;
    ''' every INI read and write targets it.
    ''' </summary>
    Private SettingIniPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Microsoft\Windows Sidebar\Settings.ini"
    ''' <summary>
    ''' Stays empty until Init runs with a non-empty path; it is used both as a folder path and as
    ''' the key name under the Hashes section.
    ''' </summary>
    Private SettingGadgetsPath As String = ""
    ''' <summary>
    ''' Reentrancy flag for InstallGadget; the Finally block there clears it on every exit path,
    ''' including early Exit Sub.
    ''' </summary>
    Private IsInstalling As Boolean = False

    Public Sub Init(ByVal inGadgetPath As String)
        ' An empty path leaves all fields unchanged, so later calls work with empty gadget paths.
        If inGadgetPath.ToLower = "" Then
            Exit Sub
        End If
        GadgetPath = inGadgetPath
        GadgetName = GetNameFromPath(GadgetPath)
        ' Keeps the text before the first dot, e.g. "C:\g\Clock.Gadget\" gives "Clock.Gadget" from
        ' GetNameFromPath, then "Clock", so the target becomes ...\Gadgets\Clock.Gadget.
        GadgetName = GadgetName.Split(".").GetValue(0)
        SettingGadgetsPath = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Microsoft\Windows Sidebar\Gadgets\" + GadgetName + ".Gadget"
    End Sub
    Public Function IsGadgetInstall() As Boolean
        ' The Hashes section stores one key per installed gadget, named by its full folder path;
        ' no key means not registered.
        If IniReadValue("Hashes", SettingGadgetsPath, "", SettingIniPath) = "" Then
            Return False
        Else
            If Directory.Exists(SettingGadgetsPath) Then
                If CheckGadgetIsUpdateDate() Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Ensures the settings file does not end with a doubled line break, then sets the Root
    ''' privacy-statement flag. Returns False only if reading or rewriting throws.
    ''' </summary>
    Private Function SettingFileInit(ByVal inSettingIniPath As String) As Boolean

        SettingFileInit = True
        Dim _StreamReader As StreamReader = Nothing
        Dim _SWStreamWriter As StreamWriter = Nothing
        Try
            _StreamReader = New StreamReader(inSettingIniPath, System.Text.Encoding.Unicode)
            Dim _Content As String = _StreamReader.ReadToEnd
            ' Two NewLines is four characters, but only two are cut, so exactly one trailing line
            ' break survives.
            If _Content.EndsWith(System.Environment.NewLine + System.Environment.NewLine) Then
                _Content = _Content.Substring(0, _Content.Length - 2)
            Else
                ' Exit Try jumps past the rewrite to the cleanup below, so an already-normalized
                ' file is left untouched but still gets the Root flag written.
                Exit Try
            End If
            _StreamReader.Close()
            _StreamReader = Nothing
            ' Deletes the field path, not the parameter; both callers pass the field, so they name
            ' the same file.
            File.Delete(SettingIniPath)
            _SWStreamWriter = New StreamWriter(inSettingIniPath, False, System.Text.Encoding.Unicode)
            _SWStreamWriter.Write(_Content)
            _SWStreamWriter.Flush()
            _SWStreamWriter.Close()
            _SWStreamWriter = Nothing
        Catch ex As Exception
            SettingFileInit = False
            If _StreamReader IsNot Nothing Then
                _StreamReader.Close()
            End If
            If _SWStreamWriter IsNot Nothing Then
                _SWStreamWriter.Close()
            End If
            Exit Function
        End Try
        If _StreamReader IsNot Nothing Then
            _StreamReader.Close()
        End If
        If _SWStreamWriter IsNot Nothing Then
            _SWStreamWriter.Close()
        End If
        ' The value is written with literal double quotes, matching how the rest of this class
        ' stores Settings.ini values.
        SettingFileInit = IniWriteValue("Root", "ShowGalleryPrivacyStatementOnceComplete", Chr(34) + "true" + Chr(34), inSettingIniPath)
    End Function
    ''' <summary>
    ''' Normalizes the file, then looks for a gadget-name entry containing "mybitcast" after its
    ''' first character in sections "Section 0" through "Section 30". A True result makes
    ''' InstallGadget skip killing the Sidebar and skip writing most registration entries.
    ''' </summary>
    Private Function IsMyBigCastExist() As Boolean
        IsMyBigCastExist = False
        Try
            SettingFileInit(SettingIniPath)
        Catch ex As Exception

        End Try

        Dim i As Integer = 0
        Dim sv As String = ""
        Try
            For i = 0 To 30
                Try
                    ' Per-gadget sections are named with a space ("Section 5"), unlike the Root
                    ' keys "Section5" used in InstallGadget.
                    sv = IniReadValue("Section " + i.ToString, "PrivateSetting_GadgetName", "", SettingIniPath)
                    If sv.ToLower.IndexOf("mybitcast") > 0 Then
                        IsMyBigCastExist = True
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Compares the version element text of the installed gadget.xml with the one in the source
    ''' folder. Any missing file, load failure or missing node gives False.
    ''' </summary>
    Public Function CheckGadgetIsUpdateDate() As Boolean
        'false代表小工具版本過舊
        CheckGadgetIsUpdateDate = False
        If File.Exists(SettingGadgetsPath + "\gadget.xml") Then
        Else
            CheckGadgetIsUpdateDate = False
            Exit Function
        End If
        Dim _xmlpath As String = ""
        Dim _xmlver As String = ""
        Dim xmluse As System.Xml.XmlDocument
        xmluse = New System.Xml.XmlDocument
        ' A null resolver stops the loader from fetching external DTDs or entities referenced by
        ' the gadget manifest.
        xmluse.XmlResolver = Nothing
        Try
            xmluse.Load(SettingGadgetsPath + "\gadget.xml")
        Catch ex As Exception
            Return False
        End Try
        Try
            ' ChildNodes(1) is the second top-level node, normally the root element after the XML
            ' declaration; SelectNodes("version") then takes its direct version child.
            _xmlver = xmluse.ChildNodes(1).SelectNodes("version")(0).InnerText
        Catch ex As Exception
            Return False
        End Try

        xmluse = Nothing
        xmluse = New System.Xml.XmlDocument
        xmluse.XmlResolver = Nothing
        Try
            xmluse.Load(GadgetPath + "\gadget.xml")
        Catch ex As Exception
            Return False
        End Try
        Try
            ' Same lookup on the source gadget; the result is True only when both version strings
            ' are exactly equal.
            _xmlpath = xmluse.ChildNodes(1).SelectNodes("version")(0).InnerText
        Catch ex As Exception
            Return False
        End Try

        xmluse = Nothing
        If _xmlpath = _xmlver Then
            CheckGadgetIsUpdateDate = True
        Else
            CheckGadgetIsUpdateDate = False
        End If
    End Function
    Public Sub InstallGadget()
        ' A second call during an install returns at once instead of running a parallel
        ' kill-and-copy cycle.
        If IsInstalling = True Then Exit Sub
        IsInstalling = True
        Try


            Dim _ProcessList() As System.Diagnostics.Process = Nothing
            Dim _StartTime, _pollingTime As Date
            If IsMyBigCastExist() = False Then
                Try
                    ' Kills only the first matching process per pass; the loop below repeats this
                    ' once a second while any sidebar process remains.
                    _ProcessList = System.Diagnostics.Process.GetProcessesByName("sidebar")
                    If _ProcessList.Length > 0 Then
                        _ProcessList(0).Kill()
                    End If
                Catch ex As Exception
                    Exit Sub
                End Try

                Dim _LoopCount As Integer = 0
                While _ProcessList.Length > 0
                    _LoopCount += 1
                    ' After 60 polls, about one minute, the install gives up, and the Finally
                    ' block still clears IsInstalling.
                    If _LoopCount > 60 Then
                        Exit Sub
                    End If
                    _ProcessList = Nothing
                    _ProcessList = System.Diagnostics.Process.GetProcessesByName("sidebar")
                    If _ProcessList.Length > 0 Then
                        _ProcessList(0).Kill()
                    End If
                    Threading.Thread.Sleep(1000)
                End While
            End If


            Try
                SettingFileInit(SettingIniPath)
            Catch ex As Exception

            End Try
            Try
                ' Removes the previously installed copy so the fresh copy does not mix old and new
                ' files.
                System.IO.Directory.Delete(SettingGadgetsPath, True)
            Catch ex As Exception

            End Try
            _StartTime = Now
            If IsMyBigCastExist() = False Then
                ' Keeps killing the Sidebar and retrying the delete while the folder still exists,
                ' stopping on the elapsed-seconds check.
                While System.IO.Directory.Exists(SettingGadgetsPath)
                    If DateDiff(DateInterval.Second, _StartTime, _pollingTime) > 20 Then
                        Exit While
                    End If
                    _ProcessList = System.Diagnostics.Process.GetProcessesByName("sidebar")
                    Try
                        If _ProcessList.Length > 0 Then
                            _ProcessList(0).Kill()
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        System.IO.Directory.Delete(SettingGadgetsPath, True)
                    Catch ex As Exception

                    End Try
                    _pollingTime = Now
                End While
            End If

            ' CopyDirectory with overwrite; if the wrapper reports failure, the same copy is tried
            ' once more directly, and a second failure aborts the install.
            Dim _VBNetXcopyReturn As VBNetXcopyReturn = VBNetXcopy(GadgetPath, SettingGadgetsPath, True)
            If _VBNetXcopyReturn.CopyOK = True Then
            Else
                Try
                    My.Computer.FileSystem.CopyDirectory(GadgetPath, SettingGadgetsPath, True)
                Catch ex As Exception
                    Exit Sub
                End Try
            End If


            Dim i As Integer = 0, IL As Integer = -1, IH As Integer = -1
            ' First-time registration: the Hashes key for this folder is absent.
            If IniReadValue("Hashes", SettingGadgetsPath, "", SettingIniPath) = "" Then


                i = 0
                ' Finds the first empty Root key "Section<i>". IL is that index and IH is the
                ' number stored in the key before it. For example, Section0="1", Section1="2" and
                ' Section2 empty give IL=2 and IH=2.
                While (i <= 100)
                    Try
                        If IniReadValue("Root", "Section" + i.ToString, "", SettingIniPath) = "" Then
                            IL = i
                            If i = 0 Then
                                IH = 1
                            Else
                                ' CInt throws if the previous key holds a non-numeric value; the
                                ' Catch below then aborts the install.
                                IH = CInt(IniReadValue("Root", "Section" + (i - 1).ToString, "", SettingIniPath))
                            End If

                            Exit While
                        End If
                    Catch ex As Exception
                        Exit Sub
                    End Try

                    i += 1
                End While


                ' When no empty slot was found within the scanned range, the code falls back to
                ' overwriting Section0 with the value 2.
                If IL = -1 Or IL > 99 Then
                    IL = 0
                    IH = 1
                End If
                Try
                    If IsMyBigCastExist() = False Then
                        ' Continuing the example, Root Section2 is set to "3" and the gadget's own
                        ' section becomes "Section 3".
                        IniWriteValue("Root", "Section" + IL.ToString, Chr(34) + (IH + 1).ToString + Chr(34), SettingIniPath)
                    End If
                Catch ex As Exception
                    Exit Sub
                End Try
                Try
                    ' Registers the folder path with a new GUID wrapped in URL-escaped braces (%7B
                    ' and %7D) and quotes.
                    IniWriteValue("Hashes", SettingGadgetsPath, Chr(34) + "%7B" + System.Guid.NewGuid.ToString + "%7D" + Chr(34), SettingIniPath)
                Catch ex As Exception
                    Exit Sub
                End Try
                Dim TF As Boolean = False
                Dim SGP As String = SettingGadgetsPath
                ' Gadget names are stored URL-escaped, so the path is escaped the same way before
                ' it is compared with existing entries and before it is written.
                SGP = SGP.Replace("\", "%5C")
                SGP = SGP.Replace(" ", "%20")
                i = 0
                While (i <= 99)
                    Try
                        ' The comparison is case-insensitive over sections 0 through 99; any match
                        ' marks the gadget as already placed.
                        If IniReadValue("Section " + i.ToString, "PrivateSetting_GadgetName", "", SettingIniPath).ToLower = SGP.ToLower Then
                            TF = True
                        End If
                    Catch ex As Exception

                    End Try
                    i += 1
                End While
                If TF = False Then
                    Try
                        If IsMyBigCastExist() = False Then
                            IniWriteValue("Section " + (IH + 1).ToString, "PrivateSetting_GadgetName", Chr(34) + SGP + Chr(34), SettingIniPath)
                            ' New gadgets are placed at drop location 500,100 with the small size.
                            IniWriteValue("Section " + (IH + 1).ToString, "PrivateSetting_GadgetDropLocationX", Chr(34) + 500.ToString + Chr(34), SettingIniPath)
                            IniWriteValue("Section " + (IH + 1).ToString, "PrivateSetting_GadgetDropLocationY", Chr(34) + "100" + Chr(34), SettingIniPath)
                            IniWriteValue("Section " + (IH + 1).ToString, "PrivateSetting_GadgetSize", Chr(34) + "small" + Chr(34), SettingIniPath)
                        End If
                    Catch ex As Exception
                        Exit Sub
                    End Try
                End If

            Else
                ' Hashes entry already exists: this branch repeats the slot search, but writes the
                ' Root key only when no section already names this gadget.
                If IsMyBigCastExist() = False Then
                    i = 0
                    While (i <= 100)
                        Try
                            If IniReadValue("Root", "Section" + i.ToString(), "", SettingIniPath) = "" Then
                                IL = i
                                If i = 0 Then
                                    IH = 1
                                Else
                                    IH = CInt(IniReadValue("Root", "Section" + (i - 1).ToString, "", SettingIniPath))
                                End If
                                Exit While
                            End If
                        Catch ex As Exception
                            Exit Sub
                        End Try

                        i += 1
                    End While

                    Dim TF As Boolean = False
                    Dim SGP As String = SettingGadgetsPath
                    SGP = SGP.Replace("\", "%5C")
                    SGP = SGP.Replace(" ", "%20")
                    If IL = -1 Or IL > 99 Then
                        IL = 0
                        IH = 1
                    End If

                    i = 0
                    While (i <= 99)
                        Try
                            If IniReadValue("Section " + i.ToString, "PrivateSetting_GadgetName", "", SettingIniPath).ToLower = SGP.ToLower Then
                                TF = True
                            End If
                        Catch ex As Exception

                        End Try

                        i += 1
                    End While
                    If TF = False Then
                        Try
                            ' Unlike the first-time branch, the Root slot is claimed only after
                            ' the duplicate check, so re-registering an already placed gadget adds
                            ' no Root key.
                            IniWriteValue("Root", "Section" + IL.ToString, Chr(34) + (IH + 1).ToString + Chr(34), SettingIniPath)
                        Catch ex As Exception
                            Exit Sub
                        End Try

                        Try
                            IniWriteValue("Section " + (IH + 1).ToString, "PrivateSetting_GadgetName", Chr(34) + SGP + Chr(34), SettingIniPath)
                            IniWriteValue("Section " + (IH + 1).ToString, "PrivateSetting_GadgetDropLocationX", Chr(34) + 500.ToString + Chr(34), SettingIniPath)
                            IniWriteValue("Section " + (IH + 1).ToString, "PrivateSetting_GadgetDropLocationY", Chr(34) + "100" + Chr(34), SettingIniPath)
                            IniWriteValue("Section " + (IH + 1).ToString, "PrivateSetting_GadgetSize", Chr(34) + "small" + Chr(34), SettingIniPath)
                        Catch ex As Exception
                            Exit Sub
                        End Try
                    End If

                End If

            End If
            ' Shell execution lets the system resolve sidebar.exe by name; a failed start is
            ' ignored and the install still counts as finished.
            Dim psi As New System.Diagnostics.ProcessStartInfo("sidebar.exe")
            Try
                psi.UseShellExecute = True
                System.Diagnostics.Process.Start(psi)
            Catch ex As Exception

            End Try

            psi = Nothing
        Catch ex As Exception

        Finally
            IsInstalling = False
        End Try
    End Sub
    ''' <summary>
    ''' Result of VBNetXcopy; ErrorMsg stays Nothing unless the copy throws an exception carrying
    ''' Data entries.
    ''' </summary>
    Private Structure VBNetXcopyReturn
        Public CopyOK As Boolean
        Public ErrorMsg As ArrayList
    End Structure

    Private Function IniWriteValue(ByVal lpApplicationName As String _
    , ByVal lpKeyName As String _
    , ByVal lpValue As String _
    , ByVal lpFilename As String) As Boolean
        Return WritePrivateProfileString(lpApplicationName, lpKeyName, lpValue, lpFilename)
    End Function

    Private Function IniReadValue(ByVal lpApplicationName As String _
    , ByVal lpKeyName As String _
    , ByVal lpdefault As String _
    , ByVal lpFilename As String) As String
        ' Values longer than 254 characters come back truncated, and a missing key returns
        ' lpdefault; the character count returned by the API is not checked.
        Dim temp As New System.Text.StringBuilder(255)

        Dim i As Int32 = 0
        i = GetPrivateProfileString(lpApplicationName, lpKeyName, lpdefault, temp, 255, lpFilename)
        Return temp.ToString()

    End Function
    Private Function VBNetXcopy(ByVal SPath As String, ByVal TPath As String, ByVal OverWrite As Boolean) As VBNetXcopyReturn
        VBNetXcopy = Nothing
        VBNetXcopy.CopyOK = False
        Dim ex As Exception
        Try
            My.Computer.FileSystem.CopyDirectory(SPath, TPath, OverWrite)
            VBNetXcopy.CopyOK = True
        Catch ex
            VBNetXcopy.CopyOK = False
            ' Each entry in the exception's Data dictionary becomes one "name  value" line, joined
            ' by two spaces.
            For Each Key In ex.Data.Keys
                Dim Name As String = Key
                Dim Value As String = ex.Data(Name)
                If VBNetXcopy.ErrorMsg Is Nothing Then VBNetXcopy.ErrorMsg = New ArrayList
                VBNetXcopy.ErrorMsg.Add(Name & Space(2) + Value)
            Next
        End Try
    End Function
    Private Function IsAnAdministrator() As Boolean
        ' True when the current Windows identity belongs to the built-in Administrators role.
        Dim id As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()
        Dim p As New System.Security.Principal.WindowsPrincipal(id)
        Return p.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
    End Function


    Private Function GetNameFromPath(ByVal inPath As String) As String
        Dim gadgetSpit() As String = inPath.Split("\")
        ' A trailing backslash leaves an empty last element, so the name is one element earlier.
        ' For example, "C:\g\Clock.Gadget\" splits into C:, g, Clock.Gadget and "", giving index
        ' 2.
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
End Class
