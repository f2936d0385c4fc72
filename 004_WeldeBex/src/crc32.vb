Imports System.Security.Cryptography

''' <summary>
''' CRC-32 (IEEE 802.3, reflected polynomial &amp;HEDB88320) as a HashAlgorithm: ComputeHash gives the
''' four bytes of the checksum, lowest byte first. Data_MD5 gives the MD5 of a byte array as
''' lower-case hex.
''' </summary>
Public Class crc32
    Inherits HashAlgorithm

    Private Shared ReadOnly Table As UInteger() = MakeTable()
    Private crc As UInteger = &HFFFFFFFFUI

    Public Sub New()
        HashSizeValue = 32
    End Sub

    Private Shared Function MakeTable() As UInteger()
        Dim t(255) As UInteger
        For n As UInteger = 0 To 255
            Dim c As UInteger = n
            For k As Integer = 0 To 7
                If (c And 1UI) <> 0 Then c = &HEDB88320UI Xor (c >> 1) Else c = c >> 1
            Next
            t(n) = c
        Next
        Return t
    End Function

    Public Overrides Sub Initialize()
        crc = &HFFFFFFFFUI
    End Sub

    Protected Overrides Sub HashCore(ByVal array() As Byte, ByVal ibStart As Integer, ByVal cbSize As Integer)
        For i As Integer = ibStart To ibStart + cbSize - 1
            crc = Table(CInt((crc Xor array(i)) And &HFFUI)) Xor (crc >> 8)
        Next
    End Sub

    Protected Overrides Function HashFinal() As Byte()
        Dim r As Byte() = BitConverter.GetBytes(Not crc)
        crc = &HFFFFFFFFUI
        Return r
    End Function

    Public Function Data_MD5(ByVal DataB() As Byte) As String
        Using m As MD5 = MD5.Create()
            Return BitConverter.ToString(m.ComputeHash(DataB)).Replace("-", "").ToLower()
        End Using
    End Function

End Class
