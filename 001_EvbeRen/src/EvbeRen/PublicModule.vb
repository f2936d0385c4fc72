Namespace EvbeRen
Public Module PublicModule
    Public PF As PublicFunction
    Public SAPI As ServerAPI
    Public exitFlag As Boolean = True
End Module
End Namespace
