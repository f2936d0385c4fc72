' Runs a small wizard dialog for choosing one of the collaborations shared by others together with
' a local folder, or for confirming removal of a collaboration, using a tab control whose pages
' act as steps: help, collaboration list, local folder choice, removal confirmation and password.
' The caller sets StartMode and the path fields, the Load handler picks the first page, and the
' Back and Next handlers move between pages or close the dialog with OK or Cancel. Page text comes
' from PF.GetWording. The collaboration list comes from SAPI.API_listsharingfromothers, whose
' entries are copied into a list box and four parallel ArrayLists filled by the same loop.
Imports System.IO

Public Class FormCollaboration
    ''' <summary>
    ''' Read by the Load handler, so it must be set before the form is shown: an empty or
    ''' unrecognised value closes the dialog with Cancel, while ADD, ADD_LP and REMOVE choose the
    ''' starting page and what Next does.
    ''' </summary>
    Public StartMode As String = ""
    ''' <summary>
    ''' Local folder for the collaboration; if it already exists the ADD flows can finish without
    ''' the folder page, otherwise that page is prefilled with it.
    ''' </summary>
    Public LocalPath As String = ""
    ''' <summary>
    ''' REMOVE mode is accepted only when this holds non-blank text.
    ''' </summary>
    Public CollaborationPath As String = ""
    ''' <summary>
    ''' Passed to API_rejectsharing when removal is confirmed.
    ''' </summary>
    Public CollaborationEntryid As String = ""

    Public PF As PublicFunction
    Public SAPI As ServerAPI
    Private AP_Name As String = "MySyncFolder"

    ''' <summary>
    ''' The four lists are filled in the same loop as ListBox_Collaboration_Add, so that list box
    ''' item i lines up with element i of each list; isCollaborationNeedPassword depends on that
    ''' index match.
    ''' </summary>
    Private Collaboration_Add_ID As New ArrayList
    Private Collaboration_Add_UserID As New ArrayList
    Private Collaboration_Add_CoName As New ArrayList
    Private Collaboration_Add_NeedPwd As New ArrayList

    Private Sub FormCollaboration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' A failure here is swallowed and leaves PF as Nothing; LoadPageWording then throws on
            ' its first line, and the outer Catch in this handler closes the form.
            PF = PublicFunction.GetPF(CStr(200809170900L), "")
            PF.NowWorkingAP_ForResx = AP_Name
        Catch ex As Exception

        End Try

        Try
            SAPI = ServerAPI.GetServerAPI(PF, False, "")
            SAPI.isFromPanel = True
        Catch ex As Exception

        End Try

        ' Moving the tab control up by 22 pixels pushes its tab strip out of view, so pages change
        ' only through the Back and Next buttons.
        TabControl_Collaboration.Location = New Point(0, -22)
        Button_Op_Back.Enabled = False
        Button_Op_Next.Enabled = True

        Button_Op_Next.Visible = True

        Try
            If StartMode = "" Then
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()

            ElseIf StartMode = "ADD" Then
                ' An existing local folder starts at the help page; a missing one starts at the
                ' local folder page instead.
                If Directory.Exists(LocalPath) Then
                    LoadPageWording(0)
                    TabControl_Collaboration.SelectedIndex = 0
                Else
                    LoadPageWording(2)
                    TabControl_Collaboration.SelectedIndex = 2
                End If

            ElseIf StartMode = "ADD_LP" Then '->此結果來源為選擇連結
                ' Always starts at the help page, whether or not LocalPath exists.
                LoadPageWording(0)
                TabControl_Collaboration.SelectedIndex = 0

            ElseIf StartMode = "REMOVE" And CollaborationPath.Trim.Length > 0 Then '->移除限制->要有抓到工作資料夾路徑
                LoadPageWording(3)
                TabControl_Collaboration.SelectedIndex = 3
            Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            End If

        Catch ex As Exception
            Try
                Me.Close()
            Catch ex3 As Exception

            End Try

        End Try

    End Sub

    Private Sub LoadPageWording(ByVal TabIndex As Integer)
        ' Every page shows the same Cancel and OK captions on the two buttons; only the page text
        ' below differs.
        Button_Op_Back.Text = PF.GetWording("Button_Cancel", True)
        Button_Op_Next.Text = PF.GetWording("FormFileShare_Button_OK", True)


        If TabIndex = 0 Then '說明

            Try
                Label_Collaboration_Help_Title.Text = PF.GetWording("", True)
                ' The server list is fetched here only to decide whether Next may proceed:
                ' ReturnState "0" with at least one entry enables it, while an error state or an
                ' empty list disables Next and appends the no-collaboration reminder, leaving Back
                ' enabled so the user can close.
                Dim obj As ServerAPI.listsharingfromothers_Return = SAPI.API_listsharingfromothers()
                If obj.ReturnState = "0" Then
                    If obj.Collaboration.Length > 0 Then
                        Button_Op_Back.Enabled = True
                        Button_Op_Next.Enabled = True
                        ' When the local folder already holds something, the reminder about
                        ' syncing all files is appended.
                        If FolderHadChild(LocalPath) Then
                            Label_Collaboration_Help_Text.Text = PF.GetWording("share_description_collaboration", True) + vbCrLf + vbCrLf + PF.GetWording("window_reminder_sync_allfiles", True)
                        Else
                            Label_Collaboration_Help_Text.Text = PF.GetWording("share_description_collaboration", True)
                        End If
                    Else
                        Label_Collaboration_Help_Text.Text = PF.GetWording("share_description_collaboration", True) + vbCrLf + vbCrLf + PF.GetWording("window_reminder_no_joined_collaboration", True)
                        Button_Op_Back.Enabled = True
                        Button_Op_Next.Enabled = False
                    End If
                Else
                    Label_Collaboration_Help_Text.Text = PF.GetWording("share_description_collaboration", True) + vbCrLf + vbCrLf + PF.GetWording("window_reminder_no_joined_collaboration", True)

                    Button_Op_Back.Enabled = True
                    Button_Op_Next.Enabled = False
                End If
            Catch ex As Exception

            End Try


        ElseIf TabIndex = 1 Then '選擇協作
            Try
                Label_Collaboration_Add_Title.Text = PF.GetWording("", True)
                Label_Collaboration_Add_text.Text = PF.GetWording("window_collaboration_select", True)
            Catch ex As Exception

            End Try

        ElseIf TabIndex = 2 Then '選擇本地資料夾
            Try
                Label_Sel_Local_Title.Text = PF.GetWording("", True)
                Label_Sel_Local_Text.Text = PF.GetWording("window_title_collaboration_path", True)

                Label_Sel_Local_Text1.Text = PF.GetWording("window_reminder_sync_allfiles", True)

            Catch ex As Exception

            End Try

        ElseIf TabIndex = 3 Then '移除
            Try
                Label_Collaboration_Remove_Title.Text = PF.GetWording("", True)
                Label_Collaboration_Remove_Text.Text = PF.GetWording("window_collaboration_removed_confirm", True)

                CheckBox_Collaboration_Remove_Text.Text = PF.GetWording("check_box_dont_reminder", True)

            Catch ex As Exception

            End Try
        ElseIf TabIndex = 4 Then '密碼
            Try
                Label_Collaboration_Pwd_Title.Text = PF.GetWording("", True)
                Label_Collaboration_Pwd_Text.Text = PF.GetWording("window_collaboration_pwd", True)
                Label_Collaboration_Pwdl_Text.Text = PF.GetWording("Form_register_password", True)

            Catch ex As Exception

            End Try
        End If

    End Sub


    ''' <summary>
    ''' Returns True when the folder exists and directly contains at least one subfolder or file;
    ''' for example a folder holding only one empty subfolder gives True, and a missing path gives
    ''' False. Contents of subfolders are not examined.
    ''' </summary>
    Private Function FolderHadChild(ByVal LocalPath As String) As Boolean
        Dim HadChild As Boolean = False
        If Directory.Exists(LocalPath) Then
            If Directory.GetDirectories(LocalPath).Length > 0 Then HadChild = True
            If Directory.GetFiles(LocalPath).Length > 0 Then HadChild = True

        End If
        Return HadChild
    End Function


    Private Sub Button_Op_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Op_Back.Click


        ' Back closes with Cancel from the help and remove pages; from the list, folder and
        ' password pages it returns to the help page, which queries the server again.
        If TabControl_Collaboration.SelectedIndex = 0 Then '關閉
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        ElseIf TabControl_Collaboration.SelectedIndex = 1 Then

            LoadPageWording(0)
            TabControl_Collaboration.SelectedIndex = 0

        ElseIf TabControl_Collaboration.SelectedIndex = 2 Then

            LoadPageWording(0)
            TabControl_Collaboration.SelectedIndex = 0

        ElseIf TabControl_Collaboration.SelectedIndex = 3 Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()

        ElseIf TabControl_Collaboration.SelectedIndex = 4 Then
            LoadPageWording(0)
            TabControl_Collaboration.SelectedIndex = 0
        End If
    End Sub

    Private Sub Button_Op_Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Op_Next.Click
        If StartMode = "ADD" Then

            If TabControl_Collaboration.SelectedIndex = 0 Then '下一步，切換至選擇協同作業清單
                ' The list is rebuilt each time the help page is left, so selection indexes always
                ' refer to the latest server reply.
                LoadCollaborationToList()
                LoadPageWording(1)
                TabControl_Collaboration.SelectedIndex = 1
                Button_Op_Back.Enabled = True
                Button_Op_Next.Enabled = True

            ElseIf TabControl_Collaboration.SelectedIndex = 1 Then '//Collab--------資料夾 選擇清單
                ' Next does nothing until an entry with non-blank text is selected.
                If ListBox_Collaboration_Add.SelectedIndex < 0 Then
                    Exit Sub
                End If

                If Trim(CType(ListBox_Collaboration_Add.SelectedItem, String)) = "" Then
                    Exit Sub
                End If

                Dim isNeedPwd As Boolean = False

                ' A password-protected collaboration goes to the password page; otherwise the
                ' dialog closes with OK if LocalPath exists, or asks for a local folder.
                isNeedPwd = isCollaborationNeedPassword()

                If isNeedPwd Then

                    LoadPageWording(4)
                    TabControl_Collaboration.SelectedIndex = 4
                Else
                    If Directory.Exists(LocalPath) Then
                        CloseMe()
                    Else
                        '開啟選擇本地資料夾選單
                        TextBox_Sel_Local_Path.Text = LocalPath
                        LoadPageWording(2)
                        TabControl_Collaboration.SelectedIndex = 2
                    End If

                End If
            ElseIf TabControl_Collaboration.SelectedIndex = 2 Then
                ' Only an existing folder in the text box lets the wizard finish; otherwise the
                ' click is ignored.
                If Directory.Exists(TextBox_Sel_Local_Path.Text) Then
                    CloseMe()
                Else
                End If
            End If
        ElseIf StartMode = "ADD_LP" Then
            ' Same steps as ADD; the two modes differ only in the starting page chosen by the Load
            ' handler.
            If TabControl_Collaboration.SelectedIndex = 0 Then '下一步，切換至選擇協同作業清單
                LoadCollaborationToList()
                LoadPageWording(1)
                TabControl_Collaboration.SelectedIndex = 1
                Button_Op_Back.Enabled = True
                Button_Op_Next.Enabled = True

            ElseIf TabControl_Collaboration.SelectedIndex = 1 Then
                If ListBox_Collaboration_Add.SelectedIndex < 0 Then
                    Exit Sub
                End If

                If Trim(CType(ListBox_Collaboration_Add.SelectedItem, String)) = "" Then
                    Exit Sub
                End If

                Dim isNeedPwd As Boolean = False

                isNeedPwd = isCollaborationNeedPassword()

                If isNeedPwd Then
                    LoadPageWording(4)
                    TabControl_Collaboration.SelectedIndex = 4
                Else
                    If Directory.Exists(LocalPath) Then
                        CloseMe()
                    Else
                        '開啟選擇本地資料夾選單

                        TextBox_Sel_Local_Path.Text = LocalPath
                        LoadPageWording(2)
                        TabControl_Collaboration.SelectedIndex = 2

                    End If
                End If

            ElseIf TabControl_Collaboration.SelectedIndex = 2 Then
                If Directory.Exists(TextBox_Sel_Local_Path.Text) Then
                    CloseMe()
                Else
                End If


            End If

        ElseIf StartMode = "REMOVE" And CollaborationPath.Trim.Length > 0 Then '->移除限制->要有抓到工作資料夾路徑

            If TabControl_Collaboration.SelectedIndex = 3 Then
                ' Removal happens only from the confirmation page; the API result is not examined,
                ' and the dialog closes with OK afterwards.
                SAPI.API_rejectsharing(CollaborationEntryid)
                CloseMe()
            End If
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Function isCollaborationNeedPassword() As Boolean
        ' Needs a loaded list and a selected index of 0 or more, which the Next handler checks
        ' first; the flag is the ArrayList element at the list box's selected index, converted
        ' with CBool.
        Return CBool(Collaboration_Add_NeedPwd(ListBox_Collaboration_Add.SelectedIndex))
    End Function

    ''' <summary>
    ''' OK tells the caller a choice was made; any exception while closing is ignored.
    ''' </summary>
    Private Sub CloseMe()
        Try
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LoadCollaborationToList()
        ' Clearing the list box and all four ArrayLists first keeps reloads from appending
        ' duplicates and restarts every index at zero.
        ListBox_Collaboration_Add.Items.Clear()
        Collaboration_Add_ID.Clear()
        Collaboration_Add_UserID.Clear()
        Collaboration_Add_CoName.Clear()
        Collaboration_Add_NeedPwd.Clear()

        Dim obj As ServerAPI.listsharingfromothers_Return = SAPI.API_listsharingfromothers()
        Dim iSize As Integer
        If obj.ReturnState = "0" Then
            Try
                ' If reading the length throws, iSize keeps its default of 0 and nothing is added.
                iSize = obj.Collaboration.Length
            Catch ex As Exception

            End Try

            If iSize > 0 Then
                For ik As Integer = 0 To (iSize - 1)
                    ' Each Add has its own Try, so an exception on one field skips only that field
                    ' for that entry.
                    Try
                        ListBox_Collaboration_Add.Items.Add(obj.Collaboration(ik).rawentryname)
                    Catch ex As Exception

                    End Try

                    Try
                        Collaboration_Add_ID.Add(obj.Collaboration(ik).entryid)
                    Catch ex As Exception

                    End Try

                    Try
                        Collaboration_Add_UserID.Add(obj.Collaboration(ik).userid)
                    Catch ex As Exception

                    End Try

                    Try
                        Collaboration_Add_NeedPwd.Add(obj.Collaboration(ik).isPasswordNeeded)
                    Catch ex As Exception

                    End Try

                    Try
                        Collaboration_Add_CoName.Add(obj.Collaboration(ik).rawentryname)
                    Catch ex As Exception

                    End Try
                Next
            End If
        Else
        End If
    End Sub

    Private Sub Button__Sel_Local_Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button__Sel_Local_Browse.Click
        Dim speString As String = ""
        ' A cancelled dialog leaves speString empty, which fails the existence check below and
        ' ends the handler.
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            speString = FolderBrowserDialog1.SelectedPath
        End If

        If Not Directory.Exists(speString) Then
            Exit Sub
        End If

        ' Paths of three characters or fewer are refused; for example a drive root such as C:\ has
        ' length 3 and is rejected, while C:\a with length 4 passes.
        If Not speString.Length > 3 Then
            Exit Sub
        End If

        Dim folderok As Boolean = False

        Dim RuleSync As Boolean = False
        Dim RuleColla As Boolean = False

        Dim arl As PublicFunction.RuleType = PF.CheckPathRuleType(speString)
        If arl.isSync Then RuleSync = True
        If arl.isCollaboration Then RuleColla = True


        If RuleSync Then
            If Directory.Exists(speString) Then
                If PF.Backup_IsInRule(speString, False) Then
                    If PF.Backup_IsInExcludeRule(speString) Then
                    Else
                        folderok = True
                    End If
                End If
            End If
        Else
            If PF.Backup_IsInRule(speString, False) Then
                If PF.Backup_IsInExcludeRule(speString) Then
                Else
                    folderok = True
                End If
            End If
        End If

        ' The chosen path goes into the text box whatever the rule checks above found; the Next
        ' handler later accepts it only if the folder exists.
        TextBox_Sel_Local_Path.Text = speString

    End Sub
End Class
