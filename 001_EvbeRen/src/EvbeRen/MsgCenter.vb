' Shows the notification center: messages fetched from the server are listed with unread ones
' first in bold, then read ones. The message list is kept in mqlist, and each row stores the
' message key in its third column so a click can find the message again. A click on a type 1
' message opens a MsgCenterMsg dialog; other messages open the matching folder under the
' collaboration path when collaboration is enabled. Either path then marks the message read on the
' server and removes the bold. The refresh button rebuilds the list.
Imports weldeBex
Imports System.Windows.Forms

Namespace EvbeRen
Public Class MsgCenter

    Private mqlist As ServerAPI.API_Message_queryList_Return
    ''' <summary>
    ''' Fetches messages again when the window closes, and the result is not used.
    ''' </summary>
    Private Sub MsgCenter_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        MsgCenter_getMsgFromServer(True)
    End Sub

    ''' <summary>
    ''' Errors anywhere in the sequence are logged, and the cursor is reset afterwards in either
    ''' case.
    ''' </summary>
    Private Sub MsgCenter_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        Try
            LoadFormWording()
            Try
                If System.IO.File.Exists(PF.PicResxPath & "App_Title.ico") Then
                    Dim icon1 = New System.Drawing.Icon(PF.PicResxPath & "App_Title.ico")
                    Me.Icon = icon1
                End If
            Catch ex As Exception
            End Try

            PF.ChangeFormControlsToSystemDefaultFont(Me)
            ChangeFormControlFontToSystemFortRateOrg(Me)
            ' Turning TopMost on and straight off brings the window to the front without keeping
            ' it above other windows.
            Me.TopMost = True
            Me.TopMost = False
            PF.ChangeFormLabelFontToSystemFort(Me)
            FormReSizeChangeItemSize()
            LoadMsgList()
        Catch ex As System.Exception
            Try
                PF.debugLog(PublicFunction.debugType.err, "MsgCenter Load Err:" & ex.Message)
            Catch ex1 As System.Exception
            End Try
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub LoadFormWording()
        Me.Text = PF.GetWording("notification_center", True)
        Me.Button_Reflash.Text = PF.GetWording("btn_refresh", True)
    End Sub

    Private Sub FormReSizeChangeItemSize()
    End Sub

    ''' <summary>
    ''' Rows are built in two passes over the same list so unread items come before read ones. Each
    ''' row's own text stays empty, SubItems(1) holds the message and SubItems(2) the key. Wording
    ''' placeholders are replaced literally: type 1 swaps \"%s\" for the quoted name, so a wording
    ''' of Comment on \"%s\" with fname a.txt reads Comment on "a.txt". Type 2 puts the owner in
    ''' %1$s and the quoted name in \"%2$s\". Any other type leaves the message empty.
    ''' </summary>
    Private Sub LoadMsgList()
        mqlist = MsgCenter_getMsgFromServer(True).MsgList

        ' Empties the list before refilling so refreshes do not duplicate rows.
        While Me.ListView_Msg.Items.Count > 0
            Me.ListView_Msg.Items.RemoveAt(0)
        End While

        If mqlist.Count > 0 Then
            For Each mitem As ServerAPI.API_Message_ListItemInfo In mqlist.ItemList
                If Not mitem.read Then
                    Dim lvitem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem()
                    Dim msg = ""
                    If mitem.type = 1 Then
                        If mitem.isFolder Then
                            msg = PF.GetWording("notification_folder_has_conment", True).Replace("\""%s\""", ControlChars.Quote & mitem.fname & ControlChars.Quote)
                        Else
                            msg = PF.GetWording("notification_file_has_conment", True).Replace("\""%s\""", ControlChars.Quote & mitem.fname & ControlChars.Quote)
                        End If
                    ElseIf mitem.type = 2 Then
                        If mitem.isFolder Then
                            msg = PF.GetWording("notification_folder_add_to_member", True).Replace("%1$s", mitem.owner).Replace("\""%2$s\""", ControlChars.Quote & mitem.fname & ControlChars.Quote)
                        Else
                            ' This file variant searches for "%1$s" with its surrounding quotes,
                            ' unlike the folder variant.
                            msg = PF.GetWording("notification_file_add_to_member", True).Replace("""%1$s""", mitem.owner).Replace("\""%2$s\""", ControlChars.Quote & mitem.fname & ControlChars.Quote)
                        End If
                    End If
                    lvitem.SubItems.Add(msg)
                    lvitem.SubItems.Add(mitem.key)
                    ' Bold marks the row as unread; MarkHadRead later resets it to a regular font.
                    lvitem.Font = New Font(lvitem.Font.FontFamily.Name, lvitem.Font.Size, Drawing.FontStyle.Bold)
                    ListView_Msg.Items.Add(lvitem)
                End If
            Next
            For Each mitem As ServerAPI.API_Message_ListItemInfo In mqlist.ItemList
                If mitem.read Then
                    Dim lvitem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem()
                    Dim msg = ""
                    If mitem.type = 1 Then
                        If mitem.isFolder Then
                            msg = PF.GetWording("notification_folder_has_conment", True).Replace("\""%s\""", ControlChars.Quote & mitem.fname & ControlChars.Quote)
                        Else
                            msg = PF.GetWording("notification_file_has_conment", True).Replace("\""%s\""", ControlChars.Quote & mitem.fname & ControlChars.Quote)
                        End If
                    ElseIf mitem.type = 2 Then
                        If mitem.isFolder Then
                            msg = PF.GetWording("notification_folder_add_to_member", True).Replace("%1$s", mitem.owner).Replace("\""%2$s\""", ControlChars.Quote & mitem.fname & ControlChars.Quote)
                        Else
                            msg = PF.GetWording("notification_file_add_to_member", True).Replace("""%1$s""", mitem.owner).Replace("\""%2$s\""", ControlChars.Quote & mitem.fname & ControlChars.Quote)
                        End If
                    End If
                    lvitem.SubItems.Add(msg)
                    lvitem.SubItems.Add(mitem.key)
                    ListView_Msg.Items.Add(lvitem)
                End If
            Next
        End If
    End Sub

    Private Sub ListView_Msg_Click(sender As Object, e As EventArgs) Handles ListView_Msg.Click
        listItemClick()
    End Sub

    Private Sub ListView_Msg_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView_Msg.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' With nothing selected, the index access throws and the key stays "", which then matches only
    ''' a message with an empty key. If several messages share the key, the last one in mqlist wins.
    ''' Type 1 goes to the dialog. Other types only act when collaboration is enabled, and then they
    ''' are marked read whether or not the folder exists.
    ''' </summary>
    Private Sub listItemClick()
        Dim selected_msg As New ServerAPI.API_Message_ListItemInfo
        selected_msg.fname = ""
        Dim isShowMsgBox = False
        Dim selected_item_key = ""
        Try
            selected_item_key = Me.ListView_Msg.SelectedItems(0).SubItems.Item(2).Text
        Catch ex As Exception

        End Try
        Try
            If mqlist.Count > 0 Then
                For Each mitem As ServerAPI.API_Message_ListItemInfo In mqlist.ItemList
                    If mitem.key = selected_item_key Then
                        selected_msg = mitem
                        If mitem.type = 1 Then
                            isShowMsgBox = True
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        If isShowMsgBox Then
            'Msg without sycn folder
            Dim msgCenterMsg As New MsgCenterMsg
            msgCenterMsg.mitem = selected_msg
            ' ShowDialog returns a DialogResult, which converts to True for any value other than
            ' None, so most ways of closing the dialog mark the message read.
            If msgCenterMsg.ShowDialog() Then
                MarkHadRead(selected_msg)
            End If
            msgCenterMsg.Dispose()
        Else
            If PF.GetPrivateClientCollaborationEnable Then
                'syncflder open
                Dim fpath = ""
                fpath = PF.Collaboration_MyCollaborationPath & selected_msg.fname
                'open folder
                Dim sDir As String = fpath
                If System.IO.Directory.Exists(sDir) Then
                    Try
                        If sDir.Length > 0 Then
                            System.IO.Directory.CreateDirectory(sDir)
                            Dim psInfo As New System.Diagnostics.ProcessStartInfo(sDir)
                            Try
                                psInfo.UseShellExecute = True
                                psInfo.Verb = "open"
                                System.Diagnostics.Process.Start(psInfo)
                            Catch ex As Exception

                            End Try
                            psInfo = Nothing
                        End If
                    Catch ex As Exception

                    End Try
                Else
                    MsgBox(PF.GetWording("notification_error_message1", True), MsgBoxStyle.OkOnly, Me.Text)
                End If
                MarkHadRead(selected_msg)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The server update and the font reset are wrapped separately, so the row is un-bolded even if
    ''' the server call throws, and nothing happens to the row when no item is selected.
    ''' </summary>
    Private Sub MarkHadRead(ByVal mitem As ServerAPI.API_Message_ListItemInfo)
        Try
            SAPI.API_Message_changeHadRead("", mitem, True)
        Catch ex As Exception

        End Try
        Try
            Dim lvitem = ListView_Msg.SelectedItems(0)
            lvitem.Font = New Font(lvitem.Font.FontFamily.Name, lvitem.Font.Size)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Disabling the button stops repeat clicks during the reload; it is re-enabled even when
    ''' loading fails, since the error is caught.
    ''' </summary>
    Private Sub Button_Reflash_Click(sender As Object, e As EventArgs) Handles Button_Reflash.Click
        Button_Reflash.Enabled = False
        Try
            LoadMsgList()
        Catch ex As Exception

        End Try
        Button_Reflash.Enabled = True
    End Sub

End Class
End Namespace
