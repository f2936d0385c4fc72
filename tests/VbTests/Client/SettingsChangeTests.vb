' Drives the settings window's folder, language and schedule buttons by calling their private
' click handlers directly and answering the dialogs those handlers open. PickInFolderDialog
' creates a real folder under the test folder and installs an answerer that feeds that folder to
' the picker and records the text of any message box. OpenForChange gives the engine a fresh
' process name before the window opens. Each test then checks the value read back from PF and the
' label the window shows. The answerer has to be installed before the click, because the handler
' blocks in its modal dialog until the timer answers it.
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Windows.Forms
Imports WeldeBex
Imports Xunit
Imports EvbeRen

Namespace Client

    ''' <summary>
    ''' The settings window's Change and Schedule buttons, clicked as the window's own handlers.
    ''' The folder dialog is answered with a path; the engine's name is made one that no process
    ''' carries, so that stopping the engine stops nothing on this machine.
    ''' </summary>
    Partial Public Class SettingsTests

        Private Function OpenForChange(ByVal tab As AWSNPSetting.ShowTabKind) As AWSNPSetting
            ' strServiceAPFileName is a private instance field, so it is written by reflection
            ' before the window exists. If the field were renamed, GetField would return Nothing
            ' and this line would throw at once.
            GetType(PublicFunction).GetField("strServiceAPFileName", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(PF, "noengine" & Guid.NewGuid().ToString("N") & ".exe")
            Return OpenSettings(tab)
        End Function

        ''' <summary>Answers the folder dialog with the folder made under the test's folder; the message boxes' texts go to shown.</summary>
        Private Function PickInFolderDialog(ByVal name As String, ByVal shown As List(Of String)) As String
            ' The folder is created before the answerer is installed, so the path handed to the
            ' dialog exists. Folder is unique per test instance, so names like mysync cannot
            ' collide across tests.
            Dim picked As String = Path.Combine(Folder, name)
            Directory.CreateDirectory(picked)
            ' Message boxes are told apart by their private msgbox_text field. Their text is
            ' collected and they are closed without a result, while every other new form is
            ' treated as the folder picker.
            AnswerDialogs(Sub(d)
                              If IsMessageBox(d) Then
                                  shown.Add(CStr(d.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(d)))
                                  d.Close()
                                  Return
                              End If
                              ' The form keeps the FolderBrowserDialog in a private field named
                              ' owner. Setting its SelectedPath and then the form's DialogResult
                              ' ends the modal loop with OK, so the handler reads back picked.
                              CType(d.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(d), FolderBrowserDialog).SelectedPath = picked
                              d.DialogResult = DialogResult.OK
                          End Sub)
            Return picked
        End Function

        <Fact>
        Public Sub ChangeLanguage_StoresTheChoice_AndTheWordingFollowsItWhereItsFileIsThere()
            ' The .resx holds one key, language, so the fr-fr pass finds a translation while de-de
            ' has nothing to load.
            Using w As New ResXResourceWriter(Path.Combine(Folder, "Language", "fr-fr.resx"))
                w.AddResource("language", "Langue")
            End Using
            PF.UserLanguage = "en-us"
            Dim f As AWSNPSetting = OpenForChange(AWSNPSetting.ShowTabKind.General)
            For Each code As String In {"fr-fr", "de-de"}
                AnswerDialogs(Sub(d)
                                  Dim names As ComboBox = Ctl(Of ComboBox)(d, "ComboBox_Language")
                                  ' The index of the code in ComboBox_LanguageV is applied to
                                  ' ComboBox_Language, so the two lists are read as parallel.
                                  names.SelectedIndex = Ctl(Of ComboBox)(d, "ComboBox_LanguageV").Items.IndexOf(code)
                                  Ctl(Of Button)(d, "Button_OK").PerformClick()
                              End Sub)
                Click(f, "Button_ChangeLanguage_Click")
                Assert.Equal(code, PF.UserLanguage)
                ' German has no file here: the wording stays in the system's language.
                Assert.Equal(If(code = "fr-fr", "Langue", ""), PF.GetWording("language", True))
            Next
            ' The label reflects the last choice, de-de, made in the second pass of the loop.
            Assert.Equal("German (Deutsch)", Ctl(Of Label)(f, "Label_Language").Text)
        End Sub

        <Fact>
        Public Sub ChangeSyncFolder_RefusesAFolderInABackupRule_ThenStoresAnother()
            Dim shown As New List(Of String)
            ' This first call both creates the Documents folder and installs the answerer, so the
            ' sync dialog is offered the very folder that becomes a backup rule on the next line.
            Dim rule As String = PickInFolderDialog("Documents", shown)
            PF.Backup_AddRule(rule)
            Dim f As AWSNPSetting = OpenForChange(AWSNPSetting.ShowTabKind.Sync)
            Dim before As String = PF.MySyncFolderState_MySyncFolderPath

            ' A folder that is a backup rule is refused: the path stays as before and exactly one
            ' message box appears, carrying the Form_backup_notsync wording.
            Click(f, "Button_ChangeMySyncFolder_Click")
            Assert.Equal(before, PF.MySyncFolderState_MySyncFolderPath)
            Assert.Equal({PF.GetWording("Form_backup_notsync", True)}, shown.ToArray())

            ' A new answerer replaces the old timer and offers a folder that is not a rule.
            Dim picked As String = PickInFolderDialog("mysync", shown)
            Click(f, "Button_ChangeMySyncFolder_Click")
            ' Stored paths gain a trailing backslash, e.g. Folder\mysync becomes Folder\mysync\,
            ' and the label shows the same string.
            Assert.Equal(picked & "\", PF.MySyncFolderState_MySyncFolderPath)
            Assert.Equal(picked & "\", Ctl(Of Label)(f, "Label_MySyncFolder").Text)
        End Sub

        <Fact>
        Public Sub ChangeTeamFolder_CancelKeepsIt_APickedFolderIsStoredAndShown()
            Dim f As AWSNPSetting = OpenForChange(AWSNPSetting.ShowTabKind.General)
            Dim before As String = PF.TeamFolder_TeamFolderPath
            ' Every dialog of any kind is cancelled, so ShowChangeTeamFolderForm returns False and
            ' the stored path is unchanged.
            AnswerDialogs(Sub(d) d.DialogResult = DialogResult.Cancel)
            Assert.False(ShowChangeTeamFolderForm())
            Assert.Equal(before, PF.TeamFolder_TeamFolderPath)

            Dim picked As String = PickInFolderDialog("team", New List(Of String))
            Click(f, "Button_Change_TeamFolder_Click")
            Assert.Equal(picked & "\", PF.TeamFolder_TeamFolderPath)
            Assert.Equal(picked & "\", Ctl(Of Label)(f, "Label_TeamFolder_Path").Text)
        End Sub

        <Fact>
        Public Sub ChangeCollaborationFolder_KeepsTheOldOne_AndShowsTheNew()
            Dim f As AWSNPSetting = OpenForChange(AWSNPSetting.ShowTabKind.General)
            Dim old As String = PF.Collaboration_MyCollaborationPath
            Dim picked As String = PickInFolderDialog("shared", New List(Of String))
            ' A change moves the previous path into Collaboration_MyCollaborationOldPath, and the
            ' picked folder becomes the current path.
            Click(f, "Button_Change_Collaboration_Click")
            Assert.Equal(picked & "\", PF.Collaboration_MyCollaborationPath)
            Assert.Equal(old, PF.Collaboration_MyCollaborationOldPath)
            Assert.Equal(picked & "\", Ctl(Of Label)(f, "Label_Collaboration_Path").Text)
        End Sub

        <Fact>
        Public Sub ChangeBusinessFolder_StoresAndShowsThePickedFolder()
            Dim f As AWSNPSetting = OpenForChange(AWSNPSetting.ShowTabKind.General)
            Dim picked As String = PickInFolderDialog("projects", New List(Of String))
            Click(f, "Button_Change_BusinessFolder_Click")
            Assert.Equal(picked & "\", PF.Business_BusinessFolderPath)
            Assert.Equal(picked & "\", Ctl(Of Label)(f, "Label_BusinessFolder_Path").Text)
        End Sub

        <Fact>
        Public Sub ScheduleBackup_OpensTheBackupWindowOnItsSchedulePage_AndStoresItsOK()
            Dim f As AWSNPSetting = OpenForChange(AWSNPSetting.ShowTabKind.Backup)
            ' Setting Checked does not raise a Click event, so the radio's click handler is run by
            ' hand to put the tab in schedule mode before the Schedule button is used.
            Ctl(Of RadioButton)(f, "RadioButton_ScheduleBackup").Checked = True
            Click(f, "RadioButton_ScheduleBackup_Click")
            ' page is typed Object and read late-bound, so the answerer can record the backup
            ' window's selected page without naming its type.
            Dim page As Object = Nothing
            AnswerDialogs(Sub(d)
                              Dim tabs As Object = Ctl(Of Object)(d, "TabControl_Backup")
                              page = tabs.SelectedPage
                              ' Ticking the second day (index 1) is stored as day "2", and the
                              ' From and To texts become the start and stop times checked below.
                              ' Apply may already have closed the window, hence the IsDisposed
                              ' check.
                              Ctl(Of LidorSystems.IntegralUI.Lists.ListBox)(d, "ListBox_SelectDays").Items(1).Checked = True
                              Ctl(Of ComboBox)(d, "ComboBox_From").Text = "08:00"
                              Ctl(Of ComboBox)(d, "ComboBox_To").Text = "04"
                              Click(d, "Button_SettingApply_Click")
                              If Not d.IsDisposed Then d.Close()
                          End Sub)
            Click(f, "Button_ScheduleBackup_Click")
            Assert.Equal("TabPage_Schedule", page.Name)
            Assert.Equal("2", PF.Schedule_BackupDay)
            Assert.Equal("08:00", PF.Schedule_BackupStartTime)
            Assert.Equal("12:00", PF.Schedule_BackupStopTime)
            Assert.True(Ctl(Of RadioButton)(f, "RadioButton_ScheduleBackup").Checked)
        End Sub
    End Class
End Namespace
