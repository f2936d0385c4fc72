' Builds, caches and persists a hardware fingerprint for self-activation, and adds helpers for
' Unix-second time conversion, a file lock probe and string encryption. GetSelfActivation_Info
' first returns the SelfActivation_Info field, then tries the SINFO setting decrypted in two
' layers, and otherwise queries WMI baseboard, system product and network adapter data into
' semicolon-joined "key:value" pairs. CheckBriveriaModel decides whether the baseboard is queried
' a second time for its product and serial number. A rebuilt string is encrypted back into SINFO
' and cached, and Get_MANU_PROD later splits the SelfActivationInfo member into manufacturer and
' product values.
Imports System
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing.Icon
Imports System.Drawing
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Management
Imports System.Web.HttpUtility
Imports System.Math
Imports System.Version
Imports System.TimeZone

Imports SimpleAES64Lib.SimpleAES64Class
Imports System.Security.Cryptography.X509Certificates
Imports Newtonsoft.Json
Imports System.Security.Cryptography.Pkcs

#If WIN64 Then
Imports SIMPLEAESLib.NegaDigi
Imports SIMPLEAESLib.Verifier
Imports SIMPLEAESLib.VerifierClass
#End If


Partial Public Class PublicFunction

    ''' <summary>
    ''' Cached plain-text fingerprint shared by GetSelfActivation_Info; a blank value means it has
    ''' not been loaded or built yet in this instance.
    ''' </summary>
    Private SelfActivation_Info As String

