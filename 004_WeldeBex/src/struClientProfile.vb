''' <summary>
''' The client profile of the loaded NAT library, read and written through reflection on its
''' "clientProfile" field, in the way BriveriaNatReflection reaches the library's other fields.
''' </summary>
Public Class struClientProfile
    Private PF As PublicFunction
    Private profile As Object

    Public Sub New(ByVal reflectionNAT As System.Reflection.Assembly, ByVal typeReflectionNAT As Type, ByVal instanceReflectionNAT As Object, ByVal inPF As PublicFunction)
        PF = inPF
        ' Throws when the library is not loaded; BriveriaNatReflection.clientProfile catches it.
        profile = typeReflectionNAT.GetField("clientProfile").GetValue(instanceReflectionNAT)
    End Sub

    Private Function GetValue(ByVal name As String) As String
        Return CStr(profile.GetType().GetField(name).GetValue(profile))
    End Function

    Private Sub SetValue(ByVal name As String, ByVal value As String)
        profile.GetType().GetField(name).SetValue(profile, value)
    End Sub

    Public ReadOnly Property accesscode As String
        Get
            Return GetValue("accesscode")
        End Get
    End Property

    Public ReadOnly Property deviceid As String
        Get
            Return GetValue("deviceid")
        End Get
    End Property

    Public ReadOnly Property devicename As String
        Get
            Return GetValue("devicename")
        End Get
    End Property

    Public WriteOnly Property asusid As String
        Set(value As String)
            SetValue("asusid", value)
        End Set
    End Property

    Public WriteOnly Property password As String
        Set(value As String)
            SetValue("password", value)
        End Set
    End Property

End Class
