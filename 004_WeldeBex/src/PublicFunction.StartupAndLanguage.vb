' Finds the install folder in the registry, settles on a language code and fills the shared
' Language_String table from that language's resx file plus 1url.resx, and wraps many named
' settings that go through GetSettingValue and SetSettingValue. GetWording calls
' CheckAndLoadLanguage, which on an empty table calls GetLanguageSet to set the LanguageSet field
' and then reads WorkFolder\Language\<LanguageSet>.resx. WorkFolder and RootPath lean on each
' other through that chain, so WorkFolder caches a "\" placeholder in strWorkFolder while it asks
' RootPath. CheckRegVer copies HKLM values into HKCU when their Version values differ.
Imports System.IO
Imports System.Resources
Imports Microsoft.Win32

Partial Public Class PublicFunction

    ''' <summary>
    ''' Resolved once and cached in strWorkFolder, so later calls skip the lookup while the cache is
    ''' non-empty, but every call still writes the value back to the HKCU PATH value, with write
    ''' failures ignored.
    ''' </summary>
    Public ReadOnly Property WorkFolder() As String
        Get
            '/* As write access is all done to HKCU, we don't have to worry about Vista UAC
            If strWorkFolder = "" Then
                ' With RegInLocalMachine only HKLM is read; a failed read logs and returns "" at
                ' once, skipping the HKCU write-back and leaving the cache empty so the next call
                ' tries again.
                If RegInLocalMachine = True Then
                    Try
                        strWorkFolder = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("PATH", "")
                    Catch ex As Exception
                        LogEvent("PublicFunction", "WorkFolder Read WorkFolder From Reg LocalMachine  Error:" & ex.Message, LogLevel.isError)
                        Return ""
                    End Try

                Else
                    Try
                        ' OpenSubKey returns Nothing when the HKCU key is absent, so GetValue then
                        ' throws and the catch falls back to the HKLM PATH.
                        strWorkFolder = Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("PATH", "")
                    Catch ex As Exception
                        strWorkFolder = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("PATH", "")
                    End Try
                    ' An HKCU key that exists but has no PATH value gives "" rather than an
                    ' exception, so HKLM is asked here as well.
                    If strWorkFolder = "" Then
                        strWorkFolder = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("PATH", "")
                    End If

                    If strWorkFolder = "" Or strWorkFolder = "\" Then
                        ' RootPath reads its wording from the work folder: "\", which this check
                        ' already takes as no path, stands for it meanwhile, so that read ends
                        ' instead of coming back here.
                        strWorkFolder = "\"
                        ' A non-empty ProgramFiles(x86) variable marks 64-bit Windows, so the
                        ' default goes under "Program Files (x86)". The default is used only when
                        ' HKLM has no PATH value; with a root path name of "Abc" it becomes
                        ' "C:\Program Files (x86)\BRIVERIA\Abc\".
                        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("ProgramFiles(x86)")) Then
                            strWorkFolder = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("PATH", "C:\Program Files\BRIVERIA\" & RootPath & "\")
                        Else
                            strWorkFolder = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("PATH", "C:\Program Files (x86)\BRIVERIA\" & RootPath & "\")
                        End If
                    End If

                End If

            End If
            Try
                ' Opened writable; if the HKCU key is missing, OpenSubKey gives Nothing and the
                ' exception is swallowed. During the nested call from RootPath this also writes
                ' the "\" placeholder, which the outer call then overwrites with the final path.
                Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore", True).SetValue("PATH", strWorkFolder)
            Catch ex As Exception

            End Try


            Return strWorkFolder
        End Get
    End Property

    Public ReadOnly Property IsUseObsazaAES() As String
        Get
            Return InUseObsazaAES
        End Get
    End Property
    Public WriteOnly Property BubbleDisp() As String
        Set(ByVal value As String)
            SetSettingValue("BubbleMessage", value)
        End Set
    End Property
    ''' <summary>
    ''' Sets the LanguageSet field as a side effect and returns it, so code that reads the field,
    ''' such as CheckAndLoadLanguage and FormStartImagePath, relies on this having run.
    ''' </summary>
    Public ReadOnly Property GetLanguageSet() As String
        Get
            '/* Check current user has language set
            '/******* WARNING this method is dodgy because it uses English endonyms ********************\
            '\******* until we have a common language set whatever we do we need to use culture codes **/
            '/* The user's choice comes first where its file is there, as the service's GetLanguageSet reads it
            If UserLanguage <> "" AndAlso File.Exists(WorkFolder & "Language\" & UserLanguage & ".resx") Then
                ' The user's code is only lowercased and skips LanguageSetCheck, so a value like
                ' "fa-IR" is kept as "fa-ir" rather than being mapped to a regional default.
                LanguageSet = UserLanguage.ToLower
                Return LanguageSet
            End If
            ' Cleared first so that a failed registry read leaves "" and LanguageSetCheck falls
            ' through to the system default language.
            LanguageSet = ""
            Try
                Dim strLanguageSet As String = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Internet Explorer\International").GetValue("AcceptLanguage", "")
                Dim seperator As Char() = New Char(0) {}
                seperator(0) = ","c
                ' Only the first comma-separated entry is kept: "en-GB,en;q=0.5" gives "en-GB". A
                ' missing key makes OpenSubKey return Nothing, and the exception is logged with
                ' LanguageSet still empty.
                LanguageSet = strLanguageSet.Split(seperator).GetValue(0)
            Catch ex As Exception
                LogEvent("PublicFunction", "GetLanguageSet Read AcceptLanguage From Reg CurrentUser  Error:" & ex.Message, LogLevel.isError)
            End Try

            ' LanguageSet is passed ByRef, so the check rewrites the field in place into a code
            ' that names a resx file.
            LanguageSetCheck(LanguageSet)

            Return LanguageSet
        End Get
    End Property
    Public ReadOnly Property RootPath() As String
        Get
            ' Reads the product name from the wording table, which may load the language and so
            ' read WorkFolder; WorkFolder's "\" placeholder keeps this from looping.
            Return GetWording("BrivetixStorageNewName")
        End Get
    End Property
    Public ReadOnly Property TheSecondOf20080501() As String
        Get
            Return "1209600000"
        End Get
    End Property
    Public ReadOnly Property MaxSizeOfPicReView() As Integer
        Get
            Return 10
        End Get
    End Property
    Public ReadOnly Property MaxFileFolderNameLen() As Integer
        Get
            Return 250
        End Get
    End Property
    Public ReadOnly Property EncryptFileTitle() As String
        Get
            Return "/\"
        End Get
    End Property
    Public ReadOnly Property FolderID_EncryptedFolder() As String
        Get
            Return "system.my.encrypted.root"
        End Get
    End Property

    Public Property FolderName_EncryptedFolder() As String
        Get
            Return mEncryptedFolderName
        End Get
        Set(ByVal value As String)
            mEncryptedFolderName = value
        End Set
    End Property
    Public Property FolderID_TopLeaveID() As String
        Get
            Return TopLeaveID
        End Get
        Set(ByVal value As String)
            TopLeaveID = value
        End Set
    End Property
    Public ReadOnly Property FolderID_HomeRoot() As String
        Get
            ' Built from TopLeaveID, so FolderID_TopLeaveID must be set first; while it is empty
            ' this gives just ".root". For example, "u42" gives "u42.root".
            Return TopLeaveID & ".root"
        End Get
    End Property
    Public ReadOnly Property FolderID_FriendFolder() As String
        Get
            Return "one.my.contact"
        End Get
    End Property

    Public ReadOnly Property FolderID_BackupFolder() As String
        Get
            Return "system.backup.root"
        End Get
    End Property
    Public ReadOnly Property FolderID_SharedFolder() As String
        Get
            Return "one.my.share"
        End Get
    End Property
    Public Property FolderName_ShareDFolder() As String
        Get
            Return mShareDFolderName
        End Get
        Set(ByVal value As String)
            mShareDFolderName = value
        End Set
    End Property

    Public ReadOnly Property FolderID_DownloadCenter() As String
        Get
            Return "system.downloadcenter.home"
        End Get
    End Property

    Public Property FolderName_HomeRoot() As String
        Get
            Return mHomeRootName
        End Get
        Set(ByVal value As String)
            mHomeRootName = value
        End Set
    End Property
    Public Property FolderName_DownloadCenter() As String
        Get
            Return mDownloadCenterFolderName
        End Get
        Set(ByVal value As String)
            mDownloadCenterFolderName = value
        End Set
    End Property
    Public ReadOnly Property FormStartImagePath() As String
        Get
            ' Uses the LanguageSet field without resolving it, so the path is only right after
            ' GetLanguageSet or CheckAndLoadLanguage has run; with "en-us" it ends in
            ' "Language\welcome1.en-us.jpg".
            Return WorkFolder & "Language\welcome1." & LanguageSet & ".jpg"
        End Get
    End Property

    Public ReadOnly Property ClientVersion() As String
        Get
            Return GetSettingValue("Version", "1.0")
        End Get
    End Property
    Public ReadOnly Property EnableZeroStep() As Boolean
        Get
            Dim textBoxURL As String

            textBoxURL = GetSettingValue("serviceZeroUrl", "")
            ' Only an empty or absent serviceZeroUrl setting turns the zero step on; any stored
            ' URL turns it off.
            If textBoxURL = "" Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property ShowAllFormSetting() As Boolean
        Get
            Dim textBoxURL As String

            textBoxURL = GetSettingValue("ShowAllForm", "")
            ' Any non-empty value, even "0" or "N", counts as true.
            If textBoxURL = "" Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property


    Public Property userPassword() As String
        Get
            Return GetSettingValue("USERPASSWORD", "")
        End Get
        Set(ByVal value As String)
            SetSettingValue("USERPASSWORD", value)
        End Set
    End Property

    Public Property LastToken() As String
        Get
            Return GetSettingValue("LT", "")
        End Get
        Set(ByVal value As String)
            SetSettingValue("LT", value)
        End Set
    End Property
    Public Property USERID() As String
        Get
            Return GetSettingValue("USERID", "")
        End Get
        Set(ByVal value As String)
            SetSettingValue("USERID", value)
        End Set
    End Property
    Public Property Rem_ID_PWD() As Boolean
        Get
            ' Only the exact string "1" reads as true; a missing value defaults to "0".
            Return GetSettingValue("REMIDPWD", "0") = "1"
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                SetSettingValue("REMIDPWD", "1")
            Else
                SetSettingValue("REMIDPWD", "0")
            End If
        End Set
    End Property
    Public Property MaxFileSize() As String
        Get
            Return iMaxFileSize
        End Get
        Set(ByVal value As String)
            ' A non-numeric value such as "abc" or "" is replaced by 200 rather than rejected.
            If IsNumeric(value) Then
                iMaxFileSize = value
            Else
                iMaxFileSize = 200
            End If
        End Set
    End Property

    Public ReadOnly Property APIVersion() As String
        Get
            Return GetSettingValue("APIVersion", "1.0")
        End Get
    End Property

    Public ReadOnly Property UseAESPostdata() As Boolean
        Get
            ' Inverted sense: an absent or empty AES setting means AES post data is used, and any
            ' stored value turns it off.
            If GetSettingValue("AES", "") = "" Then
                Return True
            Else
                Return False
            End If
        End Get

    End Property

    ''' <summary>"A" automatic, "Y" the proxy below, "N" none.</summary>
    Public Property UseProxy() As String
        Get
            ' Returns "N" when nothing is stored, so proxy use is off by default; the setter
            ' stores whatever it is given without checking it against the three codes.
            Return GetSettingValue("UseProxy", "N")
        End Get
        Set(ByVal value As String)
            SetSettingValue("UseProxy", value)
        End Set
    End Property
    Public Property ProxyUrl() As String
        Get
            Return GetSettingValue("ProxyUrl", "")

        End Get
        Set(ByVal value As String)
            SetSettingValue("ProxyUrl", value)
        End Set
    End Property
    Public Property ProxyPort() As String
        Get
            Return GetSettingValue("ProxyPort", "")
        End Get
        Set(ByVal value As String)
            SetSettingValue("ProxyPort", value)
        End Set

    End Property

    Public Property IsEulaAgreed() As Boolean
        Get
            ' Only "1" counts as agreed, so an unset value reads as not agreed.
            If GetSettingValue("IsEulaAgreed", "") = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                SetSettingValue("IsEulaAgreed", "1")
            Else
                SetSettingValue("IsEulaAgreed", "0")
            End If
        End Set
    End Property
    Public Property ProxyUID() As String
        Get
            Return GetSettingValue("ProxyUID", "")
        End Get
        Set(ByVal value As String)
            SetSettingValue("ProxyUID", value)
        End Set
    End Property
    Public Property ProxyPassword() As String
        Get
            Return GetSettingValue("ProxyPassword", "")
        End Get
        Set(ByVal value As String)
            SetSettingValue("ProxyPassword", value)
        End Set

    End Property

    Public ReadOnly Property servicePortalURL() As String
        Get
            Return GetSettingValue("servicePortalURL", "http://sp.portal.example")
        End Get
    End Property


    '/* values are stored in the registry, client should always get the gateway URL from here
    Public Property RegkeyServiceGatewayURL() As String
        Get
            Return GetSettingValue("serviceGatewayURL", "")
        End Get
        Set(ByVal value As String)
            SetSettingValue("serviceGatewayURL", value)
        End Set
    End Property
    Public Property NeverShowWellcome() As Boolean
        Get

            ' The stored flag is the opposite of the property: "N", which is also the default when
            ' unset, reads as True, and only "Y" reads as False; the setter keeps the same
            ' mapping.
            If GetSettingValue("NeverShowWellcome", "N") = "N" Then
                Return True
            Else
                Return False
            End If

        End Get
        Set(ByVal value As Boolean)

            If value = True Then
                SetSettingValue("NeverShowWellcome", "N")
            Else
                SetSettingValue("NeverShowWellcome", "Y")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Any non-empty logit value, whatever its syntax, switches log4net to Debug, while
    ''' LogLevelSetting acts only on the "level:n" form.
    ''' </summary>
    Public ReadOnly Property Log4NetLevel() As log4net.Core.Level
        Get
            '/* First level at which we can change is debug, otherwise level is info
            If GetSettingValue("logit", "").Length > 0 Then Return log4net.Core.Level.Debug
            Return log4net.Core.Level.Info
        End Get
    End Property
    Public ReadOnly Property LogLevelSetting() As LogLevel
        Get
            '/* NOT STARTED LOGGING
            Dim pLevel As LogLevel = LogLevel.DoNotLog

            Dim logitCtl As String = ""
            '/* use streamwriter and manage log level ourselves in logevent call
            '\* to enable switching log level on the fly, hold back delivery to ActiveX of log stdout & stderr
            Dim SRegistry As String = GetSettingValue("logit", "")

            logitCtl = SRegistry

            ' An unset logit setting means no logging at all.
            If logitCtl = "" Then
                Return pLevel
            End If

            '/* WARNING may expand on this base syntax (different sub-lines for different log levels or modules)
            '/* else (simple) level [full string is "level:3" with :3 optional]
            If logitCtl.Split(":"c).GetValue(0) = "level" Then
                ' Only "level:n" with a numeric n sets the level: "level:3" gives CInt 3 taken as
                ' a LogLevel, while "level", "level:x" or any other text leave DoNotLog.
                If logitCtl.Split(":"c).Length > 1 AndAlso IsNumeric(logitCtl.Split(":"c).GetValue(1)) Then pLevel = CInt(logitCtl.Split(":"c).GetValue(1))
            End If

            Return pLevel
        End Get

    End Property

