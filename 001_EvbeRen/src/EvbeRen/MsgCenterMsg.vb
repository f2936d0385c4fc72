' Fills a message list with the comments returned for one message item and lets the user copy a
' comment's text. On load, the form sets its wording, icon and fonts, then fetches the comments
' for mitem and shows one row per comment, with columns for author, text and formatted time. mitem
' must be set before the form loads, because LoadMsgList passes it to the server query.
Imports System.Text

Namespace EvbeRen
Public Class MsgCenterMsg

    ''' <summary>
    ''' Message item whose comments are shown. The caller assigns it before the form loads.
    ''' </summary>
    Public mitem As weldeBex.ServerAPI.API_Message_ListItemInfo
    Dim mqlist As weldeBex.ServerAPI.API_Message_EntryComment_Return


    Private Sub MsgCenter_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor

        ' Any failure during load is logged and swallowed, so the form still opens and the cursor
        ' is always reset afterwards.
        Try
            LoadFormWording()

            Try
                If IO.File.Exists(PF.PicResxPath & "App_Title.ico") Then
                    Dim aIcon As Icon = New Icon(PF.PicResxPath & "App_Title.ico")
                    Me.Icon = aIcon
                End If
            Catch ex As Exception

            End Try


            PF.ChangeFormControlsToSystemDefaultFont(Me)
            Dim CtlRateSize As New SizeF(1, PF.GetOperatingSystemFontRate)
            PF.ChangeFormControlsToSystemDefaultFont(Me)

            ChangeFormControlFontToSystemFortRateOrg(Me)
            ' Turning TopMost on and then off brings the form in front of other windows without
            ' keeping it pinned on top.
            Me.TopMost = True
            Me.TopMost = False

            PF.ChangeFormLabelFontToSystemFort(Me)

            FormReSizeChangeItemSize()

            LoadMsgList()

        Catch ex As Exception
            Try
                PF.debugLog(weldeBex.PublicFunction.debugType.Err, "MsgCenter Load Err:" & ex.Message)
            Catch ex2 As Exception

            End Try
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub LoadFormWording()
        ListView_Msg.Columns(0).Text = PF.GetWording("notification_message_from", True)
        ListView_Msg.Columns(1).Text = PF.GetWording("notification_message_content", True)
        ListView_Msg.Columns(2).Text = PF.GetWording("notification_message_time", True)
        Button_Copy.Text = PF.GetWording("Button_Copy", True)

    End Sub
    Private Sub FormReSizeChangeItemSize()

    End Sub

    Private Sub MarkHadRead()
        Try

            SAPI.API_Message_changeHadRead("", mitem, True)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LoadMsgList()
        ' Also feeds the ListView, so its columns follow the item order of ItemList.
        mqlist = MsgCenter_getFileMsgFromServer(mitem, True).MsgList


        ' Removes rows one at a time from index 0 until the list is empty, before refilling it.
        While ListView_Msg.Items.Count > 0
            ListView_Msg.Items.RemoveAt(0)
        End While

        ' Rows are added only when Count is positive, so an empty result leaves the list blank.
        If mqlist.Count > 0 Then
            For Each qitem As weldeBex.ServerAPI.API_Message_CommentItemInfo In mqlist.ItemList
                Dim lvitem1 As New ListViewItem(qitem.author)
                lvitem1.SubItems.Add(qitem.msg)
                lvitem1.SubItems.Add(getTimeStringFromdatetime(qitem.datetime))
                ListView_Msg.Items.Add(lvitem1)
            Next

        End If


    End Sub


    ''' <summary>
    ''' Turns a compact string laid out as yyyyMMddHHmm into "yyyy/MM/dd HH:mm". Input that is too
    ''' short stops at the first failing Substring and returns the text built so far. For example,
    ''' an 8-character string gives "yyyy/MM/dd " with a trailing space, and Nothing gives an empty
    ''' string.
    ''' </summary>
    Private Function getTimeStringFromdatetime(indatetime As String)
        Dim sb As New StringBuilder

        Try
            sb.Append(indatetime.Substring(0, 4))
            sb.Append("/")
            sb.Append(indatetime.Substring(4, 2))
            sb.Append("/")
            sb.Append(indatetime.Substring(6, 2))

            sb.Append(" ")
            sb.Append(indatetime.Substring(8, 2))
            sb.Append(":")
            sb.Append(indatetime.Substring(10, 2))
        Catch ex As Exception

        End Try
        Return sb.ToString
    End Function

    Private Sub Button_Copy_Click(sender As Object, e As EventArgs) Handles Button_Copy.Click
        Try
            ' Copies the content column of the first selected row. With no selection,
            ' SelectedItems(0) throws, the error is swallowed and the clipboard is left unchanged.
            My.Computer.Clipboard.SetText(ListView_Msg.SelectedItems(0).SubItems(1).Text)
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
'https://stackoverflow.com/questions/27118312/copy-listview-item-to-clipboard-vb
