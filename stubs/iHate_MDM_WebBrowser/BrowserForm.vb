' Stand-in for the in-house WebView2 browser dialog (iHate_MDM_WebBrowser) that the sign-in form
' opens for SAML. WebView2 is not to be had here, so this dialog is a plain HTTP client: it opens
' the URL (following redirects and keeping cookies), posts on any page that holds only a form of
' hidden fields (as a browser's auto-submit would), and ends at the page carrying the hidden
' "tokenInfo" input, whose base64url value is the request token. It runs no script and shows no
' page; the sign-in server it talks to decides everything.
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

    Private Const MaxPages As Integer = 10
    Private ReadOnly StartUrl As String
    Private ReadOnly Label_Url As New Label
    Public Result As BrowserFrom_return

    Public Sub New(ByVal url As String, ByVal type As ShowUrlType)
        StartUrl = url
        Result.status = "1"
        Result.ReturnData = ""
        Size = New Size(480, 120)
        StartPosition = FormStartPosition.CenterParent
        Label_Url.Dock = DockStyle.Fill
        Label_Url.TextAlign = ContentAlignment.MiddleCenter
        Label_Url.Text = url
        Controls.Add(Label_Url)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        Dim worker As New Thread(Sub()
                                     Dim r = Browse(StartUrl)
                                     BeginInvoke(New Action(Sub()
                                                                Result = r
                                                                Close()
                                                            End Sub))
                                 End Sub)
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>Follows the sign-in pages from url until one carries the token.</summary>
    Public Shared Function Browse(ByVal url As String) As BrowserFrom_return
        Dim r As New BrowserFrom_return With {.status = "1", .ReturnData = ""}
        Dim cookies As New CookieContainer
        Dim postData As String = Nothing
        Try
            For i As Integer = 1 To MaxPages
                Dim page As String = Fetch(url, postData, cookies)
                Dim token As Match = Regex.Match(page, "<input[^>]*name=""tokenInfo""[^>]*value=""([^""]*)""", RegexOptions.IgnoreCase)
                If token.Success Then
                    r.ReturnData = FromBase64Url(token.Groups(1).Value)
                    r.status = "0"
                    Exit For
                End If
                Dim form As Match = Regex.Match(page, "<form[^>]*action=""([^""]*)""[^>]*>(.*?)</form>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If Not form.Success OrElse Regex.IsMatch(form.Groups(2).Value, "<input(?![^>]*type=""(hidden|submit)"")[^>]*>", RegexOptions.IgnoreCase) Then Exit For
                Dim fields As New List(Of String)
                For Each field As Match In Regex.Matches(form.Groups(2).Value, "<input[^>]*type=""hidden""[^>]*name=""([^""]*)""[^>]*value=""([^""]*)""", RegexOptions.IgnoreCase)
                    fields.Add(Uri.EscapeDataString(WebUtility.HtmlDecode(field.Groups(1).Value)) & "=" & Uri.EscapeDataString(WebUtility.HtmlDecode(field.Groups(2).Value)))
                Next
                url = New Uri(New Uri(url), WebUtility.HtmlDecode(form.Groups(1).Value)).AbsoluteUri
                postData = String.Join("&", fields)
            Next
        Catch ex As Exception
            r.status = "1"
        End Try
        Return r
    End Function

    Private Shared Function Fetch(ByVal url As String, ByVal postData As String, ByVal cookies As CookieContainer) As String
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
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>The token travels base64url-encoded; it is ASCII once decoded.</summary>
    Private Shared Function FromBase64Url(ByVal s As String) As String
        Dim b64 As String = s.Replace("_"c, "/"c).Replace("-"c, "+"c)
        b64 &= New String("="c, (4 - b64.Length Mod 4) Mod 4)
        Return Encoding.ASCII.GetString(Convert.FromBase64String(b64))
    End Function

End Class