#Region "--multi-language supporting --"
    ''' <summary>
    ''' Returns "" rather than Nothing for an unknown key or a failed read. For any key not ending
    ''' in "_URL" it swaps the literal "Brivetix Storage" for the current BrivetixStorageNewName
    ''' entry, so "Open Brivetix Storage" becomes "Open Abc" when that entry is "Abc".
    ''' </summary>
    Public Function GetWording(ByVal WordingName As String, Optional ByVal Flag As Boolean = True) As String

        '/* Return the Language string from the Language table
        CheckAndLoadLanguage(False)

        Dim strInfo As String = ""

        '/* following code and initialisation avoids exceptions on bad reads
        Try
            ' An empty table or a failed language load does not stop this lookup; the catch covers
            ' a read that throws.
            strInfo = Language_String(WordingName)

        Catch ex As Exception
            LogEvent("PublicFunction", "GetWording Read " & WordingName & " Error:" & ex.Message, LogLevel.isError)
            strInfo = ""
        End Try

        '/* must return a string (not nothing) to avoid exceptions on .Length etc
        If strInfo Is Nothing Then Return ""

        '/* replace the Word BrivetixStorageNewName with value stored in table
        '/* but Don't replace URL strings
        If WordingName.EndsWith("_URL") = False Then
            ' The name entry is read straight from the table, not through GetWording, so no second
            ' replacement pass or recursion happens here.
            strInfo = strInfo.Replace("Brivetix Storage", Language_String("BrivetixStorageNewName"))
        End If

        Return strInfo

    End Function

    ''' <summary>
    ''' Check if the Language_String Hashtable is populated
    ''' If not or user asked for a refresh reload the language
    ''' resx and url resx into the hashtable
    ''' </summary>
    ''' <param name="ReloadLang">Reload from XML even if already got</param>
    Public Sub CheckAndLoadLanguage(Optional ByVal ReloadLang As Boolean = False)

        Dim oDictionaryEntry As DictionaryEntry
        '/* check the language_String hash is loaded
        If Language_String.Count = 0 Or ReloadLang Then
            ' Called for its side effect of setting the LanguageSet field, which the path below
            ' uses. Because this whole block runs whenever the table is empty, a failed load is
            ' retried on every later GetWording call.
            Dim strLanguageSet As String = GetLanguageSet
            '/* Initialise
            Dim iResXReader As ResXResourceReader
            Dim Key As String
            Dim StringValue As String

            '/* do the language strings
            Try
                '/* The file exists without a valid resxset value if null constant returned
                iResXReader = New ResXResourceReader(WorkFolder & "Language\" & LanguageSet & ".resx")
                ' Cleared before reading, so a reload replaces old entries instead of adding
                ' duplicate keys that Add would reject.
                If Not Language_String Is Nothing Then Language_String.Clear()

                ' The file is read during enumeration; a missing or bad file throws into the outer
                ' catch below, and the table keeps whatever entries were added up to that point.
                For Each oDictionaryEntry In iResXReader
                    Try

                        ' When a key appears twice, the second Add throws and is skipped, so the
                        ' first value in the file wins.
                        Key = CStr(oDictionaryEntry.Key)
                        StringValue = CStr(oDictionaryEntry.Value)

                        '/* [14229] some languages have dup cultural words eg DELETE & ALLDELETE
                        Language_String.Add(Key, StringValue)
                    Catch ex As Exception
                        '/* bury exceptions on duplicate keys and just move on
                    End Try

                Next

                iResXReader.Close()
                iResXReader = Nothing

            Catch ex As Exception
                LogEvent("PublicFunction", "CheckAndLoadLanguage Read " & LanguageSet & " Wording Error:" & ex.Message, LogLevel.isError)
            End Try
            '/* do the urls
            Try
                Dim iResURLReader As ResXResourceReader
                ' URL entries share the same table as the wording, and GetWording leaves keys
                ' ending in "_URL" untouched by the name swap.
                iResURLReader = New ResXResourceReader(WorkFolder & "Language\1url.resx")

                For Each oDictionaryEntry In iResURLReader
                    Key = CStr(oDictionaryEntry.Key)
                    StringValue = CStr(oDictionaryEntry.Value)

                    ' There is no per-entry catch here: a URL key already in the table, from
                    ' either file, throws on Add and ends the whole URL loop at that entry,
                    ' keeping the entries before it.
                    Language_String.Add(Key, StringValue)
                Next

                iResURLReader.Close()
                iResURLReader = Nothing

            Catch ex As Exception
                LogEvent("PublicFunction", "CheckAndLoadLanguage Read Url Error:" & ex.Message, LogLevel.isError)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Turns whatever code GetLanguageSet found into the lowercase "ll-cc" form used for resx file
    ''' names, falling back to the system language when given "" and to "en-us" on any error.
    ''' </summary>
    Private Sub LanguageSetCheck(ByRef LanguageSet As String)

        Try
            If LanguageSet = "" Then
                Dim intLanguageSet As Integer
                intLanguageSet = GetSystemDefaultLangID()
                ' Hex of the numeric language ID, padded to four digits, gives the Rfc1766 value
                ' name; for example, 1033 gives "409" and then "0409".
                LanguageSet = Hex(intLanguageSet)
                If LanguageSet.Length = 1 Then
                    LanguageSet = "000" & LanguageSet
                ElseIf LanguageSet.Length = 2 Then
                    LanguageSet = "00" & LanguageSet
                ElseIf LanguageSet.Length = 3 Then
                    LanguageSet = "0" & LanguageSet
                End If

                ' Only the text before the first ";" of the registry value is kept, and an absent
                ' value gives "en-us".
                LanguageSet = CStr(Registry.LocalMachine.OpenSubKey("SOFTWARE\Classes\MIME\Database\Rfc1766").GetValue(LanguageSet, "en-us")).Split(";"c).GetValue(0)
            End If

            ' A code shorter than two characters makes Substring throw, which the catch turns into
            ' "en-us".
            Dim CheckLanguage As String = LanguageSet.Substring(0, 2).ToLower

            Select Case CheckLanguage
                Case "zh"
                    ' Only lowercase codes match these tests. Hong Kong and Macau map to the zh-tw
                    ' file and Singapore to zh-cn, while any other zh value, including "zh-TW" or
                    ' plain "zh", passes through unchanged.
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

                    End If

                Case "en"
                    ' Every other listed prefix maps to one fixed regional file whatever region
                    ' was given, so "en-gb" becomes "en-us".
                    LanguageSet = "en-us"


                Case "fr"
                    LanguageSet = "fr-fr"

                Case "de"
                    LanguageSet = "de-de"

                Case "es"
                    LanguageSet = "es-es"

                Case "ru"
                    LanguageSet = "ru-ru"

                Case "it"
                    LanguageSet = "it-it"

                Case "ko"
                    LanguageSet = "ko-kr"

                Case "ja"
                    LanguageSet = "ja-jp"

                Case "ar"
                    LanguageSet = "ar-ae"

                Case "cs"
                    LanguageSet = "cs-cz"

                Case "da"
                    LanguageSet = "da-dk"

                Case "el"
                    LanguageSet = "el-gr"

                Case "fi"
                    LanguageSet = "fi-fi"

                Case "hu"
                    LanguageSet = "hu-hu"

                Case "nl"
                    LanguageSet = "nl-nl"

                ' Both the "nb" and "no" prefixes share the nb-no file.
                Case "nb"
                    LanguageSet = "nb-no"
                Case "no"
                    LanguageSet = "nb-no"

                Case "pl"
                    LanguageSet = "pl-pl"

                Case "pt"
                    ' As with zh, "pt-br" and "pt-pt" keep their own files, plain "pt" becomes
                    ' "pt-pt", and other forms are left as they are.
                    If LanguageSet = "pt-br" Then
                        LanguageSet = "pt-br"
                    ElseIf LanguageSet = "pt" Then
                        LanguageSet = "pt-pt"
                    ElseIf LanguageSet = "pt-pt" Then
                        LanguageSet = "pt-pt"
                    End If

                Case "sk"
                    LanguageSet = "sk-sk"

                Case "sv"
                    LanguageSet = "sv-se"

                Case "th"
                    LanguageSet = "th-th"

                Case "tr"
                    LanguageSet = "tr-tr"

                Case "vi"
                    LanguageSet = "vi-vn"

                    'Establish if this is a country specific language set
                    '/* no
                Case Else
                    'mapping ori language with country
                    LanguageSet = CheckLanguage & "-" & CheckLanguage


                    '/* ensure lower case on the filename or VB6 crashes trying to refer to it/reading messages about it
                    LanguageSet = LanguageSet.ToLower

                    ' Unlisted prefixes double the language part, so "sw-ke" becomes "sw-sw". That
                    ' guess is kept only if its resx file exists; otherwise "en-us" is used.
                    If File.Exists(WorkFolder & "Language\" & LanguageSet & ".resx") = True Then
                    Else
                        '/* Our Servers will default to en-us anyway (sloppy having default lang = gb though)
                        LanguageSet = "en-us"
                    End If

            End Select


        Catch ex As Exception
            LogEvent("PublicFunction", "LanguageSetCheck Error:" & ex.Message, LogLevel.isError)

            ' Any failure, such as a missing Rfc1766 key or a too-short code, ends in "en-us".
            LanguageSet = "en-us"
        End Try

    End Sub

    ''' <summary>
    ''' Check the current installed language set to detect if it is a right-to-left
    ''' language (Arabic and Farsi). 
    ''' </summary>
    ''' <remarks>Based on code in 1-site.aspx relating to language * layout direction in CSS file</remarks>
    Public ReadOnly Property LangIsRightToLeft() As Boolean
        Get

            ' Loading first makes sure LanguageSet has been resolved, and the underscore forms are
            ' accepted alongside the hyphen forms. Since LanguageSetCheck turns every "ar" code
            ' into "ar-ae", all Arabic settings from it pass here.
            CheckAndLoadLanguage(False)
            Try
                Dim CorrectLanguageSet As String = LanguageSet.ToLower
                If CorrectLanguageSet = "ar_ae" Or CorrectLanguageSet = "ar-ae" Then
                    Return True
                ElseIf CorrectLanguageSet = "fa_fa" Or CorrectLanguageSet = "fa-fa" Or CorrectLanguageSet = "fa" Then
                    Return True
                ElseIf CorrectLanguageSet = "fa_ir" Or CorrectLanguageSet = "fa-ir" Then
                    '[18370] Right to left language (fa-ir)
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                LogEvent("PublicFunction", "LangIsRightToLeft Error:" & ex.Message, LogLevel.isError)
                Return False
            End Try
        End Get
    End Property

