' Fills and runs the collaboration tab of the sync-folder settings form, plus its selective-sync
' section. LoadTabCollaboration reads the user's BackupRule registry values and adds one list row
' per synced folder. Each row shows an identity column, the local path, the last sync time and a
' status image. Each row's Tag also packs a stop flag, a server ID and a stored value.
' PaserDataOfCollaborationList unpacks the selected row into the Sel_Co_* fields, and
' Change_Co_Button reads those fields, so it must run after the parse. The selective-sync handlers
' open a dialog over SelectiveSyncFolderList and set a change flag that SaveSelectiveSync checks
' before it writes.
Imports weldeBex

Namespace EvbeRen
Partial Public Class MySyncFolderSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The explicit values fix each tab's integer, so code that stores or compares these as Integer
    ''' keeps working if members are reordered.
    ''' </summary>
    Public Enum ShowTabKind As Integer
        Status = 0
        General = 1
        Advanced = 2
        Proxy = 3
        More = 4
    End Enum

#Region "資料夾同步"


    ''' <summary>
    ''' Copies the selected row into the Sel_Co_* fields, or clears them all and disables the three
    ''' buttons when nothing is selected. The first column is split on '-' (part 0 to Sel_Co_UID,
    ''' part 1 to Sel_Co_CName), and column two is the local path. The Tag is split on '|' into the
    ''' stop flag, the server ID and the password field. Example: Tag '1|E7|abc' gives Sel_Co_isStop
    ''' True, Sel_Co_EId 'E7' and Sel_Co_PWD 'abc'. Exceptions are swallowed, so fields assigned
    ''' before a failure keep their new values.
    ''' </summary>
    Private Sub PaserDataOfCollaborationList()
        Try
            If ListView_Collaboration.SelectedItem Is Nothing Then
                Button_Co_Sync.Enabled = False
                Button_Co_StopSync.Enabled = False
                Button_Co_Remove.Enabled = False

                Sel_Co_Lpath = ""
                Sel_Co_EId = ""
                Sel_Co_UID = ""
                Sel_Co_CName = ""
                Sel_Co_PWD = ""
                Sel_Co_isStop = False
                Exit Sub
            Else
                Sel_Co_Lpath = ListView_Collaboration.SelectedItem.SubItems(1).Text
                ' Appending "" turns a Nothing Tag into an empty string, so Trim and Split don't
                ' fail. A Tag with too few '|' parts then makes GetValue throw into the Catch.
                Sel_Co_EId = Trim(ListView_Collaboration.SelectedItem.Tag & "").Split("|").GetValue(1)
                Sel_Co_UID = (ListView_Collaboration.SelectedItem.SubItems(0).Text.Split("-").GetValue(0))
                Sel_Co_CName = (ListView_Collaboration.SelectedItem.SubItems(0).Text.Split("-").GetValue(1))
                Sel_Co_PWD = Trim(ListView_Collaboration.SelectedItem.Tag & "").Split("|").GetValue(2)
                ' Only a first field of exactly '1' counts as stopped; LoadTabCollaboration writes
                ' '1' or '0' there.
                Sel_Co_isStop = IIf(Trim(ListView_Collaboration.SelectedItem.Tag & "").Split("|").GetValue(0) = "1", True, False)
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Reads the fields PaserDataOfCollaborationList fills, so call it after that parse. An empty
    ''' Sel_Co_EId disables all three buttons. Otherwise Remove and StopSync are enabled, and Sync
    ''' is enabled only for a stopped entry.
    ''' </summary>
    Private Sub Change_Co_Button()
        Try
            If Sel_Co_EId = "" Then
                Button_Co_Sync.Enabled = False
                Button_Co_StopSync.Enabled = False
                Button_Co_Remove.Enabled = False

            Else
                If Sel_Co_isStop Then
                    Button_Co_Sync.Enabled = True
                    Button_Co_Remove.Enabled = True
                    Button_Co_StopSync.Enabled = True
                    Button_Co_StopSync.Text = PF.GetWording("", True)
                Else
                    Button_Co_Sync.Enabled = False
                    Button_Co_Remove.Enabled = True
                    Button_Co_StopSync.Enabled = True
                    Button_Co_StopSync.Text = PF.GetWording("", True)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the collaboration rows and the problem-file link from the registry.
    ''' Button_Co_Reflash is disabled while this runs and re-enabled after the outer Try, so it
    ''' comes back even when loading throws.
    ''' </summary>
    Private Sub LoadTabCollaboration()
        Button_Co_Reflash.Enabled = False

        Try
            ' Clearing the selection first keeps no row selected while rows are added. Disabling
            ' Remove and StopSync matches that empty selection.
            ListView_Collaboration.SelectedItem = Nothing
            Button_Co_Remove.Enabled = False
            Button_Co_StopSync.Enabled = False

            Dim reg As Microsoft.Win32.RegistryKey

            ' The key path includes the value returned by PF.GetUID; each value under BackupRule
            ' becomes one row.
            reg = PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & PF.GetUID & "\BackupRule", False)
            If reg IsNot Nothing Then
                If reg.ValueCount > 0 Then
                    Dim strValueName() As String
                    Try
                        strValueName = reg.GetValueNames   '取出所有註冊表Key值存至strValue()
                        Dim StrV As String = ""
                        Dim IsStop As Boolean
                        Dim EServerID As String = ""
                        Dim strPath As String = ""
                        Dim strTemp As String = ""
                        Dim strTagValue As String = ""
                        Dim strRegValue As String = ""
                        If Not strValueName Is Nothing Then
                            For Each StrV In strValueName
                                Try
                                    IsStop = False

                                    strPath = ""

                                    EServerID = ""
                                    strTemp = ""

                                    strTagValue = ""
                                    strRegValue = ""
                                    ' A value name starting with 'stop' in any case marks a
                                    ' stopped folder and carries the path after its first '|'. For
                                    ' example, 'Stop|D:\Work' gives IsStop True and path
                                    ' 'D:\Work'. Any other name is the path itself.
                                    If StrV.ToLower.StartsWith("stop") Then
                                        IsStop = True
                                        strPath = StrV.Split("|").GetValue(1)
                                    Else
                                        strPath = StrV
                                    End If

                                    strRegValue = ""
                                    ' The data is a '|'-separated record that needs at least five
                                    ' fields. Field 0 is the server ID, fields 2 and 3 form the
                                    ' first column, and field 4 goes into the Tag; field 1 is not
                                    ' read. A shorter or missing value throws, and the inner Catch
                                    ' skips only this folder.
                                    strRegValue = CType(reg.GetValue(StrV), String)

                                    Dim valuepart() As String
                                    valuepart = strRegValue.Split("|")
                                    EServerID = valuepart(0)
                                    strTemp = valuepart(2)
                                    Dim fUserID As String = valuepart(3)
                                    strTagValue = valuepart(4)

                                    Dim newItem As LidorSystems.IntegralUI.Lists.ListViewItem = New LidorSystems.IntegralUI.Lists.ListViewItem

                                    Dim newSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem
                                    newSubItem.Text = strTemp & "-" & fUserID
                                    newItem.SubItems.Add(newSubItem)

                                    Dim newSubItem_2 As LidorSystems.IntegralUI.Lists.ListViewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem
                                    newSubItem_2.Text = strPath
                                    newItem.SubItems.Add(newSubItem_2)

                                    Dim newSubItem_3 As LidorSystems.IntegralUI.Lists.ListViewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem
                                    ' If fetching the last sync time fails, the cell stays empty
                                    ' but is still added, which keeps the four columns aligned.
                                    Try
                                        newSubItem_3.Text = PF.get_Collaboration_LastSyncTime(EServerID)
                                    Catch ex As Exception

                                    End Try
                                    newItem.SubItems.Add(newSubItem_3)

                                    Dim newSubItem_4 As LidorSystems.IntegralUI.Lists.ListViewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem

                                    ' A stopped folder gets the Stop image, and Exit Try skips the
                                    ' other checks. Otherwise, when both event and scan status are
                                    ' '0', ERR is shown if either error check is true, else OK.
                                    ' Any other status shows Syncing.
                                    Try
                                        If IsStop = True Then
                                            newSubItem_4.Content = "<div><img src=""" & PF.WorkFolder & "PIC\Stop.PNG" & """></img></div>"
                                            Exit Try
                                        End If

                                        If (PF.get_Collaboration_SyncEventStatus(EServerID) = "0" And PF.get_Collaboration_SyncScanStatus(EServerID) = "0") Then
                                            ' VB's Or evaluates both calls even when the first is
                                            ' already true.
                                            If (PF.get_Collaboration_ERR224(EServerID) Or PF.get_Collaboration_ERR230(EServerID)) Then
                                                newSubItem_4.Content = "<div><img src=""" & PF.WorkFolder & "PIC\ERR.PNG" & """></img></div>"
                                            Else
                                                newSubItem_4.Content = "<div><img src=""" & PF.WorkFolder & "PIC\OK.PNG" & """></img></div>"
                                            End If

                                        Else
                                            newSubItem_4.Content = "<div><img src=""" & PF.WorkFolder & "PIC\Syncing.PNG" & """></img></div>"
                                        End If
                                    Catch ex As Exception

                                    End Try
                                    newItem.SubItems.Add(newSubItem_4)

                                    Dim strItemTag As String = ""
                                    ' The field order here (stop flag, server ID, then the stored
                                    ' tag value) is what PaserDataOfCollaborationList reads back
                                    ' by index 0, 1 and 2, so both places must change together.
                                    strItemTag = IIf(IsStop, "1", "0") & "|" & EServerID & "|" & strTagValue
                                    newItem.Tag = strItemTag
                                    ListView_Collaboration.Items.Add(newItem)
                                Catch ex As Exception

                                End Try

                            Next
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If

            ' Second pass: each value name under ProblemFiles\Collaboration is a file path. Its
            ' data holds Chr(2)-separated fields, and only the error type in field 2 decides how
            ' the entry is counted.
            reg = PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & PF.GetUID & "\ProblemFiles\Collaboration", False)
            If reg IsNot Nothing Then
                If reg.ValueCount > 0 Then
                    Dim Fail224Count As Long = 0
                    Dim FailOtherCount As Long = 0
                    Try
                        Dim strValueName() As String
                        strValueName = reg.GetValueNames   '取出所有註冊表Key值存至strValue()
                        Dim StrV As String = ""
                        If Not strValueName Is Nothing Then
                            For Each StrV In strValueName
                                Try
                                    Dim newItem As New ListViewItem
                                    Dim ErrorIteam As String = ""
                                    Try
                                        ErrorIteam = CStr(reg.GetValue(StrV)).Split(Chr(2)).GetValue(0)
                                    Catch ex As Exception

                                    End Try
                                    Dim strErrorType As String = ""

                                    Try
                                        ' A record without a third field leaves the error type
                                        ' empty, which is counted below like a 224 entry.
                                        strErrorType = CStr(reg.GetValue(StrV)).Split(Chr(2)).GetValue(2)

                                        strErrorType = strErrorType.Trim
                                    Catch ex As Exception

                                    End Try
                                    ' Unlike fields 0 and 2, field 1 has no Try of its own. A
                                    ' record lacking it ends this iteration in the outer Catch
                                    ' before it is counted.
                                    newItem.Text = CStr(reg.GetValue(StrV)).Split(Chr(2)).GetValue(1)

                                    newItem.SubItems.Add(PF.GetNameFromPath(StrV))
                                    If PF.GetParentPathFromPath(StrV) = "" Then
                                        newItem.SubItems.Add(StrV)
                                    Else
                                        newItem.SubItems.Add(PF.GetParentPathFromPath(StrV))
                                    End If

                                    ' Type '224' and an empty or unreadable type both add to
                                    ' Fail224Count, and Exit Try skips the FailOtherCount
                                    ' increment. Example: types '224', '' and '230' give
                                    ' Fail224Count 2 and FailOtherCount 1.
                                    If strErrorType = "224" Then
                                        Fail224Count += 1
                                        Exit Try
                                    ElseIf strErrorType = "" Then
                                        Fail224Count += 1
                                        Exit Try
                                    End If

                                    FailOtherCount += 1
                                Catch ex As Exception

                                End Try

                                ' Once more than 15 entries have been counted, every later entry
                                ' calls DoEvents, so the form keeps processing messages during a
                                ' long scan.
                                If (Fail224Count + FailOtherCount) > 15 Then
                                    System.Windows.Forms.Application.DoEvents()
                                End If
                            Next
                        End If
                    Catch ex As Exception

                    End Try

                    ' Clearing links first stops a range from an earlier load from remaining on
                    ' the new text.
                    LinkLabel_Collaboration_LogView.Links.Clear()
                    Dim strMsg As String = ""
                    Dim strMsgV1 As Integer = 0

                    ' Any 224-type count wins. %value2% gets the total value count under the key,
                    ' not Fail224Count. The appended detail text becomes the link, starting at the
                    ' message length before it was appended. Example: a 40-character message plus
                    ' a 12-character suffix gives a link at 40 with length 12.
                    If Fail224Count > 0 Then
                        strMsg = PF.GetWording("Form_status_syncfinish_someunsuccess", True).Replace("%value1%", PF.Sync_LastSyncTime)
                        strMsg = strMsg.Replace("%value2%", reg.ValueCount)
                        strMsgV1 = strMsg.Length
                        strMsg = strMsg & PF.GetWording("Form_status_syncfinish_viewdetail", True)
                        LinkLabel_Collaboration_LogView.Text = strMsg
                        LinkLabel_Collaboration_LogView.Links.Add(strMsgV1, strMsg.Length - strMsgV1)
                        LinkLabel_Collaboration_LogView.Visible = True
                    ElseIf FailOtherCount > 0 Then
                        ' With only other error types, their count fills %value% and no link range
                        ' is added.
                        LinkLabel_Collaboration_LogView.Text = PF.GetWording("File_log_general_sync", True).Replace("%value%", FailOtherCount)
                        LinkLabel_Collaboration_LogView.Visible = True
                    Else

                        LinkLabel_Collaboration_LogView.Text = ""
                        LinkLabel_Collaboration_LogView.Visible = False
                    End If
                Else
                    LinkLabel_Collaboration_LogView.Visible = False
                End If
                reg.Close()
            Else
                LinkLabel_Collaboration_LogView.Visible = False
            End If
        Catch ex As Exception

        End Try

        Button_Co_Reflash.Enabled = True
    End Sub


#End Region

    '進階同步設定

    Private Sub Button_SelectiveSync_Click(sender As Object, e As EventArgs) Handles Button_SelectiveSync.Click
        ' The button stays disabled while the dialog is open and is re-enabled after the Try, even
        ' if building the dialog throws.
        Button_SelectiveSync.Enabled = False

        Try
            Dim NSSF As New SelectiveSyncForm
            NSSF.strFormTitle = GroupBox_AdvSyncSetting.Text

            NSSF.strFormText = PF.GetWording("selective_sync_checkbox_description", True)

            NSSF.strButtonOK = PF.GetWording("FormFileShare_Button_OK", True)
            NSSF.strButtonCancel = PF.GetWording("Button_Cancel", True)
            NSSF.strRB_SelAll = PF.GetWording("sync_all", True)
            NSSF.strRB_SelSync = PF.GetWording("selective_sync", True)

            ' The folder list is loaded before it is handed to the dialog, so the dialog starts
            ' from the current registry state.
            Call LoadSelectiveSyncFolderList()

            NSSF.FolderList = SelectiveSyncFolderList

            Dim result As DialogResult = NSSF.ShowDialog()
            If (result = DialogResult.OK) Then

                ' Only OK sets the flag that SaveSelectiveSync and the warning below check; Cancel
                ' leaves it as it was.
                SelectiveSyncChangeFlag = True
                ShowSelectiveSyncStatusText()
                ChangeButtonOKToEnabled()
            End If

        Catch ex As Exception

        End Try
        Button_SelectiveSync.Enabled = True
    End Sub
    ''' <summary>
    ''' Counts the entries of SelectiveSyncFolderList whose value is False, loading the list first
    ''' if it is Nothing. Example: values True, False, False give 2, which fills the finish text.
    ''' The warning text and picture appear only when SelectiveSyncChangeFlag is set. A zero count,
    ''' an empty list, or a list still Nothing after loading shows the preference description and
    ''' hides the warning.
    ''' </summary>
    Private Sub ShowSelectiveSyncStatusText()
        Dim intCount As Integer = 0

        If SelectiveSyncFolderList Is Nothing Then
            LoadSelectiveSyncFolderList()
        End If

        If Not SelectiveSyncFolderList Is Nothing Then
            If SelectiveSyncFolderList.Count > 0 Then
                For i As Integer = 0 To SelectiveSyncFolderList.Count - 1
                    ' Entries are read by position through GetKey; a value that is true under
                    ' CBool is skipped, so only false ones are counted.
                    If CBool(SelectiveSyncFolderList(SelectiveSyncFolderList.GetKey(i))) Then
                        Continue For
                    End If
                    intCount += 1
                Next
            End If
        End If

        If intCount > 0 Then
            Label_AdvSyncSetting.Text = PF.GetWording("selective_sync_setting_finish", True).Replace("%value%", intCount)

            If SelectiveSyncChangeFlag Then
                Label_AdvSyncSettingW.Text = PF.GetWording("selective sync_alert", True)
                PictureBox_AdvSyncSettingW.Visible = True
            Else
                Label_AdvSyncSettingW.Text = ""
                PictureBox_AdvSyncSettingW.Visible = False
            End If
        Else
            Label_AdvSyncSetting.Text = PF.GetWording("selective_sync_preference_description", True)

            Label_AdvSyncSettingW.Text = ""
            PictureBox_AdvSyncSettingW.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The list is handed to PF.Sync_SelectiveSync_AddRule only after the dialog was confirmed with
    ''' OK; otherwise this does nothing.
    ''' </summary>
    Private Sub SaveSelectiveSync()
        If SelectiveSyncChangeFlag Then

            PF.Sync_SelectiveSync_AddRule(SelectiveSyncFolderList)
        End If
    End Sub

End Class
End Namespace
