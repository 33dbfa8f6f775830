Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Browser-like HTTP client for the running site: keeps cookies, follows redirects and posts a
''' page's form back with its hidden fields (__VIEWSTATE, __EVENTVALIDATION, ...).
''' </summary>
Public Class SiteClient
    ''' <summary>
    ''' SITE_URL overrides the site address. Get resolves paths against it, so a path with a leading
    ''' slash replaces any path part of the base.
    ''' </summary>
    Public Shared ReadOnly BaseUrl As New Uri(If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/"))
    Public Const DesktopBrowser As String = "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 5.1)"
    ''' <summary>
    ''' One cookie jar per client, attached to every request, so a client keeps its session across
    ''' Get, Post and Click.
    ''' </summary>
    Private ReadOnly cookies As New CookieContainer()
    Public UserAgent As String
    ''' <summary>
    ''' The source address for each connection this client opens. Tests change it so that a request
    ''' comes from another address.
    ''' </summary>
    Public LocalAddress As IPAddress = IPAddress.Loopback
    ''' <summary>
    ''' Html, Url and Status describe the last response and are overwritten by each Send. Post and
    ''' Click read the form from Html and resolve its action against Url.
    ''' </summary>
    Public Html As String
    Public Url As Uri
    Public Status As Integer

    ''' <summary>
    ''' Pass Nothing to send no User-Agent header at all.
    ''' </summary>
    Public Sub New(Optional ByVal userAgent As String = DesktopBrowser)
        Me.UserAgent = userAgent
    End Sub

    Public Function [Get](ByVal path As String) As String
        Return Send(Request(New Uri(BaseUrl, path), "GET"))
    End Function

    ''' <summary>Posts the current page's form as a browser does (hidden and text inputs, ticked boxes, selected options), overridden and extended by fields.</summary>
    Public Function Post(ByVal fields As IDictionary(Of String, String), Optional ByVal fileField As String = Nothing,
                         Optional ByVal fileName As String = Nothing, Optional ByVal fileText As String = Nothing) As String
        Dim all As New Dictionary(Of String, String)
        ' Collects named hidden and text inputs and ticked checkboxes. An input without a value
        ' attribute is sent as "on", as a browser does for a checkbox.
        For Each m As Match In Regex.Matches(Html, "<input ([^>]*)>")
            Dim type As String = Attribute(m.Value, "type")
            If (type = "hidden" OrElse type = "text" OrElse (type = "checkbox" AndAlso m.Value.Contains("checked"))) AndAlso Attribute(m.Value, "name") <> "" Then
                all(Attribute(m.Value, "name")) = WebUtility.HtmlDecode(If(Attribute(m.Value, "value"), "on"))
            End If
        Next
        ' Each select sends its marked option, or its first option when none is marked. The
        ' pattern needs name to be the select tag's first attribute.
        For Each m As Match In Regex.Matches(Html, "<select name=""([^""]+)""[\s\S]*?</select>")
            Dim selected As Match = Regex.Match(m.Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not selected.Success Then selected = Regex.Match(m.Value, "<option value=""([^""]*)""")
            If selected.Success Then all(m.Groups(1).Value) = WebUtility.HtmlDecode(selected.Groups(1).Value)
        Next
        ' Caller fields go in last, so they override any value read from the page.
        For Each kv In fields
            all(kv.Key) = kv.Value
        Next
        ' Uses the first form's action, HTML-decoded and resolved against the current URL. An
        ' empty action posts back to the current page.
        Dim action As String = WebUtility.HtmlDecode(Regex.Match(Html, "<form [^>]*action=""([^""]*)""").Groups(1).Value)
        Dim req As HttpWebRequest = Request(New Uri(Url, action), "POST")
        Dim body As Byte()
        If fileField Is Nothing Then
            req.ContentType = "application/x-www-form-urlencoded"
            body = Encoding.UTF8.GetBytes(String.Join("&", all.Select(Function(kv) Uri.EscapeDataString(kv.Key) & "=" & Uri.EscapeDataString(kv.Value))))
        Else
            ' The multipart body has one part per field, then the file part typed application/xml,
            ' closed by the boundary followed by --.
            Dim boundary As String = "----" & Guid.NewGuid().ToString("N")
            Dim sb As New StringBuilder()
            For Each kv In all
                sb.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & kv.Key & """" & vbCrLf & vbCrLf & kv.Value & vbCrLf)
            Next
            sb.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & fileField & """; filename=""" & fileName & """" & vbCrLf)
            sb.Append("Content-Type: application/xml" & vbCrLf & vbCrLf & fileText & vbCrLf & "--" & boundary & "--" & vbCrLf)
            req.ContentType = "multipart/form-data; boundary=" & boundary
            body = Encoding.UTF8.GetBytes(sb.ToString())
        End If
        Using s As Stream = req.GetRequestStream()
            s.Write(body, 0, body.Length)
        End Using
        Return Send(req)
    End Function

    ''' <summary>Posts the form as a click on the named button (an image button sends its x and y).</summary>
    Public Function Click(ByVal button As String, Optional ByVal fields As IDictionary(Of String, String) = Nothing) As String
        Dim all As New Dictionary(Of String, String)(If(fields, New Dictionary(Of String, String)))
        ' Button names go into the patterns unescaped, so they must be plain names. A button not
        ' found in the page is sent with an empty value.
        If Regex.IsMatch(Html, "<input [^>]*name=""" & button & """[^>]*type=""image""") Then
            all(button & ".x") = "1"
            all(button & ".y") = "1"
        Else
            all(button) = Regex.Match(Html, "name=""" & button & """ value=""([^""]*)""").Groups(1).Value
        End If
        Return Post(all)
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' The leading space stops a search for name from matching the end of a longer attribute
        ' name. A missing attribute gives Nothing.
        Dim m As Match = Regex.Match(tag, " " & name & "=""([^""]*)""")
        Return If(m.Success, m.Groups(1).Value, Nothing)
    End Function

    Private Function Request(ByVal target As Uri, ByVal method As String) As HttpWebRequest
        Dim req As HttpWebRequest = CType(WebRequest.Create(target), HttpWebRequest)
        req.Method = method
        req.CookieContainer = cookies
        req.UserAgent = UserAgent
        ' With KeepAlive off, every request opens its own connection, so the bind delegate runs
        ' each time. Copying the address into local fixes it at the value in force when the
        ' request was built.
        req.KeepAlive = False
        Dim local As IPAddress = LocalAddress
        req.ServicePoint.BindIPEndPointDelegate = Function(sp, remote, retries) New IPEndPoint(local, 0)
        Return req
    End Function

    Private Function Send(ByVal req As HttpWebRequest) As String
        Dim resp As HttpWebResponse
        Try
            ' Error statuses such as 404 arrive as a WebException with a response, and that
            ' response is read like any other. Failures with no response, such as a refused
            ' connection, still throw.
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using reader As New StreamReader(resp.GetResponseStream(), Encoding.UTF8)
            Status = CInt(resp.StatusCode)
            ' ResponseUri is the address after any redirects that were followed, which the routing
            ' assertions check.
            Url = resp.ResponseUri
            Html = reader.ReadToEnd()
        End Using
        resp.Close()
        Return Html
    End Function

    ''' <summary>The name of the quantity list beside a good's hidden ID in the current page.</summary>
    Public Function QttyList(ByVal goodID As Integer) As String
        ' Finds the hidden input whose value is exactly the good ID and swaps its hid_ prefix for
        ' cmbQtty_. For example, hid_7 with value 3 gives cmbQtty_7 for good 3. If the good is not
        ' on the page, the result is just cmbQtty_.
        Return "cmbQtty_" & Regex.Match(Html, "name=""hid_(\w+)"" value=""" & goodID & """").Groups(1).Value
    End Function

    ''' <summary>The value of a text input, or the selected value of a select list, in the current page.</summary>
    Public Function Value(ByVal name As String) As String
        Dim sel As Match = Regex.Match(Html, "<select name=""" & name & """[\s\S]*?</select>")
        ' Unlike Post, a select with no marked option yields an empty string here rather than its
        ' first option. For inputs, the name attribute must come before value.
        If sel.Success Then Return Regex.Match(sel.Value, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value
        Return Regex.Match(Html, "name=""" & name & """[^>]*value=""([^""]*)""").Groups(1).Value
    End Function
End Class

''' <summary>The laid-out site on this machine, its resources and its codes.</summary>
Public Class Site
    ''' <summary>
    ''' SITE_DIR overrides the site folder. Otherwise the folder is a site directory three levels
    ''' above the test binaries.
    ''' </summary>
    Public Shared ReadOnly Dir As String = If(Environment.GetEnvironmentVariable("SITE_DIR"),
        Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "site")))
    Private Shared ReadOnly random As New Random()

    Public Shared Function Bg(ByVal key As String) As String
        ' Resource texts in the bg-BG culture, which SystemSpySavesTheLanguage restores as the
        ' site's culture after its change.
        Return Resources.Resource.ResourceManager.GetString(key, New Globalization.CultureInfo("bg-BG"))
    End Function

    Public Shared Function ConfigFile(ByVal name As String) As String
        Return Path.Combine(Dir, "Config", name)
    End Function

    ''' <summary>Writes a code into Config/codes.log as GetNumber does, and has SystemSpy load it.</summary>
    Public Shared Function NewCode(ByVal table As Integer, ByVal partner As Integer, Optional ByVal day As Date = Nothing) As Integer
        ' Random.Next excludes its upper bound, so codes run from 10000 to 99998.
        Dim code As Integer = random.Next(10000, 99999)
        ' Nothing for a Date is its minimum value, so an omitted day means now.
        If day = Nothing Then day = Date.Now
        ' Writes one line per code: date, code, table, partner and 1, separated by spaces and
        ' ended by a line feed, as in "dd.MM.yyyy 12345 2 1 1".
        File.AppendAllText(ConfigFile("codes.log"), day.ToString("dd.MM.yyyy") & " " & code & " " & table & " " & partner & " 1" & vbLf)
        ' A fresh client loads codes.log through SystemSpy's load button, and only after that can
        ' other requests use the code.
        Dim spy As New SiteClient()
        spy.Get("SystemSpy.aspx")
        spy.Click("btnLoad")
        Return code
    End Function
End Class
