Imports System.IO
Imports System.Resources
Imports Microsoft.Win32
Imports WeldeBex
Imports SqliteShared
Imports Xunit

''' <summary>One work folder (program folder) for the PF tests, with an English wording file.</summary>
Public Class PFFixture
    Implements IDisposable

    Public ReadOnly Folder As String
    Public ReadOnly PF As PublicFunction
    Private ReadOnly SavedPath As Object

    Public Sub New()
        SavedPath = Registry.CurrentUser.CreateSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("PATH")
        Folder = Path.Combine(Path.GetTempPath(), "pftest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(Folder, "Language"))
        Using w As New ResXResourceWriter(Path.Combine(Folder, "Language", "en-us.resx"))
            w.AddResource("BrivetixStorageNewName", "Cloud Box")
            w.AddResource("PFTest_Hello", "Welcome to Brivetix Storage")
        End Using
        ' PF keeps one database per process in Shared handles; other test classes of this process
        ' open theirs in folders they delete. Start as a fresh process would.
        SavedSettings.ForgetDatabase()
        SavedSettings.ClearWording()
        PF = PublicFunction.GetPF(CStr(200809170900L), Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' GetPF stores the work folder as PATH; the one before the tests comes back.
        Dim k As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore")
        If SavedPath Is Nothing Then k.DeleteValue("PATH", False) Else k.SetValue("PATH", SavedPath)
        Try
            Directory.Delete(Folder, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

' The registry and the database are per process, so these tests run alone.
<CollectionDefinition("PF", DisableParallelization:=True)>
Public Class PFCollection
    Implements ICollectionFixture(Of PFFixture)
End Class

<Collection("PF")>
Public Class PFTests
    Private ReadOnly F As PFFixture

    Public Sub New(ByVal f As PFFixture)
        Me.F = f
    End Sub

    <Fact>
    Public Sub GetPF_SettingGoesToTheRegistryAndComesBack()
        Dim name As String = "PFTest_" & Guid.NewGuid().ToString("N")
        Try
            Assert.True(F.PF.SetSettingValue(name, "v1"))
            Assert.Equal("v1", CStr(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue(name)))
            Assert.Equal("v1", PublicFunction.GetPF(CStr(200809170900L), F.Folder).GetSettingValue(name, ""))
        Finally
            F.PF.DelSettingValue(name)
        End Try
        Assert.Equal("gone", F.PF.GetSettingValue(name, "gone"))
    End Sub

    <Fact>
    Public Sub GetPF_EncryptedUserIdDecryptsThroughGetUID()
        Dim saved As String = F.PF.USERID
        Try
            F.PF.USERID = "Encrypt:" & F.PF.ObsazaAES_StringEncrypt(F.PF.ObsazaAES_StringEncrypt("alice@example.org", ""), F.PF.GetPC_ID)
            Assert.Equal("alice@example.org", F.PF.GetUID)
        Finally
            F.PF.USERID = saved
            F.PF.TempUID = ""
            Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\OBSAZA\OmniStore\YoStore\alice@example.org", False)
        End Try
    End Sub

    <Theory>
    <InlineData("short-key")>
    <InlineData("a key longer than sixteen")>
    Public Sub EncryptStringAndBytes_DecryptToTheInput(ByVal key As String)
        Dim enc As String = F.PF.EncryptString("secret text é", key, False)
        Assert.NotEqual("secret text é", enc)
        Assert.Equal("secret text é", F.PF.DecryptString(enc, key, False))
        ' Bytes of one AES block, with a key that is no AES key size.
        Dim data() As Byte = Text.Encoding.ASCII.GetBytes("sixteen bytes ok")
        Dim encBytes() As Byte = F.PF.EncryptByteArray(data, key, False)
        Assert.NotNull(encBytes)
        Assert.NotEqual(data, encBytes)
        Assert.Equal(data, F.PF.DecryptByteArray(encBytes, key, False))
    End Sub

    <Fact>
    Public Sub WrongKeysFailAsTheCodeSays()
        Dim enc As String = F.PF.EncryptString("secret text", "right-key-123456", False)
        ' A wrong AES key: the padding check fails and DecryptString gives its initial value.
        Assert.NotEqual("secret text", F.PF.DecryptString(enc, "wrong-key-6543210", False))
        ' A wrong caller key leaves the crypto members locked: they return Nothing.
        Dim locked As PublicFunction = PublicFunction.GetPF("200809170901", F.Folder)
        Assert.Null(locked.EncryptString("secret text", "right-key-123456", False))
        Assert.Null(locked.DecryptString(enc, "right-key-123456", False))
        ' An empty key fails instead of looping for ever.
        Assert.Null(F.PF.EncryptString("secret text", "", False))
    End Sub

    <Fact>
    Public Sub GetWording_MissingKeyGivesEmptyAndProductNameIsReplaced()
        Assert.Equal("", F.PF.GetWording("PFTest_NoSuchKey", True))
        Assert.Equal("", F.PF.GetWording("PFTest_NoSuchKey"))
        Assert.Equal("Welcome to Cloud Box", F.PF.GetWording("PFTest_Hello", False))
    End Sub

    <Fact>
    Public Sub LocalDatabase_StoresRulesAndMirrorsThemToTheBackupFile()
        Dim rules As New SortedList
        rules.Add(1, "C:\PFTest\Docs")
        F.PF.Backup_SetRule(rules)
        Assert.Contains("C:\PFTEST\DOCS", F.PF.Backup_GetRuleListFromRuletable().GetValueList().Cast(Of String)().Select(Function(x) x.ToUpper))

        Dim back As New SqliteS
        back.OpenDB(F.PF.Backup_DBBack_Path)
        Try
            Assert.Equal(1L, CLng(back.ExecuteScalar("Select Count(*) From RuleTable Where upper(FullPath) = 'C:\PFTEST\DOCS'")))
            Assert.Equal(-1, back.ExecuteNonQuery("Insert Into NoSuchTable(x) Values(1)"))
            Assert.Null(back.ExecuteQuery("Select * From NoSuchTable"))
        Finally
            back.CloseDB()
        End Try
    End Sub

    ''' <summary>
    ''' With the main database and its backup copy both damaged, opening restores the backup once,
    ''' keeps one copy of the damaged file, and leaves the restored file open.
    ''' </summary>
    <Fact>
    Public Sub NewClientDB_MainAndBackupBothDamaged_RestoresOnceAndOpensTheRestoredFile()
        Dim main As String = F.PF.Backup_DB_Path.Replace("\", "/"), back As String = F.PF.Backup_DBBack_Path.Replace("\", "/")
        SavedSettings.ForgetDatabase()
        File.Copy(main, main & ".keep", True)
        File.Copy(back, back & ".keep", True)
        Try
            ' The first page (header and schema) stays, so the files open; every page after it is
            ' overwritten, so the integrity check fails.
            Dim damaged() As Byte = File.ReadAllBytes(main)
            For i As Integer = 4096 To damaged.Length - 1
                damaged(i) = &HFF
            Next
            File.WriteAllBytes(main, damaged)
            File.WriteAllBytes(back, damaged)
            F.PF.NewClientDB()
            Assert.Single(Directory.GetFiles(Path.GetDirectoryName(main), "ClientDB.2*"))
            Assert.NotNull(GetType(PublicFunction).GetField("ClientDB", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))
        Finally
            SavedSettings.ForgetDatabase()
            File.Copy(main & ".keep", main, True)
            File.Copy(back & ".keep", back, True)
            F.PF.NewClientDB()
        End Try
    End Sub

    ''' <summary>A path with one lone % is no environment variable: it is kept as it is.</summary>
    <Fact>
    Public Sub GetRealPath_OneLonePercentSignKeepsThePath()
        Assert.Equal("C:\Reports\100% done", F.PF.GetRealPath("C:\Reports\100% done"))
    End Sub

    ''' <summary>With no backup rule, the count of backed-up files starts again from 0.</summary>
    <Fact>
    Public Sub CountBackupAndSync_NoBackupRuleClearsTheFinishedFiles()
        Dim userKey As String = "SOFTWARE\OBSAZA\OmniStore\YoStore\" & F.PF.GetUID
        F.PF.OpenCurrentUserReg(userKey & "\BackupRule", True).SetValue("C:\PFTest\Sync", "1")
        Try
            F.PF.Info_BackupFinishFiles = 7
            F.PF.CountBackupAndSync()
            Assert.Equal(0L, F.PF.Info_BackupFinishFiles)
        Finally
            F.PF.OpenCurrentUserReg(userKey, True).DeleteSubKeyTree("BackupRule", False)
        End Try
    End Sub
    ''' <summary>A new rule is stored as Backup_FixPath leaves it, without its trailing backslash.</summary>
    <Fact>
    Public Sub LocalDatabase_StoresANewRuleWithoutItsTrailingBackslash()
        Dim rules As New SortedList
        rules.Add(1, "C:\PFTest\Trail\")
        Assert.True(F.PF.Backup_SetRule(rules))
        Dim stored = F.PF.Backup_GetRuleListFromRuletable().GetValueList().Cast(Of String)().Select(Function(x) x.ToUpper).ToList()
        Assert.Contains("C:\PFTEST\TRAIL", stored)
        Assert.DoesNotContain("C:\PFTEST\TRAIL\", stored)
    End Sub

    ''' <summary>
    ''' With no PATH stored and the wording not loaded yet, WorkFolder falls back to the default
    ''' program folder, whose name RootPath reads from the wording in the work folder itself.
    ''' </summary>
    <Fact>
    Public Sub WorkFolder_NoPathStored_GivesTheDefaultFolderInsteadOfLoopingThroughTheWording()
        Const Key As String = "SOFTWARE\OBSAZA\OmniStore\YoStore"
        Dim made As Boolean = Registry.LocalMachine.OpenSubKey(Key) Is Nothing
        Dim field = GetType(PublicFunction).GetField("strWorkFolder", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Registry.LocalMachine.CreateSubKey(Key).Close()
        Registry.CurrentUser.CreateSubKey(Key).SetValue("PATH", "")
        field.SetValue(F.PF, "")
        SavedSettings.ClearWording()
        Try
            Assert.Matches("^C:\\Program Files( \(x86\))?\\BRIVERIA\\\\$", F.PF.WorkFolder)
        Finally
            field.SetValue(F.PF, F.Folder & "\")
            SavedSettings.ClearWording()
            If made Then Registry.LocalMachine.DeleteSubKeyTree(Key, False)
        End Try
    End Sub
End Class
