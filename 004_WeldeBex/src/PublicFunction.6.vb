Imports System.IO
Imports System.Security.Cryptography

Partial Public Class PublicFunction


#Region " sub class \public common for all DLL "

    Public Function GetPC_ID() As String
        Dim S As String = ""
        Dim Search As System.Management.ManagementObjectSearcher
        Dim MO As System.Management.ManagementObject
        Try
            Search = New System.Management.ManagementObjectSearcher("SELECT PNPDeviceID FROM Win32_DiskDrive")
            For Each MO In Search.Get()
                S = MO.Item("PNPDeviceID")
                If S.Length > 0 Then
                    Exit For
                End If
            Next MO
            Search = Nothing
        Catch ex As Exception
            LogEvent("PublicFunction", "GetPC_ID Win32_DiskDrive Error:" + ex.Message, LogLevel.isError)
            Try
                Search = New System.Management.ManagementObjectSearcher("SELECT ProcessorId FROM Win32_Processor")
                For Each MO In Search.Get()
                    S = MO.Item("ProcessorId")
                    If S.Length > 0 Then
                        Exit For
                    End If
                Next MO
                Search = Nothing
            Catch exCp As Exception
                LogEvent("PublicFunction", "GetPC_ID Win32_Processor Error:" + exCp.Message, LogLevel.isError)
            End Try
        End Try

        If S.Length > 16 Then
            S = S.Substring(S.Length - 16, 16)
        Else
            If S.Length < 16 Then
                Do Until S.Length >= 16
                    S = S + S
                Loop
                S = S.Substring(0, 16)
            End If
        End If

        Return S
    End Function
    Public Function GetBIOS_SN() As String
        Dim sKey As String = ""
        Dim Search As System.Management.ManagementObjectSearcher
        Dim MO As System.Management.ManagementObject
        Try
            Search = New System.Management.ManagementObjectSearcher("SELECT SerialNumber FROM Win32_Bios")
            For Each MO In Search.Get()
                sKey = MO.Item("SerialNumber")
                If GetPC_ID.Length > 0 Then
                    Exit For
                End If
            Next MO
            Search = Nothing
        Catch ex As Exception
            LogEvent("PublicFunction", "GetBIOS_SN Error:" + ex.Message, LogLevel.isError)
        End Try
        Return sKey
    End Function
    Public Function GetProd_Info() As String
        Dim sKey As String = ""
        Dim sID As String

        Dim Search As System.Management.ManagementObjectSearcher
        Dim MO As System.Management.ManagementObject
        Try
            Search = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystemProduct")
            For Each MO In Search.Get()
                Try
                    sID = MO.Item("IdentifyingNumber")
                    sKey = sKey & IIf(sKey = "", "", ";") & "id:" & sID
                Catch ex As Exception
                    LogEvent("PublicFunction", "GetProd_Info IdentifyingNumber Error:" + ex.Message, LogLevel.isError)
                End Try
                Try
                    sID = MO.Item("Name")
                    sKey = sKey & IIf(sKey = "", "", ";") & "name:" & sID
                Catch ex As Exception
                    LogEvent("PublicFunction", "GetProd_Info Name Error:" + ex.Message, LogLevel.isError)
                End Try
                Try
                    sID = MO.Item("SKUNumber")
                    sKey = sKey & IIf(sKey = "", "", ";") & "sku:" & sID
                Catch ex As Exception
                    LogEvent("PublicFunction", "GetProd_Info SKUNumber Error:" + ex.Message, LogLevel.isError)
                End Try
                Try
                    sID = MO.Item("UUID")
                    sKey = sKey & IIf(sKey = "", "", ";") & "uuid:" & sID
                Catch ex As Exception
                    LogEvent("PublicFunction", "GetProd_Info UUID Error:" + ex.Message, LogLevel.isError)
                End Try
                Try
                    sID = MO.Item("Vendor")
                    sKey = sKey & IIf(sKey = "", "", ";") & "vendor:" & sID
                Catch ex As Exception
                    LogEvent("PublicFunction", "GetProd_Info Vendor Error:" + ex.Message, LogLevel.isError)
                End Try
                Try
                    sID = MO.Item("Version")
                    sKey = sKey & IIf(sKey = "", "", ";") & "version:" & sID
                Catch ex As Exception
                    LogEvent("PublicFunction", "GetProd_Info Version Error:" + ex.Message, LogLevel.isError)
                End Try
            Next MO
            Search = Nothing
        Catch exe As Exception
            LogEvent("PublicFunction", "GetProd_Info Win32_ComputerSystemProduct Error:" + exe.Message, LogLevel.isError)
        End Try
        Return sKey

    End Function
    Public Function GetSelfActivation_Info() As String
        Dim sKey As String = ""
        Dim sID, MAC, MACwithColon As String
        Dim Search As System.Management.ManagementObjectSearcher
        Dim MO As System.Management.ManagementObject
        Dim ex, exe As System.Exception
        Dim i, j As Integer
        Try

            sKey = ""
            Search = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
            For Each MO In Search.Get()
                Try
                    sID = MO.Item("Manufacturer")
                    sKey = sKey & IIf(sKey = "", "", ";") & "manufacturer:" & sID.Trim
                Catch ex
                End Try
                Try
                    sID = MO.Item("Model")
                    sKey = sKey & IIf(sKey = "", "", ";") & "productname:" & sID.Trim
                Catch exe
                End Try
            Next MO
            Search = Nothing
            Search = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystemProduct")
            For Each MO In Search.Get()
                Try
                    sID = MO.Item("UUID")
                    Dim ar() As String = sID.Split("-"c)
                    sID = ""
                    For i = 0 To ar.Length - 2
                        For j = 1 To ar(i).Length / 2
                            sID = sID + ar(i).Substring(ar(i).Length - j * 2, 2)
                        Next
                        sID = sID + "-"
                    Next
                    sID = sID + ar(ar.Length - 1)
                    sKey = sKey & IIf(sKey = "", "", ";") & "uuid:" & sID.Trim

                    sID = MO.Item("IdentifyingNumber")
                    sKey = sKey & IIf(sKey = "", "", ";") & "machineid:" & sID.Trim
                Catch exee As Exception
                    LogEvent("PublicFunction", "GetSelfActivation_Info Change UUID For Same UUID with LINUX Start Error:" + exee.Message, LogLevel.isError)
                End Try
            Next MO
            Search = Nothing
            Search = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapter")
            MACwithColon = ""
            MAC = ""
            For Each MO In Search.Get()
                Try
                    If Trim(MO.Item("MACAddress") & "") <> "" And MACwithColon.Length > 0 Then
                        MACwithColon = Trim(MO.Item("MACAddress") & "")
                        MACwithColon = MACwithColon.Replace(":", "")
                    End If

                    Dim sDesc1 As String = Trim(MO.Item("Description") & "")
                    If sDesc1.IndexOf("10/100") > 0 Or sDesc1.IndexOf("Ethernet") > 0 Then
                        MAC = Trim(MO.Item("MACAddress") & "")
                        MAC = MAC.Replace(":", "")
                        Exit For
                    End If
                Catch exGN1 As Exception
                    LogEvent("PublicFunction", "GetSelfActivation_Info Win32_NetworkAdapter Error:" + exGN1.Message, LogLevel.isError)
                End Try
            Next MO
            Search = Nothing


            If MAC = "" Then
                sKey = sKey & IIf(sKey = "", "", ";") & "mac:" & MACwithColon.Trim
            Else
                sKey = sKey & IIf(sKey = "", "", ";") & "mac:" & MAC.Trim
            End If


        Catch exm As Exception
            LogEvent("PublicFunction", "GetSelfActivation_Info Error:" + exm.Message, LogLevel.isError)
        End Try

        Return sKey

    End Function
    Public Function CheckFileLocked(ByVal filepath As String) As Boolean
        Dim locked As Boolean = False
        Dim oFileStream As System.IO.FileStream = Nothing
        If System.IO.File.Exists(filepath) Then
            Try
                oFileStream = System.IO.File.Open(filepath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
            Catch ex As Exception
                locked = True
            Finally
                If Not oFileStream Is Nothing Then
                    Try
                        oFileStream.Close()
                        oFileStream.Dispose()
                    Catch ex As Exception

                    Finally
                        oFileStream = Nothing
                    End Try
                End If
            End Try
            Return locked
        End If
        Return False
    End Function

    Public Function ExecuteNonQuery(ByVal SQL As String) As Integer
        Dim r As Integer
        r = ClientDB.ExecuteNonQuery(SQL, False)
        Dim sqll As String = SQL.ToLower
        If sqll.IndexOf(" propertytable") > 0 Then
            ClientDB_B.ExecuteNonQuery(SQL, False)
        ElseIf sqll.IndexOf(" ruletable") > 0 Then
            ClientDB_B.ExecuteNonQuery(SQL, False)
        ElseIf sqll.IndexOf(" excluderuletable") > 0 Then
            ClientDB_B.ExecuteNonQuery(SQL, False)
        End If
        Return r
    End Function
    Public Function ExecuteScalar(ByVal SQL As String) As Object
        Dim r As Object
        r = ClientDB.ExecuteScalar(SQL, False)
        Return r
    End Function

    Public Function ExecuteQuery(ByVal SQL As String) As DataTable
        Dim TBL As DataTable
        TBL = ClientDB.ExecuteQuery(SQL, False)
        Return TBL
    End Function

    Public Function GetSecondFromTick(ByVal tick As Long) As Long
        Try
            Dim mSecond As Long
            Dim epochStart As New DateTime(1970, 1, 1, 0, 0, 0, 0)
            mSecond = (tick - epochStart.Ticks) / 10000000
            epochStart = Nothing
            Return mSecond
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetTickFromSecond(ByVal Insecond As Long) As Long
        Try
            Dim mTick As Long
            Dim epochStart As DateTime
            Dim OSV As Version = System.Environment.OSVersion.Version()
            If OSV.Major >= 6 Then
                Dim DateValue As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)
                With DateValue
                    epochStart = .ToUniversalTime()
                End With
            Else
                epochStart = New DateTime(1970, 1, 1, 0, 0, 0, 0)
            End If
            mTick = Insecond * 10000000
            mTick = mTick + epochStart.Ticks
            epochStart = Nothing
            Return mTick
        Catch ex As Exception
            Return 0
        End Try

    End Function

    Public Function GetDatetimeFromSecond(ByVal Insecond As Long) As DateTime

        Try
            Dim mTick As Long = GetTickFromSecond(Insecond)
            Dim OSV As Version = System.Environment.OSVersion.Version()
            If OSV.Major >= 6 Then
                Dim DateValue As DateTime = New DateTime(mTick, DateTimeKind.Utc)
                With DateValue
                    Return .ToUniversalTime()
                End With
            Else
                Return New DateTime(mTick, DateTimeKind.Utc)
            End If
        Catch ex As Exception
            Return New DateTime(2008, 5, 1, 0, 0, 0)
        End Try
    End Function
    Public Function GetSecondFromDatetime(ByVal Indate As DateTime) As Integer

        Dim asd1 As TimeZone
        Try
            asd1 = TimeZone.CurrentTimeZone()
            GetSecondFromDatetime = CInt(GetSecondFromTick(asd1.ToUniversalTime(Indate).Ticks))
            asd1 = Nothing
        Catch ex As Exception
            asd1 = TimeZone.CurrentTimeZone()
            GetSecondFromDatetime = CInt(asd1.ToUniversalTime(New DateTime(1209600000)).Ticks)
            asd1 = Nothing
        End Try
    End Function
    Public Function FileIsLock(ByVal Path As String) As Boolean
        Dim Re As Boolean = False
        Dim fs As FileStream = Nothing
        Try
            fs = New FileStream(Path, FileMode.OpenOrCreate, FileAccess.Write, FileShare.Write)
            fs.Close()
            fs.Dispose()
            fs = Nothing
        Catch ex As Exception
            Re = True
        Finally
            If fs Is Nothing Then
            Else
                fs.Close()
                fs.Dispose()
                fs = Nothing
            End If
        End Try
        Return Re
    End Function

    Public Function EncryptString(ByVal sInputString As String, ByVal sKey As String, ByVal UseObsazaAes As Boolean) As String
        Dim rv As String = Nothing
        If NotCallByObsazaAP Then Return rv
        If UseObsazaAes Then
            Try
                Dim mAes As New CRijndael
                rv = mAes.StringEncrypt(sInputString, sKey)
                mAes = Nothing
            Catch ex As System.Exception
                LogEvent("PublicFunction", "EncryptString UseObsazaAes Error:" + ex.Message, LogLevel.isError)
            End Try
        Else
            Try
                Dim sinputByte() As Byte, msInputBuf, msEncryptBuf As MemoryStream, RDA As RijndaelManaged, ICT As ICryptoTransform, cs As CryptoStream, bBuffer() As Byte
                sinputByte = System.Text.Encoding.UTF8.GetBytes(sInputString)
                msInputBuf = New MemoryStream(sinputByte)
                msEncryptBuf = New MemoryStream()
                RDA = New RijndaelManaged
                RDA.Key = System.Text.Encoding.ASCII.GetBytes(sKey)
                Dim mIVString As String = sKey
                If sKey.Length = 16 Then
                    RDA.IV = System.Text.Encoding.ASCII.GetBytes(mIVString)
                ElseIf sKey.Length > 16 Then
                    mIVString = sKey.Substring(sKey.Length - 16)
                    RDA.IV = System.Text.Encoding.ASCII.GetBytes(mIVString)
                ElseIf sKey.Length < 16 Then
                    Do Until mIVString.Length >= 16
                        mIVString = mIVString + mIVString
                    Loop
                    mIVString = sKey.Substring(sKey.Length - 16)
                    RDA.IV = System.Text.Encoding.ASCII.GetBytes(mIVString)
                End If
                ICT = RDA.CreateEncryptor
                cs = New CryptoStream(msEncryptBuf, ICT, CryptoStreamMode.Write)
                ReDim bBuffer(msInputBuf.Length - 1)
                msInputBuf.Read(bBuffer, 0, bBuffer.Length)
                cs.Write(bBuffer, 0, bBuffer.Length)
                cs.Close()
                rv = Convert.ToBase64String(msEncryptBuf.ToArray)
                cs = Nothing
                ICT = Nothing
                RDA = Nothing
                msEncryptBuf = Nothing
                msInputBuf = Nothing
                sinputByte = Nothing
            Catch ex As System.Exception
                LogEvent("PublicFunction", "EncryptString AES Error:" + ex.Message, LogLevel.isError)
            End Try
        End If
        Return rv
    End Function
    Public Function DecryptString(ByVal sInputString As String, ByVal sKey As String, ByVal UseObsazaAes As Boolean) As String

        Dim rv As String = Nothing
        If NotCallByObsazaAP Then Return rv
        If UseObsazaAes Then
            Try
                Dim mAes As New CRijndael
                rv = mAes.StringDecrypt(sInputString, sKey)
                mAes = Nothing
            Catch ex As System.Exception
                LogEvent("PublicFunction", "DecryptString UseObsazaAes Error:" + ex.Message, LogLevel.isError)
            End Try
        Else
            Try
                Dim RDA As New RijndaelManaged
                Dim ICT As ICryptoTransform, cs As CryptoStream, mStreamBuf As MemoryStream, sr As StreamReader
                RDA.Key = System.Text.Encoding.ASCII.GetBytes(sKey)
                Dim mIVString As String = sKey
                If sKey.Length = 16 Then
                    RDA.IV = System.Text.Encoding.ASCII.GetBytes(mIVString)
                ElseIf sKey.Length > 16 Then
                    mIVString = sKey.Substring(sKey.Length - 16)
                    RDA.IV = System.Text.Encoding.ASCII.GetBytes(mIVString)
                ElseIf sKey.Length < 16 Then
                    Do Until mIVString.Length >= 16
                        mIVString = mIVString + mIVString
                    Loop
                    mIVString = sKey.Substring(sKey.Length - 16)
                    RDA.IV = System.Text.Encoding.ASCII.GetBytes(mIVString)
                End If
                mStreamBuf = New MemoryStream(Convert.FromBase64String(sInputString))
                ICT = RDA.CreateDecryptor
                cs = New CryptoStream(mStreamBuf, ICT, CryptoStreamMode.Read)
                sr = New StreamReader(cs)
                rv = sr.ReadToEnd
                cs = Nothing
                mStreamBuf = Nothing
                sr = Nothing
                RDA = Nothing
            Catch ex As System.Exception
                LogEvent("PublicFunction", "DecryptString AES Error:" + ex.Message, LogLevel.isError)
            End Try

        End If
        Return rv
    End Function

#End Region

End Class
