''' <summary>
''' Picks a Rijndael implementation once, in the constructor, based on Env.Is64bitOS: COM64CRijndael
''' on a 64-bit OS and COMCRijndael otherwise. Each of the four byte-array and string methods passes
''' its arguments unchanged to that instance and returns its result, so the choice holds for the
''' object's lifetime.
''' </summary>
Public Class CRijndael
    Implements ICRijndael

    Private aes As ICRijndael

    Public Sub New()
        ' The registry check behind this property runs on every construction, so each new object
        ' re-reads it.
        If Env.Is64bitOS Then
            aes = New COM64CRijndael
        Else
            aes = New COMCRijndael
        End If
    End Sub

    Public Function ByteArrayDecrypt(ByVal WEAry() As Byte, Optional ByVal UserKey As String = "") As Byte() Implements ICRijndael.ByteArrayDecrypt
        Return aes.ByteArrayDecrypt(WEAry, UserKey)
    End Function

    Public Function ByteArrayEncrypt(ByVal WEAry() As Byte, Optional ByVal UserKey As String = "") As Byte() Implements ICRijndael.ByteArrayEncrypt
        Return aes.ByteArrayEncrypt(WEAry, UserKey)
    End Function

    Public Function StringDecrypt(ByVal WEStr As String, Optional ByVal UserKey As String = "") As String Implements ICRijndael.StringDecrypt
        Return aes.StringDecrypt(WEStr, UserKey)
    End Function

    Public Function StringEncrypt(ByVal WEStr As String, Optional ByVal UserKey As String = "") As String Implements ICRijndael.StringEncrypt
        Return aes.StringEncrypt(WEStr, UserKey)
    End Function

End Class
