' Stand-in for the Windows Script Host COM library (IWshRuntimeLibrary), which is Windows-only.
' Only what PublicFunction.CreateShortCut calls. Shell links cannot be written here: Save throws,
' and CreateShortCut reports False as it does for any failure.
Namespace Global.IWshRuntimeLibrary
    Public Interface IWshShortcut
        Property TargetPath As String
        Property WindowStyle As Integer
        Property Description As String
        Property WorkingDirectory As String
        Property IconLocation As String
        Sub Save()
    End Interface

    Public Class WshShell
        Public Function CreateShortcut(ByVal PathLink As String) As Object
            Return New Shortcut
        End Function

        Private Class Shortcut
            Implements IWshShortcut
            Public Property TargetPath As String Implements IWshShortcut.TargetPath
            Public Property WindowStyle As Integer Implements IWshShortcut.WindowStyle
            Public Property Description As String Implements IWshShortcut.Description
            Public Property WorkingDirectory As String Implements IWshShortcut.WorkingDirectory
            Public Property IconLocation As String Implements IWshShortcut.IconLocation
            Public Sub Save() Implements IWshShortcut.Save
                Throw New PlatformNotSupportedException("Shell links need the Windows Script Host")
            End Sub
        End Class
    End Class
End Namespace
