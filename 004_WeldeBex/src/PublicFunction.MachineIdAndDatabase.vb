' Reads hardware identity strings through WMI, probes whether a file is locked, and wraps the
' local database calls. Each WMI reader logs its failures through LogEvent and returns whatever it
' had collected, "" at worst. Writes go to ClientDB and, for three rule and property tables, are
' repeated on ClientDB_B; reads come only from ClientDB.
Imports System.IO
Imports System.Security.Cryptography

Partial Public Class PublicFunction


#Region " sub class \public common for all DLL "

    ''' <summary>
    ''' The processor query runs only when the disk query throws. A disk query that succeeds but
    ''' finds no non-empty ID returns "".
    ''' </summary>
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

        ' Normalises to exactly 16 characters. A longer ID keeps its last 16. A shorter one is
        ' doubled until it is long enough, then cut: "ABCDE" becomes "ABCDEABCDEABCDEABCDE", then
        ' "ABCDEABCDEABCDEA". An empty ID stays "".
        If S.Length > 16 Then
            S = S.Substring(S.Length - 16, 16)
        Else
            If S.Length < 16 AndAlso S <> "" Then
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
                ' A null SerialNumber makes Length throw, which ends the search with the catch
                ' path and an empty or partial result.
                If sKey.Length > 0 Then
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
            ' Output looks like "id:..;name:..;sku:..;uuid:..;vendor:..;version:..". Each property
            ' has its own Try, so one failing property only drops its own part. Several products
            ' are appended to the same string.
            Search = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystemProduct")
            For Each MO In Search.Get()
                Try
                    sID = MO.Item("IdentifyingNumber")
                    ' The IIf keeps the string from starting with ";" while still separating later
                    ' parts.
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
    ''' <summary>
    ''' Opens the file for reading with FileShare.None. Any failure counts as locked, including
    ''' denied access. A missing file reports False, and a successful probe closes the stream at
    ''' once.
    ''' </summary>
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

    ''' <summary>
    ''' The return value is ClientDB's alone. After lower-casing, SQL that mentions propertytable,
    ''' ruletable or excluderuletable after a space is repeated on ClientDB_B; e.g. "UPDATE
    ''' RuleTable SET ..." is mirrored. " excluderuletable" never matches " ruletable", so branch
    ''' order does not matter.
    ''' </summary>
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
        ' Reads go only to ClientDB, so any data written only to ClientDB_B is never read here.
        r = ClientDB.ExecuteScalar(SQL, False)
        Return r
    End Function

    Public Function ExecuteQuery(ByVal SQL As String) As DataTable
        Dim TBL As DataTable
        TBL = ClientDB.ExecuteQuery(SQL, False)
        Return TBL
    End Function





#End Region

End Class
