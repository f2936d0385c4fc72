''' <summary>
''' Detects a 64-bit Windows in two ways: Is64bitOS reads the "ProgramFilesDir (x86)" registry value
''' under the local machine's CurrentVersion key, while _Is64bitOS and ProgramFilesX86 read the
''' ProgramFiles(x86) environment variable. Each getter re-reads its source on every call, and
''' nothing is cached.
''' </summary>
Public Class Env

#Region "OperatingSystem"

    Public Shared ReadOnly Property Is64bitOS() As Boolean
        Get
            ' A missing key makes OpenSubKey return Nothing and the following GetValue throw; the
            ' catch turns that, or any registry access error, into False.
            Try
                Dim ProgramFilesDir64 As String = ""

                Using key As Microsoft.Win32.RegistryKey = _
                    Microsoft.Win32.Registry.LocalMachine _
                        .OpenSubKey _
                        ("SOFTWARE\Microsoft\Windows\CurrentVersion", False)
                    ' With the "" default, an absent value gives an empty string, which the check
                    ' below reads as not 64-bit.
                    ProgramFilesDir64 = key.GetValue("ProgramFilesDir (x86)", "")
                End Using

                If ProgramFilesDir64 = "" Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    '*ProgramFilesX86 は使わないこと
    'Win7-32bitでは_Is64bitOS = False
    'Win764bitでは_Is64bitOS = Trueとなるが
    'Win7-32bitでもAMDCPUだとProgramFilesX86は存在する。
    'Win764bitの32bitアプリでAMD64上でデータを記録すると、SOFTWAREの位置がProgramFiles(x86)になる問題　2011/05/11
    Public Shared ReadOnly Property _Is64bitOS() As Boolean
        Get
            ' This is True whenever the variable exists, even if its value is empty.
            Return Not (System.Environment.GetEnvironmentVariable("ProgramFiles(x86)") Is Nothing)
        End Get
    End Property

    '*使わないこと
    Public Shared ReadOnly Property ProgramFilesX86() As String
        Get
            Dim ret As String = ""
            ret = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)")
            ' When the x86 variable is absent, the plain ProgramFiles path is returned instead.
            If ret Is Nothing Then ret = System.Environment.GetEnvironmentVariable("ProgramFiles")
            Return ret
        End Get
    End Property

#End Region

End Class
