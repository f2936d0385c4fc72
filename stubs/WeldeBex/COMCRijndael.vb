' Stand-in for the native AES components COMCRijndael and COM64CRijndael (Windows COM, not to be
' had here). Own code written from the callers of ICRijndael: AES (Rijndael, 128-bit block) over
' System.Security.Cryptography, 256-bit key = SHA-256 of UserKey (an empty key is a key too),
' a random IV stored in front of the cipher text; strings are UTF-8 and travel as Base64.
Imports System.Security.Cryptography
Imports System.Text

Public Class COMCRijndael
    Implements ICRijndael

    Private Shared Function MakeAes(ByVal UserKey As String) As Aes
        Dim a As Aes = Aes.Create()
        Using sha As SHA256 = SHA256.Create()
            a.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(If(UserKey, "")))
        End Using
        Return a
    End Function

    Public Function ByteArrayEncrypt(ByVal WEAry() As Byte, Optional ByVal UserKey As String = "") As Byte() Implements ICRijndael.ByteArrayEncrypt
        Using a As Aes = MakeAes(UserKey)
            a.GenerateIV()
            Dim body() As Byte = a.CreateEncryptor().TransformFinalBlock(WEAry, 0, WEAry.Length)
            Dim ret(a.IV.Length + body.Length - 1) As Byte
            Buffer.BlockCopy(a.IV, 0, ret, 0, a.IV.Length)
            Buffer.BlockCopy(body, 0, ret, a.IV.Length, body.Length)
            Return ret
        End Using
    End Function

    Public Function ByteArrayDecrypt(ByVal WEAry() As Byte, Optional ByVal UserKey As String = "") As Byte() Implements ICRijndael.ByteArrayDecrypt
        Using a As Aes = MakeAes(UserKey)
            Dim iv(15) As Byte
            Buffer.BlockCopy(WEAry, 0, iv, 0, 16)
            a.IV = iv
            Return a.CreateDecryptor().TransformFinalBlock(WEAry, 16, WEAry.Length - 16)
        End Using
    End Function

    Public Function StringEncrypt(ByVal WEStr As String, Optional ByVal UserKey As String = "") As String Implements ICRijndael.StringEncrypt
        Return Convert.ToBase64String(ByteArrayEncrypt(Encoding.UTF8.GetBytes(If(WEStr, "")), UserKey))
    End Function

    Public Function StringDecrypt(ByVal WEStr As String, Optional ByVal UserKey As String = "") As String Implements ICRijndael.StringDecrypt
        Return Encoding.UTF8.GetString(ByteArrayDecrypt(Convert.FromBase64String(WEStr), UserKey))
    End Function

End Class

''' <summary>The 64-bit build of the same component.</summary>
Public Class COM64CRijndael
    Inherits COMCRijndael
End Class
