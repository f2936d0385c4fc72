' Stand-in for the in-house WebView2 browser dialog (iHate_MDM_WebBrowser) that the sign-in form
' opens for SAML. WebView2 is not to be had here, so this dialog is a plain HTTP client: it opens
' the URL (following redirects and keeping cookies), posts on any page that holds only a form of
' hidden fields (as a browser's auto-submit would), shows the text and input fields of a form that
' asks the user for something (the identity provider's sign-in) and posts what is typed there, and
' ends at the page carrying the hidden "tokenInfo" input, whose base64url value is the request
' token. It runs no script; the sign-in server it talks to decides everything.
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>What the browser dialog ends with: status "0" and the request token, or "1".</summary>
Public Structure BrowserFrom_return
    Public status As String
    Public ReturnData As String
End Structure

Public Module BrowserModule

    ''' <summary>Whether the browser can be shown. This stand-in needs no runtime, so it always can.</summary>
    Public Function IsWebview2RuntimeInstall() As Boolean
        Return True
    End Function

    Public Function ShowBrowserFrom(ByVal icon As Icon, ByVal title As String, ByVal url As String, ByVal type As BrowserForm.ShowUrlType) As BrowserFrom_return
        Using f As New BrowserForm(url, type)
            If icon IsNot Nothing Then f.Icon = icon
            f.Text = title
            f.ShowDialog()
            Return f.Result
        End Using
    End Function

End Module

Public Class BrowserForm
    Inherits Form

    Public Enum ShowUrlType
        SAML
    End Enum

    ''' <summary>A page as the browser ended on it: its address and HTML, and the token when it carries one.</summary>
    Public Class Page
        Public Url As String
        Public Html As String
        Public Token As String
    End Class

    Private Const MaxPages As Integer = 10
    Private ReadOnly StartUrl As String
    Private ReadOnly Cookies As New CookieContainer
    Private ReadOnly Label_Page As New Label
    Private ReadOnly Panel_Fields As New FlowLayoutPanel
    Private ReadOnly Button_Submit As New Button
    Private ReadOnly Boxes As New List(Of KeyValuePair(Of String, TextBox))
    Private ReadOnly Hidden As New List(Of String)
    Private ActionUrl As String
    Public Result As BrowserFrom_return

    Public Sub New(ByVal url As String, ByVal type As ShowUrlType)
        StartUrl = url
        Result.status = "1"
        Result.ReturnData = ""
        Size = New Size(480, 260)
        StartPosition = FormStartPosition.CenterParent
        Label_Page.Dock = DockStyle.Top
        Label_Page.Height = 60
        Label_Page.Text = url
        Panel_Fields.Dock = DockStyle.Fill
        Button_Submit.Dock = DockStyle.Bottom
        Button_Submit.Text = "Submit"
        Button_Submit.Visible = False
        AcceptButton = Button_Submit
        AddHandler Button_Submit.Click, AddressOf Submit
        Controls.Add(Panel_Fields)
        Controls.Add(Button_Submit)
        Controls.Add(Label_Page)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        Go(StartUrl, Nothing)
    End Sub

    ''' <summary>Browses from url off the window's thread, then shows where it ended.</summary>
    Private Sub Go(ByVal url As String, ByVal postData As String)
        Button_Submit.Enabled = False
        Dim worker As New Thread(Sub()
                                     Dim p As Page = Nothing
                                     Try
                                         p = Browse(url, postData, Cookies)
                                     Catch ex As Exception
                                     End Try
                                     BeginInvoke(New Action(Sub() ShowPage(p)))
                                 End Sub)
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>
    ''' Ends with the token (status "0"); otherwise shows the page's text and its form's input fields
    ''' for the user. A page that could not be fetched ends the dialog; closing it ends with "1".
    ''' </summary>
    Private Sub ShowPage(ByVal p As Page)
        If p Is Nothing OrElse p.Token IsNot Nothing Then
            If p IsNot Nothing Then
                Result.status = "0"
                Result.ReturnData = p.Token
            End If
            Close()
            Return
        End If
        Panel_Fields.Controls.Clear()
        Boxes.Clear()
        Hidden.Clear()
        Dim form As Match = FormOf(p.Html)
        Label_Page.Text = TextOf(If(form.Success, p.Html.Substring(0, form.Index), p.Html))
        Button_Submit.Visible = form.Success
        If Not form.Success Then Return
        ActionUrl = New Uri(New Uri(p.Url), Attr(form.Groups(1).Value, "action")).AbsoluteUri
        For Each input As Match In Regex.Matches(form.Groups(2).Value, "([^<>]*)<input([^>]*)>", RegexOptions.IgnoreCase)
            Dim attrs As String = input.Groups(2).Value
            Dim kind As String = Attr(attrs, "type").ToLowerInvariant()
            Dim name As String = Attr(attrs, "name")
            If kind = "hidden" Then
                Hidden.Add(Field(name, Attr(attrs, "value")))
            ElseIf kind = "submit" Then
                If Attr(attrs, "value") <> "" Then Button_Submit.Text = Attr(attrs, "value")
            ElseIf name <> "" Then
                Dim caption As String = TextOf(input.Groups(1).Value)
                Panel_Fields.Controls.Add(New Label With {.Text = If(caption = "", name, caption), .Width = 120})
                Dim box As New TextBox With {.Width = 300, .Text = Attr(attrs, "value"), .UseSystemPasswordChar = (kind = "password")}
                Panel_Fields.Controls.Add(box)
                Boxes.Add(New KeyValuePair(Of String, TextBox)(name, box))
            End If
        Next
        Button_Submit.Enabled = True
        If Boxes.Count > 0 Then Boxes(0).Value.Focus()
    End Sub

    ''' <summary>Posts the form: its hidden fields and what was typed into the others.</summary>
    Private Sub Submit(ByVal sender As Object, ByVal e As EventArgs)
        Dim fields As New List(Of String)(Hidden)
        For Each b In Boxes
            fields.Add(Field(b.Key, b.Value.Text))
        Next
        Go(ActionUrl, String.Join("&", fields))
    End Sub

    ''' <summary>
    ''' Follows the pages from url (posting postData there when given) until one carries the token
    ''' or holds a form that asks the user for input; a form of hidden fields alone is posted at once.
    ''' </summary>
    Public Shared Function Browse(ByVal url As String, ByVal postData As String, ByVal cookies As CookieContainer) As Page
        Dim p As Page = Nothing
        For i As Integer = 1 To MaxPages
            p = Fetch(url, postData, cookies)
            Dim token As Match = Regex.Match(p.Html, "<input[^>]*name=""tokenInfo""[^>]*value=""([^""]*)""", RegexOptions.IgnoreCase)
            If token.Success Then
                p.Token = FromBase64Url(token.Groups(1).Value)
                Exit For
            End If
            Dim form As Match = FormOf(p.Html)
            If Not form.Success OrElse Regex.IsMatch(form.Groups(2).Value, "<input(?![^>]*type=""(hidden|submit)"")[^>]*>", RegexOptions.IgnoreCase) Then Exit For
            Dim fields As New List(Of String)
            For Each hiddenField As Match In Regex.Matches(form.Groups(2).Value, "<input[^>]*type=""hidden""[^>]*name=""([^""]*)""[^>]*value=""([^""]*)""", RegexOptions.IgnoreCase)
                fields.Add(Field(WebUtility.HtmlDecode(hiddenField.Groups(1).Value), WebUtility.HtmlDecode(hiddenField.Groups(2).Value)))
            Next
            url = New Uri(New Uri(p.Url), Attr(form.Groups(1).Value, "action")).AbsoluteUri
            postData = String.Join("&", fields)
        Next
        Return p
    End Function

    ''' <summary>The first form of the page: group 1 its attributes, group 2 its content.</summary>
    Private Shared Function FormOf(ByVal html As String) As Match
        Return Regex.Match(html, "<form([^>]*)>(.*?)</form>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    End Function

    ''' <summary>The value of a tag's attribute, "" when absent (a form without action posts to its own page).</summary>
    Private Shared Function Attr(ByVal attrs As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(attrs, "\b" & name & "\s*=\s*""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), "")
    End Function

    Private Shared Function Field(ByVal name As String, ByVal value As String) As String
        Return Uri.EscapeDataString(name) & "=" & Uri.EscapeDataString(value)
    End Function

    ''' <summary>The readable text of a piece of HTML, without its head.</summary>
    Private Shared Function TextOf(ByVal html As String) As String
        Dim t As String = Regex.Replace(html, "<head.*?</head>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        t = Regex.Replace(Regex.Replace(t, "<[^>]+>", " "), "\s+", " ")
        Return WebUtility.HtmlDecode(t).Trim()
    End Function

    Private Shared Function Fetch(ByVal url As String, ByVal postData As String, ByVal cookies As CookieContainer) As Page
        Dim req = CType(WebRequest.Create(url), HttpWebRequest)
        req.CookieContainer = cookies
        req.AllowAutoRedirect = True
        If postData IsNot Nothing Then
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            Dim body = Encoding.UTF8.GetBytes(postData)
            Using s = req.GetRequestStream()
                s.Write(body, 0, body.Length)
            End Using
        End If
        Using resp = req.GetResponse(), reader As New StreamReader(resp.GetResponseStream())
            Return New Page With {.Url = resp.ResponseUri.AbsoluteUri, .Html = reader.ReadToEnd()}
        End Using
    End Function

    ''' <summary>The token travels base64url-encoded; it is ASCII once decoded.</summary>
    Private Shared Function FromBase64Url(ByVal s As String) As String
        Dim b64 As String = s.Replace("_"c, "/"c).Replace("-"c, "+"c)
        b64 &= New String("="c, (4 - b64.Length Mod 4) Mod 4)
        Return Encoding.ASCII.GetString(Convert.FromBase64String(b64))
    End Function

End Class