#Region "Yoga"


    ''' <summary>
    ''' Maps the encrypted "AM" registry value to a BriveriaModel by exact, case-sensitive text
    ''' match; an empty value, a decryption exception or unmatched text leaves the result at the
    ''' enum's default value.
    ''' </summary>
    Public Function CheckBriveriaModel() As BriveriaModel
        Dim ret_BriveriaModel As BriveriaModel

        Dim ALLAsusmodel As String
        ' GetValue is given "" as its default, so a missing "AM" value skips decryption entirely
        ' instead of raising.
        Dim EncryptAM As String = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("AM", "")
        If EncryptAM = "" Then
        Else
            Try
                ' Removes the outer layer keyed by GetPC_ID, then the inner layer with an empty
                ' key, the inverse of the order used when SINFO is written in
                ' GetSelfActivation_Info.
                ALLAsusmodel = ObsazaAES_StringDecrypt(ObsazaAES_StringDecrypt(EncryptAM, GetPC_ID), "")

                If ALLAsusmodel = "BRIVERIA_MODEL_Motherboard" Then
                    ret_BriveriaModel = BriveriaModel.BRIVERIA_MODEL_Motherboard
                ElseIf ALLAsusmodel = "BRIVERIA_MODEL_Desktop" Then
                    ret_BriveriaModel = BriveriaModel.BRIVERIA_MODEL_Desktop

                ElseIf ALLAsusmodel = "BRIVERIA_MODEL_AIO_EBOX" Then
                    ret_BriveriaModel = BriveriaModel.BRIVERIA_MODEL_AIO_EBOX
                ElseIf ALLAsusmodel = "BRIVERIA_MODEL_UnKnown" Then
                    ret_BriveriaModel = BriveriaModel.BRIVERIA_MODEL_UnKnown
                ElseIf ALLAsusmodel = "BRIVERIA_MODEL_Error" Then
                    ret_BriveriaModel = BriveriaModel.BRIVERIA_MODEL_Error

                End If
            Catch ex As Exception
            End Try
        End If
        Return ret_BriveriaModel
    End Function
    ''' <summary>
    ''' Takes the Model of the first Win32_ComputerSystem instance that reports a non-empty one and
    ''' checks it against a fixed model list; WMI errors are logged and lead to False.
    ''' </summary>
    Public Function IsModelOutGitBox() As Boolean
        Dim WmiQuery As ManagementObjectSearcher = Nothing
        Dim wmiObj As ManagementObject = Nothing
        Dim sModel As String = ""
        Try
            WmiQuery =
                New ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
            For Each wmiObj In WmiQuery.Get
                Try
                    sModel = wmiObj("Model")
                Catch ex As Exception
                    debugLog2("PublicFunction", "IsModelOutGitBox 1 Model Error:" & ex.Message, LogLevel.isError)
                End Try
                If Not String.IsNullOrEmpty(sModel) Then
                    Exit For
                End If
            Next
            WmiQuery = Nothing
        Catch ex As Exception
            debugLog2("PublicFunction", "IsModelOutGitBox 1 Error:" & ex.Message, LogLevel.isError)
        End Try

        Try
            ' Every entry is fenced by semicolons, so searching for ";" + model + ";" matches
            ' whole entries only: "T100TA" matches ";T100TA;" but not the text inside ";T100TAD;".
            ' An empty model searches for ";;", which the list never contains, so it returns
            ' False.
            Dim OutGitBoxModels As String = ";T100TA;T100TAD;T100TAF;T101TA;T102TA;M80TA;M81TA;M82TA;T100TAR;T100TAL;T100TAS;T100TAM;T300CHI;T90CHI;T100CHI" &
            ";T100TAN;T200TA;T200TAC;T100HA;T100HAN;" &
            "T302CHI;T303UA;T102HA;T101HA;T304UA;X205TA;E403SA;E205SA;E200HA;X205TAW;E403NA;"
            ' Upper-casing lets a lower-case WMI model still match the upper-case list.
            If OutGitBoxModels.IndexOf(";" + sModel.ToUpper + ";") >= 0 Then
                debugLog2("PublicFunction", "IsModelOutGitBox - YES :" + sModel, LogLevel.Msg)
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Fills BRIVETIX_MANU and BRIVETIX_PROD from the fingerprint's "manufacturer" and
    ''' "productname" pairs, and does nothing while both are already set. Each value is the text
    ''' between the first and second colon of its pair.
    ''' </summary>
    Private Sub Get_MANU_PROD()
        If (BRIVETIX_MANU = "" Or BRIVETIX_PROD = "") Then
            Dim mSelfActivationInfo As String = Me.SelfActivationInfo

            Dim mSelfActivationInfo_array() As String = mSelfActivationInfo.Split(";")

            Dim i As Integer
            For i = 0 To mSelfActivationInfo_array.Length - 1
                If (mSelfActivationInfo_array(i).Split(":").GetValue(0) = "manufacturer") Then
                    BRIVETIX_MANU = mSelfActivationInfo_array(i).Split(":").GetValue(1)
                ElseIf (mSelfActivationInfo_array(i).Split(":").GetValue(0) = "productname") Then
                    BRIVETIX_PROD = mSelfActivationInfo_array(i).Split(":").GetValue(1)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns the fingerprint string, looking first at the cached field, then at the SINFO
    ''' setting, and rebuilding from WMI only when both are empty; a rebuilt value is written back
    ''' so later calls skip the WMI queries.
    ''' </summary>
    Public Function GetSelfActivation_Info() As String
        Dim sSelfActivation_Info As String = ""
        Dim sSelfActivationString As String = ""

        If Me.SelfActivation_Info.Trim = "" Then
            Me.SelfActivation_Info = ""
            '開機後只取一次，所以需要先從 Registery 讀出(之後若有更新資訊要在寫入)
            Try
                Try
                    ' A decryption failure leaves the field empty, which sends control into the
                    ' rebuild branch below rather than failing the call.
                    Me.SelfActivation_Info = ObsazaAES_StringDecrypt(ObsazaAES_StringDecrypt(GetSettingValue("SINFO", "", False), GetPC_ID), "")
                Catch ex As Exception
                    Me.SelfActivation_Info = ""
                End Try

            Catch ex As Exception
                debugLog2("PublicFunction", "GetSelfActivation_Info read SINFO Error:" + ex.Message, LogLevel.isError)
            End Try
        End If

        If Me.SelfActivation_Info = "" Then
            sSelfActivationString = ""

            Try

                sSelfActivationString = ""
                Dim objWQ As System.Management.ManagementObjectSearcher
                Dim obj As System.Management.ManagementObject
                Dim uuid As String
                Dim manufacturer As String = ""
                Dim model As String = ""
                Dim sUUID As String = ""
                Dim serialnumber As String = ""
                Dim IdentifyingNumber As String = ""
                Dim briveriaMODEL As BriveriaModel

                Try
                    'manufacturer : -> baseboard manufacturer
                    'productname: -> baseboard product
                    'uuid : same as UUID - > computersystemproduct uuid - >
                    'machineid: same as IdentifyingNumber -> computersystemproduct identifyingnumber 
                    objWQ =
                          New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
                    ' Stops at the first baseboard with both manufacturer and model non-empty;
                    ' otherwise the values from the last instance seen are kept.
                    For Each obj In objWQ.Get
                        Try
                            manufacturer = obj("Manufacturer")
                            ' Substring(0, 49) keeps 49 characters, so a 60-character name becomes
                            ' 49 characters, while a 50-character name is left at 50.
                            If manufacturer.Length > 50 Then
                                manufacturer = manufacturer.Substring(0, 49)
                            End If
                        Catch ex As Exception
                            debugLog2("PublicFunction", "GetSelfActivation_Info 1 1 Error:" + ex.Message, LogLevel.isError)
                        End Try
                        Try
                            ' When reading Model throws, Product is tried in the catch; the check
                            ' below also falls back to Product when Model came back null or empty.
                            model = obj("Model")
                        Catch ex As Exception
                            debugLog2("PublicFunction", "GetSelfActivation_Info 1 Model Error:" + ex.Message, LogLevel.isError)
                            Try
                                model = obj("Product")
                            Catch ex2 As Exception
                                debugLog2("PublicFunction", "GetSelfActivation_Info 1 Product Error:" + ex2.Message, LogLevel.isError)
                            End Try
                        End Try

                        Try
                            If String.IsNullOrEmpty(model) Then
                                model = obj("Product")
                            End If
                        Catch ex As Exception
                            debugLog2("PublicFunction", "GetSelfActivation_Info 1 Product Error:" + ex.Message, LogLevel.isError)
                        End Try
                        If model.Length > 50 Then
                            model = model.Substring(0, 49)
                        End If
                        If (manufacturer = "" Or model = "") Then
                        Else
                            Exit For
                        End If
                    Next
                    objWQ = Nothing
                Catch ex As Exception
                    debugLog2("PublicFunction", "GetSelfActivation_Info 1 Error:" + ex.Message, LogLevel.isError)
                End Try

                serialnumber = ""
                ' For the motherboard model, the baseboard is queried again, taking Product
                ' directly and also SerialNumber; Desktop and AIO_EBOX keep the first-pass values
                ' and get their serial number from IdentifyingNumber further down.
                briveriaMODEL = CheckBriveriaModel()

                If briveriaMODEL = BriveriaModel.BRIVERIA_MODEL_Motherboard Then
                    Try

                        manufacturer = ""
                        model = ""
                        objWQ =
                               New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
                        For Each obj In objWQ.Get
                            Try
                                manufacturer = obj("Manufacturer")
                                If manufacturer.Length > 50 Then
                                    manufacturer = manufacturer.Substring(0, 49)
                                End If
                            Catch ex As Exception
                                debugLog2("PublicFunction", "GetSelfActivation_Info 2 1 Error:" + ex.Message, LogLevel.isError)
                            End Try
                            Try
                                model = obj("Product")
                                ' Invariant lower-casing makes the "briveria" test independent of
                                ' the current culture, so any casing of the manufacturer name adds
                                ' the "(N)" suffix.
                                If (manufacturer.ToLower(System.Globalization.CultureInfo.InvariantCulture).IndexOf("briveria") >= 0) Then
                                    model = model & "(N)"
                                End If
                            Catch ex As Exception
                                debugLog2("PublicFunction", "GetSelfActivation_Info 2 2 Error:" + ex.Message, LogLevel.isError)
                            End Try
                            ' Truncation runs after the suffix is appended, so a 48-character
                            ' product plus "(N)" gives 51 characters and is cut to 49, dropping
                            ' "N)".
                            If model.Length > 50 Then
                                model = model.Substring(0, 49)
                            End If
                            Try
                                serialnumber = obj("SerialNumber")
                            Catch ex As Exception
                                debugLog2("PublicFunction", "GetSelfActivation_Info 2 3 Error:" + ex.Message, LogLevel.isError)

                            End Try


                            ' This loop exits only when manufacturer, model and serial number are
                            ' all non-empty.
                            If (manufacturer = "" Or model = "" Or serialnumber = "") Then
                            Else
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                        debugLog2("PublicFunction", "GetSelfActivation_Info 2 Error:" + ex.Message, LogLevel.isError)
                    End Try
                ElseIf (briveriaMODEL = BriveriaModel.BRIVERIA_MODEL_AIO_EBOX Or briveriaMODEL = BriveriaModel.BRIVERIA_MODEL_Desktop) Then
                End If
                Try
                    objWQ =
                           New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystemProduct")
                    For Each obj In objWQ.Get
                        Try
                            ' Reverses the byte pairs inside every hyphen group except the last:
                            ' "12345678-ABCD-EF01-2345-6789ABCDEF01" becomes
                            ' "78563412-CDAB-01EF-4523-6789ABCDEF01". The last group is appended
                            ' unchanged.
                            uuid = obj("UUID")
                            'converter
                            Dim uuidsplit() As String = uuid.Split("-")
                            uuid = ""
                            Dim i As Integer
                            Dim j As Integer
                            For i = 0 To uuidsplit.Length - 2
                                For j = 1 To uuidsplit(i).Length / 2
                                    uuid = uuid & uuidsplit(i).Substring(uuidsplit(i).Length - j * 2, 2)
                                Next
                                uuid = uuid & "-"
                            Next
                            uuid = uuid & uuidsplit(uuidsplit.Length - 1)
                            sUUID = uuid.Trim
                            ' IdentifyingNumber fills machineid only when the baseboard pass gave
                            ' no serial number, so a motherboard serial takes precedence.
                            If (serialnumber = "") Then
                                IdentifyingNumber = obj("IdentifyingNumber")
                                serialnumber = IdentifyingNumber.Trim
                            End If
                        Catch ex As Exception
                            debugLog2("PublicFunction", "GetSelfActivation_Info 3 Error:" + ex.Message, LogLevel.isError)
                        End Try
                    Next
                    objWQ = Nothing
                Catch ex As Exception
                    debugLog2("PublicFunction", "GetSelfActivation_Info 3 Error:" + ex.Message, LogLevel.isError)
                End Try

                '抓不到 BaseBoard 資訊則顯示 Win32_ComputerSystemProduct 資訊   
                Try
                    ' Pairs are appended in a fixed order (manufacturer, productname, uuid,
                    ' machineid, mac), with IIf adding ";" before every pair but the first, e.g.
                    ' "manufacturer:X;productname:Y;uuid:...;machineid:...;mac:...". Get_MANU_PROD
                    ' depends on the "manufacturer" and "productname" keys.
                    sSelfActivationString =
                        sSelfActivationString & IIf(sSelfActivationString = "", "", ";") &
                        "manufacturer:" & manufacturer.Trim
                Catch ex As Exception

                End Try

                Try
                    sSelfActivationString =
                       sSelfActivationString & IIf(sSelfActivationString = "", "", ";") &
                       "productname:" & model.Trim
                Catch ex As Exception

                End Try

                Try
                    sSelfActivationString =
                         sSelfActivationString & IIf(sSelfActivationString = "", "", ";") &
                         "uuid:" & sUUID
                Catch ex As Exception

                End Try

                Try
                    sSelfActivationString =
                         sSelfActivationString & IIf(sSelfActivationString = "", "", ";") &
                         "machineid:" & serialnumber
                Catch ex As Exception

                End Try


                'mac
                Dim i_mac As String = ""
                Dim i_macbyTB As String = ""
                Try
                    objWQ =
                           New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapter")
                    For Each obj In objWQ.Get
                        Try
                            ' Keeps the first adapter that has any MAC address, with colons
                            ' removed: "00:11:22:33:44:55" becomes "001122334455".
                            If (Trim(obj("MACAddress") & "") <> "" And i_mac.Length = 0) Then
                                i_mac = Trim(obj("MACAddress") & "")
                                i_mac = i_mac.Replace(":", "")
                            End If

                            Dim idesc As String = Trim(obj("Description") & "")
                            ' IndexOf must be greater than 0, so the text only counts when it
                            ' follows at least one character; a description starting with
                            ' "Ethernet" is not matched. The first matching adapter ends the loop,
                            ' even if its MAC is empty.
                            If idesc.IndexOf("10/100") > 0 Or idesc.IndexOf("Ethernet") > 0 Then
                                i_macbyTB = Trim(obj("MACAddress") & "")
                                i_macbyTB = i_macbyTB.Replace(":", "")
                                Exit For
                            End If
                        Catch ex As Exception
                            debugLog2("PublicFunction", "GetSelfActivation_Info 4 Error:" + ex.Message, LogLevel.isError)
                        End Try
                    Next
                    objWQ = Nothing
                Catch ex As Exception
                    debugLog2("PublicFunction", "GetSelfActivation_Info 4 1 Error:" + ex.Message, LogLevel.isError)
                End Try

                ' The matching adapter's MAC is preferred; the first adapter with any MAC is used
                ' when no match was found or the match had none.
                If i_macbyTB = "" Then

                    sSelfActivationString =
                        sSelfActivationString & IIf(sSelfActivationString = "", "", ";") &
                        "mac:" & i_mac.Trim
                Else
                    sSelfActivationString =
                        sSelfActivationString & IIf(sSelfActivationString = "", "", ";") &
                        "mac:" & i_macbyTB.Trim
                End If


                sSelfActivation_Info = sSelfActivationString

            Catch ex As Exception
                debugLog2("PublicFunction", "GetSelfActivation_Info Error:" + ex.Message, LogLevel.isError)
            End Try


            ' Only a non-empty result is persisted, and the field is set only after
            ' SetSettingValue succeeds, so a failed write makes the next call rebuild again.
            If sSelfActivation_Info.Trim <> "" Then
                Try
                    ' The encryption order must stay the inverse of the reads here and in
                    ' CheckBriveriaModel: empty key inside, GetPC_ID outside.
                    SetSettingValue("SINFO", ObsazaAES_StringEncrypt(ObsazaAES_StringEncrypt(sSelfActivation_Info, ""), GetPC_ID), False)

                    Me.SelfActivation_Info = sSelfActivation_Info
                Catch ex As Exception
                    debugLog2("PublicFunction", "GetSelfActivation_Info write SINFO Error:" + ex.Message, LogLevel.isError)
                End Try
            End If
        Else
            ' Cached path: no registry or WMI access happens once the field holds a value.
            sSelfActivation_Info = Me.SelfActivation_Info
        End If

        Return sSelfActivation_Info
    End Function

#End Region
#Region "Public Function 公用函式-數學轉換與判斷"
    ''' <summary>
    ''' Converts DateTime ticks to seconds since the Unix epoch at 0001-based tick
    ''' 621355968000000000. The division yields a Double that is rounded to the nearest Long with
    ''' ties to even, so epoch ticks plus 15,000,000 (1.5 s) give 2 and plus 25,000,000 give 2. Any
    ''' exception returns 0.
    ''' </summary>
    Public Function GetSecondFromTick(tick As Long) As Long
        Dim ret As Long
        Try
            Dim sd As DateTime
            sd = New DateTime(1970, 1, 1, 0, 0, 0, 0)
            ret = (tick - sd.Ticks) / TimeSpan.TicksPerSecond

            sd = Nothing
        Catch ex As Exception
            ret = 0L
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Inverse of GetSecondFromTick: seconds times 10,000,000 plus the epoch's ticks, so 1 returns
    ''' 621355978000000000. ToUniversalTime leaves a Utc-kind value unchanged, so both branches add
    ''' the same epoch ticks. Any exception, including overflow on very large input, returns 0.
    ''' </summary>
    Public Function GetTickFromSecond(Insecond As Long) As Long
        Dim ret As Long
        Try
            Dim sd As DateTime
            If Environment.OSVersion.Version.Major >= 6 Then
                sd = New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc).ToUniversalTime
            Else
                sd = New DateTime(1970, 1, 1, 0, 0, 0, 0)
            End If
            ret = Insecond * TimeSpan.TicksPerSecond
            ret = ret + sd.Ticks
            sd = Nothing
        Catch ex As Exception
            ret = 0L
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Wraps the ticks from GetTickFromSecond as a UTC DateTime; both branches give the same value.
    ''' An out-of-range tick count is logged and replaced with a fixed fallback DateTime.
    ''' </summary>
    Public Function GetDatetimeFromSecond(Insecond As Long) As DateTime
        Dim ret As DateTime
        Try
            Dim tick As Long = GetTickFromSecond(Insecond)
            If Environment.OSVersion.Version.Major >= 6 Then
                ret = New DateTime(tick, DateTimeKind.Utc).ToUniversalTime
            Else
                ret = New DateTime(tick, DateTimeKind.Utc)
            End If
        Catch ex As Exception
            debugLog(debugType.Log_Error, "GetDatetimeFromSecond Err:" & Insecond & "-" & ex.Message)
            ret = New DateTime(2008, 5, 1, 0, 0, 0)
        End Try
        Return ret
    End Function


    ''' <summary>
    ''' Converts a local time to UTC with the current time zone and then to Unix seconds, narrowed
    ''' into an Integer; any exception returns a fixed constant instead.
    ''' </summary>
    Public Function GetSecondFromDatetime(Indate As DateTime) As Integer
        Dim ret As Integer
        Try
            Dim TZI As System.TimeZone = System.TimeZone.CurrentTimeZone
            ret = GetSecondFromTick(TZI.ToUniversalTime(Indate).Ticks)
            TZI = Nothing

        Catch ex As Exception
            Dim TZI As System.TimeZone = System.TimeZone.CurrentTimeZone
            ret = 1209600000
            TZI = Nothing
        End Try
        Return ret
    End Function