#End Region

#Region "-- Startup component method --"

    '/*  Check and switched over from HKLM to HKCU 2.0.2
    Private Sub CheckRegVer()

        '/* For versions after and just less than 2.0.2 on HKLM
        Dim rKey As RegistryKey = Nothing
        ' Copies every value of the HKLM key into the HKCU key when the two Version values differ.
        ' Because Version is itself copied, a successful run makes the two equal, and later calls
        ' exit early.
        Dim wKey As RegistryKey = Nothing
        Try
            Dim szRWer As String = ""
            Dim szRHLM As String = ""
            Try
                ' CreateSubKey makes sure the HKCU key exists, so the writable open below has
                ' something to open.
                Registry.CurrentUser.CreateSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore")
            Catch ex As Exception
                LogEvent("PublicFunction", "CheckRegVer CurrentUser CreateRegKey (SOFTWARE\OBSAZA\OmniStore\YoStore) Error:" & ex.Message, LogLevel.isError)
            End Try
            Try
                szRWer = Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("Version", "")
            Catch ex As Exception
                LogEvent("PublicFunction", "CheckRegVer CurrentUser OpenSubKey (SOFTWARE\OBSAZA\OmniStore\YoStore\Version) Error:" & ex.Message, LogLevel.isError)
            End Try
            ' A failed read on either side leaves "" there, so when both reads fail the versions
            ' count as equal and nothing is copied.
            Try
                szRHLM = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("Version", "")
            Catch ex As Exception
                LogEvent("PublicFunction", "CheckRegVer LocalMachine OpenSubKey (SOFTWARE\OBSAZA\OmniStore\YoStore\Version) Error:" & ex.Message, LogLevel.isError)
            End Try

            '/* do the version numbers match (2.0.2 + ?)
            If szRWer = szRHLM Then Exit Sub
            Try
            Catch ex As Exception
                LogEvent("PublicFunction", "CheckRegVer LocalMachine CreateRegKey (SOFTWARE\OBSAZA\OmniStore\YoStore) Error:" & ex.Message, LogLevel.isError)
            End Try

            '/* this is the only way to truely close K1+ shared registry access (see M$ support article 256986)
            If Not rKey Is Nothing Then
                rKey.Close()
                rKey = Nothing
            End If
            Try
                ' If the HKLM key is absent, rKey is Nothing and the ValueCount read below throws
                ' into the outer catch.
                rKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore")
            Catch ex As Exception
                LogEvent("PublicFunction", "CheckRegVer LocalMachine OpenSubKey (SOFTWARE\OBSAZA\OmniStore\YoStore) Error:" & ex.Message, LogLevel.isError)
            End Try
            '/* do wer only once
            Try
                ' A Nothing wKey makes each SetValue throw; each failure is logged per value while
                ' the loop carries on.
                wKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore", True)
            Catch ex As Exception

            End Try

            Dim i As Integer
            Dim sz As String
            For i = 0 To rKey.ValueCount - 1
                sz = ""
                Try
                    ' Names come from GetValueNames by index, so each HKLM value overwrites the
                    ' HKCU value of the same name, and values found only in HKCU are kept.
                    sz = rKey.GetValueNames().GetValue(i)
                    wKey.SetValue(sz, rKey.GetValue(rKey.GetValueNames().GetValue(i), ""))
                Catch ex As Exception
                    LogEvent("PublicFunction", "CheckRegVer CurrentUser SetValue (SOFTWARE\OBSAZA\OmniStore\YoStore\" & sz & ") Error:" & ex.Message, LogLevel.isError)
                End Try

            Next
            '/* this is the only way to truely close K1+ shared registry access (see M$ support article 256986)
            If Not rKey Is Nothing Then
                rKey.Close()
                rKey = Nothing
            End If
            If Not wKey Is Nothing Then
                wKey.Close()
                wKey = Nothing
            End If
        Catch ex As Exception
            LogEvent("PublicFunction", "CheckRegVer Error:" & ex.Message, LogLevel.isError)
            ' Closing here as well means a copy that fails partway does not leave the keys open.
            If Not rKey Is Nothing Then rKey.Close()
            If Not wKey Is Nothing Then wKey.Close()
        End Try
    End Sub

#End Region

End Class
