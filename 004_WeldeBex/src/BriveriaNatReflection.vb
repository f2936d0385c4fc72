''' <summary>
''' Wraps a connection component that lives in a separate DLL, which is loaded at run time by
''' reflection, so the rest of the program never references its types directly. The constructor
''' stores the credentials and settings, then loads the assembly and creates one instance from them.
''' Every later member reaches that instance only through its reflected type, by reading public
''' fields or by invoking parameterless methods by name. A Nothing assembly reference signals that
''' loading failed. The members then log it and return a default instead of throwing, and reset is
''' the only member besides the constructor that retries the load.
''' </summary>
Public Class BriveriaNatReflection

    Dim reflectionNAT As System.Reflection.Assembly
    Dim typeReflectionNAT As Type
    Dim instanceReflectionNAT As Object
    Public inNowUserID As String = ""
    Public inNowUserPassword As String = ""
    Dim inNoCommandWindows As Boolean = True
    Dim inisWOW As Boolean = True
    Dim inSID As String = ""
    Dim inProductKey As String = ""
    Dim inClientVersion As String = ""
    Dim PF As PublicFunction

    Dim inClientProfile As struClientProfile


    ''' <summary>
    ''' Starts at a fixed past value so the first 30-second throttle check in reConnect always
    ''' allows a real reconnect.
    ''' </summary>
    Dim LastReConnectTime As DateTime = New DateTime(2000, 1, 1)

    Public Sub New(NowUserID As String, NowUserPassword As String, NoCommandWindows As Boolean, isWOW As Boolean, SID As String, ProductKey As String, ByRef inPF As PublicFunction)
        PF = inPF
        inNowUserID = NowUserID
        inNowUserPassword = NowUserPassword
        inNoCommandWindows = NoCommandWindows
        inisWOW = isWOW
        inSID = SID
        inProductKey = ProductKey
        Try
            ' If reading the version throws, inClientVersion stays an empty string and the
            ' instance is still created with it.
            inClientVersion = PF.ClientVersion
        Catch ex As Exception

        End Try
        initNatDll()

    End Sub

    Private Sub initNatDll()

        If reflectionNAT Is Nothing Then
            Try
                PF.debugLog(PublicFunction.debugType.Log_Error, "BriveriaNatReflection initNatDll Reflectistart!")
                ' reflectionNAT is assigned before the type and instance. If a later step throws,
                ' it is cleared again, so a later call loads and creates the instance anew.
                reflectionNAT = Reflection.Assembly.LoadFrom(Application.StartupPath & "\ASUSWSHomeCloudAPI.dll")
                typeReflectionNAT = reflectionNAT.GetType("ASUSWSHomeCloudAPI.HomeCloudAPI")
                ' Seven elements, indices 0 to 6. CreateInstance picks the constructor by these
                ' argument types in this order, so they must match the loaded type's constructor.
                ' A mismatch throws and is caught below.
                Dim arr(6) As Object
                arr(0) = inNowUserID
                arr(1) = inNowUserPassword
                arr(2) = inNoCommandWindows
                arr(3) = inisWOW
                arr(4) = inSID
                arr(5) = inProductKey
                arr(6) = inClientVersion

                instanceReflectionNAT = Activator.CreateInstance(typeReflectionNAT, arr)
            Catch ex As Exception
                PF.debugLog(PublicFunction.debugType.Log_Error, "BriveriaNatReflection initNatDll err:" & ex.Message)
                reflectionNAT = Nothing
            End Try
        Else
            PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaNatReflection initNatDll Nat is existed")
        End If

    End Sub

    Public ReadOnly Property asusnatPort As String
        Get


            Dim ConStatus As String = ""
            If reflectionNAT Is Nothing Then
                PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaNatReflection asusnatPort Nat is nothing")
                Return ConStatus

            End If
            Try
                Dim type2 As Type = typeReflectionNAT
                Dim fieldInfo = type2.GetField("asusnatPort")
                ' GetValue returns Object, which is converted to String here. If the field is
                ' absent, GetField returns Nothing, the call throws and is caught, and the empty
                ' string is returned.
                ConStatus = fieldInfo.GetValue(instanceReflectionNAT)
            Catch ex As Exception
                PF.debugLog(PublicFunction.debugType.Log_Error, "BriveriaNatReflection asusnatPort err:" & ex.Message)
            End Try
            Return ConStatus

        End Get
    End Property
    Public ReadOnly Property clientProfile As struClientProfile
        Get

            ' Built once and cached. If construction throws, the field stays Nothing, Nothing is
            ' returned, and the next access tries again.
            If inClientProfile Is Nothing Then
                Try

                    inClientProfile = New struClientProfile(reflectionNAT, typeReflectionNAT, instanceReflectionNAT, PF)
                Catch ex As Exception
                    PF.debugLog(PublicFunction.debugType.Log_Error, "BriveriaNatReflection inClientProfile err:" & ex.Message)
                End Try
            Else


            End If
            Return inClientProfile


        End Get
    End Property


    Public ReadOnly Property ConnectState As Integer
        Get
            ' -1 is the value for "no component available", and reConnect treats it as a reason to
            ' reconnect.
            Dim ConStatus As Integer = -1
            If reflectionNAT Is Nothing Then
                PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaNatReflection ConnectState Nat is nothing")
                Return ConStatus

            End If
            Try
                Dim type2 As Type = typeReflectionNAT
                Dim fieldInfo = type2.GetField("ConnectState")
                ConStatus = fieldInfo.GetValue(instanceReflectionNAT)
            Catch ex As Exception
                PF.debugLog(PublicFunction.debugType.Log_Error, "BriveriaNatReflection ConnectState err:" & ex.Message)
            End Try
            Return ConStatus

        End Get
    End Property

    Public Function reConnect() As Integer
        Dim ConStatus As Integer = -1
        If reflectionNAT Is Nothing Then
            PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaNatReflection reConnect Nat is nothing")
            Return ConStatus
        End If
        ' Each comparison below reads ConnectState again, so every branch test is a fresh
        ' reflected field read.
        Dim ConReConnect As Boolean = False
        ' States -1, 2 and any unlisted value trigger a reconnect, while 1, 3, 4 and 5 are
        ' returned unchanged. State 0 reconnects only after 30 seconds: 10 seconds after the last
        ' reconnect it returns 0, and after 45 seconds it calls reConnect.
        If ConnectState = -1 Then
            ConReConnect = True
        ElseIf ConnectState = 0 Then
            If DateDiff(DateInterval.Second, LastReConnectTime, Now) < 30 Then
                ConStatus = 0
            Else
                ConReConnect = True
            End If
        ElseIf ConnectState = 1 Then
            ConStatus = 1
        ElseIf ConnectState = 2 Then
            ConReConnect = True
        ElseIf ConnectState = 3 Then
            ConStatus = 3
        ElseIf ConnectState = 4 Then
            ConStatus = 4
        ElseIf ConnectState = 5 Then
            ConStatus = 5
        Else
            ConReConnect = True

        End If

        If ConReConnect Then
            Try
                ' The loaded type must expose a public parameterless reConnect whose result
                ' converts to Integer, because Invoke is passed no arguments.
                Dim method2 As System.Reflection.MethodInfo = typeReflectionNAT.GetMethod("reConnect")
                ConStatus = method2.Invoke(instanceReflectionNAT, Nothing)
                ' The timestamp is set only after a successful invoke. On failure ConStatus stays
                ' -1 and the throttle is not reset, so the next call can retry at once.
                LastReConnectTime = Now
            Catch ex As Exception
                PF.debugLog(PublicFunction.debugType.Log_Error, "BriveriaNatReflection reConnect err:" & ex.Message)
            End Try
        End If


        Return ConStatus
    End Function


    Public Sub SendLoginfinish()
        If reflectionNAT Is Nothing Then
            PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaNatReflection SendLoginfinish Nat is nothing")
            Exit Sub
        End If
        Try
            Dim method2 As System.Reflection.MethodInfo = typeReflectionNAT.GetMethod("SendLoginfinish")
            method2.Invoke(instanceReflectionNAT, Nothing)
        Catch ex As Exception
            PF.debugLog(PublicFunction.debugType.Log_Error, "BriveriaNatReflection SendLoginfinish err:" & ex.Message)
        End Try
    End Sub


    Public Sub reset()
        ' initNatDll loads the assembly only if an earlier load failed. Otherwise it just logs,
        ' and the existing instance receives the reset call.
        initNatDll()
        If reflectionNAT Is Nothing Then
            PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaNatReflection reset Nat is nothing")
            Exit Sub
        End If
        Try
            Dim method2 As System.Reflection.MethodInfo = typeReflectionNAT.GetMethod("reset")
            method2.Invoke(instanceReflectionNAT, Nothing)
        Catch ex As Exception
            PF.debugLog(PublicFunction.debugType.Log_Error, "BriveriaNatReflection reset err:" & ex.Message)
        End Try
    End Sub

End Class