#End Region
#Region "Public file function"
    ''' <summary>
    ''' Reports True when the file cannot be opened for writing with write sharing. Any exception
    ''' counts as locked, including a missing directory or denied access. Because of OpenOrCreate, a
    ''' missing file is created empty and reported as not locked.
    ''' </summary>
    Public Function FileIsLock(Path As String) As Boolean
        Dim PCFileStream As FileStream = Nothing
        Dim FileBusy As Boolean = False
        Try

            PCFileStream = New FileStream(Path, FileMode.OpenOrCreate, FileAccess.Write, FileShare.Write)
            PCFileStream.Close()
            PCFileStream.Dispose()
            PCFileStream = Nothing
        Catch ex As Exception
            FileBusy = True
        Finally
            ' A stream is still assigned here only when the try failed after the open succeeded;
            ' it is then closed so the probe never leaves the file open.
            If PCFileStream Is Nothing Then
            Else
                PCFileStream.Close()
                PCFileStream.Dispose()
                PCFileStream = Nothing
            End If
        End Try
        Return FileBusy
    End Function

#End Region

    ''' <summary>
    ''' Encrypts either through ObsazaAES_StringEncrypt or through an AES encryptor whose key and IV
    ''' are both derived from sKey. The result is Base64 text. It returns Nothing when
    ''' NotCallByObsazaAP is True or when encryption throws (the error is logged).
    ''' </summary>
    Public Function EncryptString(sInputString As String, sKey As String, UseObsazaAes As Boolean) As String
        Dim sOutString As String = Nothing
        If NotCallByObsazaAP = True Then
            Exit Function
        End If

        If UseObsazaAes = True Then
            Try
                sOutString = ObsazaAES_StringEncrypt(sInputString, sKey)
            Catch ex As Exception
                debugLog2("PublicFunction", "EncryptString UseObsazaAes Error:" & ex.Message, LogLevel.isError)
            End Try
        Else
            Try
                Dim Broken As Byte() = Encoding.UTF8.GetBytes(sInputString)
                Dim input As New MemoryStream(Broken)
                Dim output As New MemoryStream
                Dim algo As New RijndaelManaged
                Dim sKey16 As String = sKey
                ' The key becomes exactly 16 ASCII characters, used as both Key and IV, which
                ' gives AES-128. A 20-character key keeps its last 16 characters. "abcde" doubles
                ' to 10, then 20 characters, and its last 16, "eabcdeabcdeabcde", are used.
                If sKey.Length = 16 Then
                    algo.IV = System.Text.Encoding.ASCII.GetBytes(sKey16)
                    algo.Key = System.Text.Encoding.ASCII.GetBytes(sKey)
                ElseIf sKey.Length > 16 Then
                    sKey16 = sKey.Substring(sKey.Length - 16)
                    algo.Key = System.Text.Encoding.ASCII.GetBytes(sKey16)
                    algo.IV = System.Text.Encoding.ASCII.GetBytes(sKey16)
                ElseIf sKey.Length < 16 Then
                    ' An empty key stops the doubling at once, so the Substring below throws and
                    ' the call returns Nothing after logging.
                    While sKey16.Length < 16 AndAlso sKey16 <> ""
                        sKey16 = sKey16 & sKey16
                    End While
                    sKey16 = sKey16.Substring(sKey16.Length - 16)
                    algo.Key = System.Text.Encoding.ASCII.GetBytes(sKey16)
                    algo.IV = System.Text.Encoding.ASCII.GetBytes(sKey16)
                End If

                Dim enc As ICryptoTransform = algo.CreateEncryptor()
                Dim crypStream As CryptoStream
                crypStream = New CryptoStream(output, enc, CryptoStreamMode.Write)

                ' The whole UTF-8 input is copied into one buffer and written in a single call;
                ' RijndaelManaged defaults to CBC mode with PKCS7 padding.
                Dim ar As Byte() = New Byte(input.Length - 1) {}
                input.Read(ar, 0, ar.Length)
                crypStream.Write(ar, 0, ar.Length)
                ' Closing the CryptoStream flushes the final padded block into output, so ToArray
                ' must come after Close or the last block would be missing.
                crypStream.Close()
                sOutString = Convert.ToBase64String(output.ToArray)
                crypStream = Nothing
                enc = Nothing
                algo = Nothing
                output = Nothing
                input = Nothing
                Broken = Nothing
            Catch ex As Exception
                debugLog2("PublicFunction", "EncryptString AES Error:" & ex.Message, LogLevel.isError)
            End Try
        End If
        Return sOutString
    End Function

End Class
