''' <summary>
''' The program's name and the registry key of its wizard flags, as the client and the mobile-app
''' guide use them: window and message titles, and the key and function names that
''' PublicFunction.Check/SetFunctionWizardHadRun take.
''' </summary>
Public Module ProductNames
    Public Const AP_Name As String = "MySyncFolder"
    Public Const RegKey_Name As String = "Wizard"
End Module
