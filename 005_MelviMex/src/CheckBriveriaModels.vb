' Asks the native helper library for a board model code and maps it to BriveriaModel. The result
' is rendered as hex and cut to its last eight digits; all-ones means UnKnown, 1 to 3 select a
' known model, and anything else or any exception yields Error.
Imports System.Runtime.InteropServices
Imports System.Management


Public Class CheckBriveriaModels
    <DllImportAttribute("AsProductHelper.dll")> _
    Public Shared Function GPL_CheckBRIVERIAModels() As Long
    End Function

    Enum BriveriaModel
        BRIVERIA_MODEL_UnKnown = 0
        BRIVERIA_MODEL_Motherboard = 1
        BRIVERIA_MODEL_Desktop = 2
        BRIVERIA_MODEL_AIO_EBOX = 3
        BRIVERIA_MODEL_Error = 4
    End Enum
    Public Sub New()
    End Sub

    Public Function CheckBriveriaModel() As BriveriaModel
        ' Starts as Error, so a non-numeric hex string such as "A" falls through unchanged.
        Dim briveriaTempModel As BriveriaModel = BriveriaModel.BRIVERIA_MODEL_Error
        Try

            Dim ModelBoard As String = Hex(GPL_CheckBRIVERIAModels())
            Try
                If ModelBoard.Length > 8 Then
                    ' Keeps the low 32 bits, so a sign-extended -1 (sixteen F digits) becomes
                    ' "ffffffff".
                    ModelBoard = ModelBoard.Substring(ModelBoard.Length - 8, 8)
                End If
            Catch ex2 As Exception
            End Try
            If ModelBoard.ToLower = "ffffffff" Then
                briveriaTempModel = BriveriaModel.BRIVERIA_MODEL_UnKnown
                Return briveriaTempModel
            End If

            ''Motherboard =1
            ''desk = 2
            ''ebox = 3 

            If IsNumeric(ModelBoard.ToLower) Then
                ' The hex text is parsed as decimal: Hex(16) gives "10", which reads as 10 and
                ' lands in Error.
                If CLng(ModelBoard.ToLower) = 1 Then
                    briveriaTempModel = BriveriaModel.BRIVERIA_MODEL_Motherboard
                ElseIf CLng(ModelBoard.ToLower) = 2 Then
                    briveriaTempModel = BriveriaModel.BRIVERIA_MODEL_Desktop
                ElseIf CLng(ModelBoard.ToLower) = 3 Then
                    briveriaTempModel = BriveriaModel.BRIVERIA_MODEL_AIO_EBOX
                Else
                    briveriaTempModel = BriveriaModel.BRIVERIA_MODEL_Error
                End If

            End If
            Exit Try
        Catch ex As Exception
            briveriaTempModel = BriveriaModel.BRIVERIA_MODEL_Error
        End Try
        Return briveriaTempModel
    End Function




End Class
