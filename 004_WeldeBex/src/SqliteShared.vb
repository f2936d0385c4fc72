Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.SqliteShared

    ''' <summary>
    ''' The local database as PublicFunction uses it: one SQLite file per handle. The Execute
    ''' members return -1 (rows), Nothing (scalar) or Nothing (table) when the statement fails,
    ''' unless RaiseError is True, which passes the error on to the caller.
    ''' </summary>
    Public Interface ISqlite
        Sub OpenDB(ByVal DBPath As String, Optional ByVal ReOpen As Boolean = False)
        Sub OpenAndCreateDB(ByVal DBPath As String)
        Sub CloseDB()
        Function ExecuteNonQuery(ByVal SQL As String, Optional ByVal RaiseError As Boolean = False) As Integer
        Function ExecuteScalar(ByVal SQL As String, Optional ByVal RaiseError As Boolean = False) As Object
        Function ExecuteQuery(ByVal SQL As String, Optional ByVal RaiseError As Boolean = False) As DataTable
    End Interface

    ''' <summary>
    ''' ISqlite over Mono.Data.Sqlite and the system libsqlite3. Statements on one handle are
    ''' serialised, since the Shared handles of PublicFunction are used from timers and threads.
    ''' </summary>
    Public Class SqliteS
        Implements ISqlite

        Private Conn As SqliteConnection
        Private ReadOnly Lock As New Object

        ''' <summary>
        ''' Opens an existing file; a missing one throws. An open handle stays as it is unless
        ''' ReOpen is True, which closes it and opens DBPath again.
        ''' </summary>
        Public Sub OpenDB(ByVal DBPath As String, Optional ByVal ReOpen As Boolean = False) Implements ISqlite.OpenDB
            SyncLock Lock
                If Conn IsNot Nothing Then
                    If Not ReOpen Then Return
                    CloseDB()
                End If
                DBPath = LocalPath(DBPath)
                If Not File.Exists(DBPath) Then Throw New FileNotFoundException("Database file not found", DBPath)
                Dim c As New SqliteConnection("Data Source=" & DBPath & ";Version=3;FailIfMissing=True")
                ' The connection takes part in no ambient transaction (one left behind on a pool thread
                ' would make Open throw).
                Using New Transactions.TransactionScope(Transactions.TransactionScopeOption.Suppress)
                    c.Open()
                End Using
                Conn = c
            End SyncLock
        End Sub

        ''' <summary>Creates the file when it is missing, then opens it.</summary>
        Public Sub OpenAndCreateDB(ByVal DBPath As String) Implements ISqlite.OpenAndCreateDB
            SyncLock Lock
                DBPath = LocalPath(DBPath)
                If Not File.Exists(DBPath) Then File.WriteAllBytes(DBPath, New Byte() {})
                OpenDB(DBPath, True)
            End SyncLock
        End Sub

        ''' <summary>The callers join paths with "\"; SQLite opens the file itself, outside any path mapping.</summary>
        Private Shared Function LocalPath(ByVal DBPath As String) As String
            If Path.DirectorySeparatorChar = "/"c Then Return DBPath.Replace("\", "/")
            Return DBPath
        End Function

        Public Sub CloseDB() Implements ISqlite.CloseDB
            SyncLock Lock
                If Conn IsNot Nothing Then
                    Conn.Close()
                    Conn.Dispose()
                    Conn = Nothing
                End If
            End SyncLock
        End Sub

        Public Function ExecuteNonQuery(ByVal SQL As String, Optional ByVal RaiseError As Boolean = False) As Integer Implements ISqlite.ExecuteNonQuery
            SyncLock Lock
                Try
                    Using cmd As New SqliteCommand(SQL, Conn)
                        Return cmd.ExecuteNonQuery()
                    End Using
                Catch ex As Exception
                    If RaiseError Then Throw
                    Return -1
                End Try
            End SyncLock
        End Function

        Public Function ExecuteScalar(ByVal SQL As String, Optional ByVal RaiseError As Boolean = False) As Object Implements ISqlite.ExecuteScalar
            SyncLock Lock
                Try
                    Using cmd As New SqliteCommand(SQL, Conn)
                        Dim r As Object = cmd.ExecuteScalar()
                        If r Is DBNull.Value Then Return Nothing
                        Return r
                    End Using
                Catch ex As Exception
                    If RaiseError Then Throw
                    Return Nothing
                End Try
            End SyncLock
        End Function

        Public Function ExecuteQuery(ByVal SQL As String, Optional ByVal RaiseError As Boolean = False) As DataTable Implements ISqlite.ExecuteQuery
            SyncLock Lock
                Try
                    Using cmd As New SqliteCommand(SQL, Conn)
                        Using da As New SqliteDataAdapter(cmd)
                            Dim dt As New DataTable
                            da.Fill(dt)
                            Return dt
                        End Using
                    End Using
                Catch ex As Exception
                    If RaiseError Then Throw
                    Return Nothing
                End Try
            End SyncLock
        End Function

    End Class

End Namespace
