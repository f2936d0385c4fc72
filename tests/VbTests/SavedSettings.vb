Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports Microsoft.Win32
Imports WeldeBex

''' <summary>
''' The client's settings key in HKCU as a test class found it. Restore puts its values back and
''' drops the subkeys added since, so a test may sign in, store and clear as the programs do.
''' </summary>
Friend Class SavedSettings
    Public Const Key As String = "SOFTWARE\OBSAZA\OmniStore\YoStore"
    Private ReadOnly Values As New Dictionary(Of String, Object)
    Private ReadOnly SubKeys As New List(Of String)

    ''' <summary>Keeps the key's values and subkey names, then deletes the values named.</summary>
    Public Sub New(ParamArray cleared As String())
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Key)
            For Each n As String In k.GetValueNames()
                Values(n) = k.GetValue(n)
            Next
            SubKeys.AddRange(k.GetSubKeyNames())
            For Each n As String In cleared
                k.DeleteValue(n, False)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Puts the values back (each subkey added since goes to drop, or is deleted when none is
    ''' given), empties the wording table and deletes the test's work folder.
    ''' </summary>
    Public Sub Restore(ByVal folder As String, Optional ByVal drop As Action(Of RegistryKey, String) = Nothing)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Key)
            For Each n As String In k.GetValueNames()
                If Not Values.ContainsKey(n) Then k.DeleteValue(n)
            Next
            For Each kv In Values
                k.SetValue(kv.Key, kv.Value)
            Next
            For Each n As String In k.GetSubKeyNames()
                If SubKeys.Contains(n) Then Continue For
                If drop Is Nothing Then k.DeleteSubKeyTree(n) Else drop(k, n)
            Next
        End Using
        ClearWording()
        Try
            Directory.Delete(folder, True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>The wording table is shared by every PublicFunction: emptied, the next one to read it loads its own.</summary>
    Public Shared Sub ClearWording()
        CType(GetType(PublicFunction).GetField("Language_String", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Hashtable).Clear()
    End Sub

    ''' <summary>PF keeps one database per process in Shared handles: they are closed and forgotten, as in a fresh process.</summary>
    Public Shared Sub ForgetDatabase()
        For Each n As String In {"ClientDB", "ClientDBI", "ClientDB_B", "ClientDBI_B"}
            Dim fld As FieldInfo = GetType(PublicFunction).GetField(n, BindingFlags.NonPublic Or BindingFlags.Static)
            Dim db As SqliteShared.ISqlite = CType(fld.GetValue(Nothing), SqliteShared.ISqlite)
            If db IsNot Nothing Then db.CloseDB()
            fld.SetValue(Nothing, Nothing)
        Next
    End Sub

    ''' <summary>A PF working in folder, made there as the programs make theirs, with the wording given as name, text pairs.</summary>
    Public Shared Function NewPF(ByVal folder As String, ParamArray wording As String()) As PublicFunction
        Directory.CreateDirectory(Path.Combine(folder, "Language"))
        If wording.Length > 0 Then
            Using w As New ResXResourceWriter(Path.Combine(folder, "Language", "en-us.resx"))
                For i As Integer = 0 To wording.Length - 2 Step 2
                    w.AddResource(wording(i), wording(i + 1))
                Next
            End Using
        End If
        ClearWording()
        Return PublicFunction.GetPF(CStr(200809170900L), folder)
    End Function
End Class
