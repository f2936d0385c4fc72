''' <summary>The PublicFunction members the client and the mobile-app guide read about sign-in state.</summary>
Partial Public Class PublicFunction

    ''' <summary>Milliseconds between the guide's checks for a stored account.</summary>
    Public ReadOnly Property LoginCheckTimerInterval As Integer = 1000

    Public ReadOnly Property userPassword_Is_Null() As Boolean
        Get
            Return userPassword = ""
        End Get
    End Property

    ''' <summary>Whether the stored user is an automatic account of this PC ("@@" id).</summary>
    Public ReadOnly Property UserIdIsAutoAccount() As Boolean
        Get
            Return GetUID.StartsWith("@@")
        End Get
    End Property

    ''' <summary>Whether the user has agreed to the terms of the service (setting IsAgreeService).</summary>
    Public Property IsAgreeService() As Boolean
        Get
            Return GetSettingValue("IsAgreeService", "") = "1"
        End Get
        Set(ByVal value As Boolean)
            SetSettingValue("IsAgreeService", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>
    ''' Whether the server answers: CheckUrl when given, else the service portal (the check
    ''' AsusNatThread.CheckNet makes).
    ''' </summary>
    Public Function IsConnectionToWWW(Optional ByVal CheckUrl As String = "") As Boolean
        Dim check As New AsusNatThread
        check.PF = Me
        LastConnectionToWWW = check.CheckNet(If(CheckUrl, ""))
        Return LastConnectionToWWW.Value
    End Function

End Class
