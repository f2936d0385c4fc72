' Recreates a database file from scratch: any file already at the path is deleted, a new SQLite
' database is opened there, and seven table-rebuild methods run in turn against it. Their results
' are combined into one success flag, which is returned after the database is closed.
Imports System.IO
Imports System.Management
Imports SqliteShared

Partial Public Class PublicFunction
    Public Structure ReturnId
        Dim ID As Integer
        Dim PID As Integer
    End Structure

    Public Delegate Sub LogEventREventHandler(ByVal LogFrom As String, ByVal LogMsg As String, ByVal LogLevel As LogLevel)
#Region "ReBuild_NewDBFIle"

    Public Function ReBuild_NewDBFIle(NewDBPath As String) As Boolean
        Dim mySqlite As ISqlite = Nothing
        Dim MainSqlite As SqliteS = Nothing
        Dim result As Boolean = False

        Try
            ' Both locals start as Nothing, so this block runs on each call.
            If MainSqlite Is Nothing Or mySqlite Is Nothing Then
                MainSqlite = New SqliteS
                mySqlite = MainSqlite
                If File.Exists(NewDBPath) Then
                    File.Delete(NewDBPath)
                End If
                mySqlite.OpenAndCreateDB(NewDBPath)
            End If
        Catch ex As Exception
        End Try

        ' Each later result is And-ed with this one, and VB's And does not short-circuit, so every
        ' rebuild still runs after a failure. The method returns True only if all seven return
        ' True.
        result = ReBuildExcludeRuleTable(mySqlite, True)
        result = ReBuildMonitorFileChecksumTable(mySqlite, True) And result
        result = ReBuildMonitorListTable(mySqlite, True) And result
        result = ReBuildPropertyTable(mySqlite, True) And result
        result = ReBuildRuleTable(mySqlite, True) And result
        result = ReBuildTempFileEventTable(mySqlite, True) And result
        result = ReBuildWorkinglistTable(mySqlite, True) And result
        Try
            ' Both variables refer to the same object, so it is closed twice. Any exception here
            ' is ignored, and Finally drops both references.
            mySqlite.CloseDB()
            MainSqlite.CloseDB()
        Catch ex As Exception
        Finally
            mySqlite = Nothing
            MainSqlite = Nothing
        End Try
        Return result
    End Function

#End Region

End Class
