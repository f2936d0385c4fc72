Imports System.Runtime.InteropServices

''' <summary>
''' The shell32 calls of PublicFunction: open a file or link, tell Explorer that a folder or the
''' file associations changed, and the computer name.
''' </summary>
Public Class ShellApi
    Private Const SHCNE_UPDATEDIR As Integer = &H1000
    Private Const SHCNF_PATHW As Integer = 5

    Public Declare Unicode Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteW" (ByVal hwnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As IntPtr
    Public Declare Sub SHChangeNotify Lib "shell32.dll" (ByVal wEventId As Integer, ByVal uFlags As Integer, ByVal dwItem1 As IntPtr, ByVal dwItem2 As IntPtr)

    ''' <summary>Tells Explorer that the folder changed, so it redraws it and its overlay icons.</summary>
    Public Sub ReflashFolder(ByVal FolderPath As String)
        Dim p As IntPtr = Marshal.StringToHGlobalUni(FolderPath)
        Try
            SHChangeNotify(SHCNE_UPDATEDIR, SHCNF_PATHW, p, IntPtr.Zero)
        Finally
            Marshal.FreeHGlobal(p)
        End Try
    End Sub

    Public Function GetComputerNameFromAPI() As String
        Return Environment.MachineName
    End Function
End Class
