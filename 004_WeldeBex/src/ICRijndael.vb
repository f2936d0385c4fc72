''' <summary>
''' Encryption contract for strings and byte arrays; key and block sizes are counted in 32-bit
''' words.
''' </summary>
Public Interface ICRijndael

    ''' <summary>
    ''' 加密金鑰之長度
    ''' </summary>
    Enum nKey
        ''' <summary>
        ''' K128 = 4 words × 32 bits = 128 bits; K192 and K256 follow the same rule.
        ''' </summary>
        K128 = 4
        K192 = 6
        K256 = 8
    End Enum

    ''' <summary>
    ''' WEAry bytearray 格式加密時, block的長度
    ''' </summary>
    Enum nBlock
        ''' <summary>
        ''' Counted like nKey: B128 = 4 words of 32 bits.
        ''' </summary>
        B128 = 4
        B192 = 6
        B256 = 8
    End Enum

    ''' <summary>
    ''' 字串加密, 輸入(string), 輸出(string)
    ''' </summary>
    Function StringEncrypt(ByVal WEStr As String, Optional ByVal UserKey As String = "") As String

    ''' <summary>
    ''' 字串解密, 輸入(string), 輸出(string)
    ''' </summary>
    Function StringDecrypt(ByVal WEStr As String, Optional ByVal UserKey As String = "") As String

    ''' <summary>
    ''' BYTEARRAY加密, 輸入(BYTEARRAY), 輸出(BYTEARRAY)
    ''' </summary>
    Function ByteArrayEncrypt(ByVal WEAry As Byte(), Optional ByVal UserKey As String = "") As Byte()

    ''' <summary>
    ''' BYTEARRAY解密, 輸入(BYTEARRAY), 輸出(BYTEARRAY)
    ''' </summary>
    Function ByteArrayDecrypt(ByVal WEAry As Byte(), Optional ByVal UserKey As String = "") As Byte()

End Interface
