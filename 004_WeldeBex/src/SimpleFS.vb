' Deletes subdirectories below a start path, either all of them or only those whose name equals a
' mask. The read-only and system attributes on their files are cleared before each file is
' deleted. A shared log4net logger is configured on first use from a config file under the user's
' application data folder. Matching directories are emptied file by file, recursed into without a
' mask, then removed. Non-matching ones are searched recursively with the same mask.
Imports System.IO
Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports log4net
Public Class SimpleFS

#Region " Code for Recursive File Enumeration "
    ''' <summary>
    ''' This path ends with a separator so that file and folder names can be appended directly.
    ''' </summary>
    Shared logPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + IO.Path.DirectorySeparatorChar + "ASUS WebStorage" + IO.Path.DirectorySeparatorChar

    Public Shared log As ILog

    Private Shared Sub RemoveReadOnlyOnFile(path As String)
        Dim attributes As FileAttributes = File.GetAttributes(path)
        If (attributes And FileAttributes.[ReadOnly]) = FileAttributes.[ReadOnly] Then
            attributes = attributes And Not FileAttributes.[ReadOnly]
            File.SetAttributes(path, attributes)
        End If
        ' This tests the already-updated value, so a file that was both read-only and system ends
        ' with neither flag set.
        If (attributes And FileAttributes.System) = FileAttributes.System Then
            File.SetAttributes(path, attributes And Not FileAttributes.System)
        End If
    End Sub
    Public Shared Sub DeleteAllMaskedSubFolders(StartPath As String, Optional mask As String = "")
        Try
            If log Is Nothing Then
                GlobalContext.Properties("LogPath") = logPath + "Logs"
                log4net.Config.XmlConfigurator.Configure(New FileInfo(logPath + "log4net.config"))
                log = log4net.LogManager.GetLogger("SimpleFS")
            End If
            log.Debug("StartPath=" + StartPath)
            Dim di As New DirectoryInfo(StartPath)
            Dim diar As DirectoryInfo() = di.GetDirectories()
            For Each dr As DirectoryInfo In diar
                ' An empty mask matches every directory. For example, mask "bin" removes every
                ' folder named bin at any depth and keeps the others.
                If mask.Length = 0 Or dr.Name = mask Then
                    Dim fiar As FileInfo() = dr.GetFiles()
                    For Each fi As FileInfo In fiar
                        RemoveReadOnlyOnFile(fi.FullName)
                        log.Debug("FullName = " + fi.FullName)
                        fi.Delete()
                    Next
                    ' Omitting the mask clears files in every nested directory before the
                    ' recursive delete.
                    DeleteAllMaskedSubFolders(dr.FullName)
                    Directory.Delete(dr.FullName + "\", True)
                Else
                    DeleteAllMaskedSubFolders(dr.FullName, mask)
                End If
            Next
        Catch ex As Exception
            ' An exception ends enumeration at this level and is only logged, so the caller
            ' receives no failure signal.
            log.[Error](ex.Message)
        End Try
    End Sub
#End Region ' Code for Recursive File Enumeration

End Class
