Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

'''<summary>
'''The running site (bash site.sh test starts it) as a browser uses it, and its PostgreSQL database.
'''</summary>
Public Class Site
    ''' <summary>
    ''' The site must already be listening here; the tests do not start it.
    ''' </summary>
    Public Const Url As String = "http://127.0.0.1:8080"
    ''' <summary>
    ''' Used as the default page, as the sign-in ReturnUrl and as the target of every Click.
    ''' </summary>
    Public Const PagePath As String = "/NS/PrecCatheterization.aspx?Pt_No=PT1001&IpNo=IP5001&DoCode=D001"
    ''' <summary>
    ''' Found once per run by searching upward from the test binaries' folder.
    ''' </summary>
    Public Shared ReadOnly Root As String = FindRoot(AppDomain.CurrentDomain.BaseDirectory)

    ''' <summary>
    ''' Each Site has its own client and cookie container, so each instance acts as a separate
    ''' browser session.
    ''' </summary>
    Private ReadOnly client As HttpClient

    '''<summary>A browser, signed in at the stand-in as user U01 of hospital H01 unless signIn is False.</summary>
    Public Sub New(Optional ByVal signIn As Boolean = True)
        ' Redirects are followed only for a signed-in browser, so after the sign-in post it lands
        ' back on PagePath. An unsigned browser sees the raw redirect.
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = signIn})
        If signIn Then
            ' The sign-in page is fetched first so that any hidden fields it renders are posted
            ' back along with the credentials.
            Dim login As String = "/stubs/Login.aspx?ReturnUrl=" + WebUtility.UrlEncode(PagePath)
            Dim form As Dictionary(Of String, String) = Fields(GetText(login))
            form("txtUserCode") = "U01"
            form("txtHoCode") = "H01"
            form("btnSignIn") = "Sign in"
            ' The response is discarded; what matters is the sign-in cookie kept in the container.
            Post(login, form)
        End If
    End Sub

    Public Function GetResponse(ByVal path As String) As HttpResponseMessage
        ' Blocks on the task synchronously; every call in these tests is sequential.
        Return client.GetAsync(Url + path).Result
    End Function

    Public Function GetText(ByVal path As String) As String
        Return GetResponse(path).Content.ReadAsStringAsync().Result
    End Function

    Public Function Post(ByVal path As String, ByVal form As Dictionary(Of String, String), Optional ByVal async As Boolean = False) As String
        ' Each key and value is URL-encoded and joined with "&", in the dictionary's enumeration
        ' order.
        Dim body As String = String.Join("&", form.Select(Function(f) WebUtility.UrlEncode(f.Key) + "=" + WebUtility.UrlEncode(f.Value)))
        Dim request As New HttpRequestMessage(HttpMethod.Post, Url + path) With {
            .Content = New StringContent(body, Encoding.UTF8, "application/x-www-form-urlencoded")}
        ' This header makes ASP.NET AJAX treat the post as a partial postback and reply with a
        ' delta.
        If async Then request.Headers.Add("X-MicrosoftAjax", "Delta=true")
        Return client.SendAsync(request).Result.Content.ReadAsStringAsync().Result
    End Function

    '''<summary>A full postback of the page's form as it stands in html, changed by change, sent by the button.</summary>
    Public Function Click(ByVal html As String, ByVal button As String, Optional ByVal change As Action(Of Dictionary(Of String, String)) = Nothing) As String
        ' Reads the form as the given HTML renders it, including hidden fields, so the next post
        ' carries that page's state.
        Dim form As Dictionary(Of String, String) = Fields(html)
        change?.Invoke(form)
        ' The button's name alone marks which control was clicked, so "1" serves as its value.
        form(button) = "1"
        ' Always posts to PagePath, including from the list and edit pages.
        Return Post(PagePath, form)
    End Function

    '''<summary>What a browser posts of a page: named inputs but buttons, ticked boxes only, and text areas.</summary>
    Public Shared Function Fields(ByVal html As String) As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        ' Only attributes written as name="value" are read, so a box counts as ticked only when
        ' written as checked="...". An attribute repeated within one tag makes ToDictionary throw.
        For Each input As Match In Regex.Matches(html, "<input ([^>]*)>")
            Dim attributes As Dictionary(Of String, String) = Regex.Matches(input.Groups(1).Value, "(\w+)=""([^""]*)""").Cast(Of Match)().
                ToDictionary(Function(m) m.Groups(1).Value, Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
            ' An input with no type defaults to text, as in a browser.
            Dim type As String = If(attributes.ContainsKey("type"), attributes("type"), "text")
            ' Buttons are skipped so that Click posts only the one it names.
            If Not attributes.ContainsKey("name") OrElse type = "submit" OrElse type = "image" Then Continue For
            If type = "checkbox" Then
                ' A ticked box posts "on" whatever its value attribute, and an unticked box is
                ' left out.
                If attributes.ContainsKey("checked") Then form(attributes("name")) = "on"
            Else
                ' A later input with the same name overwrites an earlier one.
                form(attributes("name")) = If(attributes.ContainsKey("value"), attributes("value"), "")
            End If
        Next
        For Each area As Match In Regex.Matches(html, "<textarea[^>]*name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            ' One leading newline is dropped, as browsers ignore the first newline after
            ' <textarea>.
            form(area.Groups(1).Value) = WebUtility.HtmlDecode(Regex.Replace(area.Groups(2).Value, "^\r?\n", ""))
        Next
        Return form
    End Function

    '''<summary>The inner HTML of the page's div with this id.</summary>
    Public Shared Function Div(ByVal html As String, ByVal id As String) As String
        ' Uses the first matching div and stops at the first closing </div>, so a nested div would
        ' cut the result short. Returns "" when there is no match.
        Return Regex.Match(html, "<div id=""" + id + """[^>]*>(.*?)</div>", RegexOptions.Singleline).Groups(1).Value.Trim()
    End Function

    ''' <summary>
    ''' Runs any SQL and returns the rows it yields, which are empty for DELETE and INSERT. The
    ''' adapter opens and closes the connection on each call.
    ''' </summary>
    Public Shared Function Query(ByVal sql As String) As DataTable
        Dim dt As New DataTable()
        Using con As New NpgsqlConnection(ConnectionString()), da As New NpgsqlDataAdapter(sql, con)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Public Shared Sub ClearRecords()
        ' Deletes the detail rows before the header rows, in one command.
        Query("DELETE FROM precath_investigation_detail; DELETE FROM precath_investigation")
    End Sub

    Private Shared Function ConnectionString() As String
        ' Uses the connection string named CAS from the site's own Web.config, so the tests read
        ' the same database the page writes. First throws if no entry has that name.
        Return XDocument.Load(Path.Combine(Root, "src", "Web.config")).Descendants("add").
            First(Function(e) CStr(e.Attribute("name")) = "CAS").Attribute("connectionString").Value
    End Function

    Private Shared Function FindRoot(ByVal folder As String) As String
        ' Climbs one folder at a time until it finds one that contains src/Web.config.
        Do Until File.Exists(Path.Combine(folder, "src", "Web.config"))
            ' Trimming the trailing separator first makes GetDirectoryName return the parent
            ' folder, not the same folder again.
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return folder
    End Function
End Class
