Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>A browser session against the running site (WEBSUITE_URL), and its database (WEBSUITE_DB).</summary>
Public Class WebSession
    Implements IDisposable

    Public Shared ReadOnly BaseUrl As New Uri(Environment.GetEnvironmentVariable("WEBSUITE_URL"))
    Private ReadOnly _client As HttpClient
    Public Property LastUrl As Uri
    Public Property LastPage As String = ""
    Public Property LastStatus As HttpStatusCode

    ''' <param name="userAgent">A browser's name, for pages that render their client script only for a browser.</param>
    Public Sub New(Optional ByVal userAgent As String = "")
        _client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = False})
        If userAgent <> "" Then _client.DefaultRequestHeaders.UserAgent.ParseAdd(userAgent)
    End Sub

    ''' <summary>GET a page, following redirects; the final page is kept for the next post.</summary>
    Public Function [Get](ByVal url As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(If(LastUrl, BaseUrl), url)))
    End Function

    ''' <summary>Posts the last page's form back with its view state and the given fields.</summary>
    Public Function Post(ByVal ParamArray fields() As String) As String
        Dim lo_Form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(LastPage, "<input type=""hidden"" name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            lo_Form(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            lo_Form(fields(i)) = fields(i + 1)
        Next
        Dim lo_Request As New HttpRequestMessage(HttpMethod.Post, LastUrl) With {.Content = New FormUrlEncodedContent(lo_Form)}
        Return Send(lo_Request)
    End Function

    ''' <summary>Posts the last page's form as a browser does: every filled box, ticked box and chosen option, then the given fields.</summary>
    Public Function Submit(ByVal ParamArray fields() As String) As String
        Dim lo_Fields As New List(Of String)
        For Each m As Match In Regex.Matches(LastPage, "<input ([^>]*)>")
            Dim ls_Tag As String = m.Groups(1).Value
            Dim ls_Name As String = Regex.Match(ls_Tag, "name=""([^""]*)""").Groups(1).Value
            Dim ls_Type As String = Regex.Match(ls_Tag, "type=""([^""]*)""").Groups(1).Value
            Dim ls_Value As String = WebUtility.HtmlDecode(Regex.Match(ls_Tag, "value=""([^""]*)""").Groups(1).Value)
            If ls_Name = "" OrElse ls_Name.StartsWith("__") OrElse ls_Tag.Contains("disabled=") Then Continue For
            If ls_Type = "text" OrElse ((ls_Type = "checkbox" OrElse ls_Type = "radio") AndAlso ls_Tag.Contains("checked=")) Then
                lo_Fields.AddRange({ls_Name, If(ls_Type = "checkbox" AndAlso ls_Value = "", "on", ls_Value)})
            End If
        Next
        For Each m As Match In Regex.Matches(LastPage, "<textarea [^>]*name=""([^""]*)""[^>]*>\r?\n?([^<]*)</textarea>")
            lo_Fields.AddRange({m.Groups(1).Value, WebUtility.HtmlDecode(m.Groups(2).Value)})
        Next
        For Each m As Match In Regex.Matches(LastPage, "<select name=""([^""]*)""[^>]*>.*?</select>", RegexOptions.Singleline)
            Dim lo_Option As Match = Regex.Match(m.Value, "<option selected=""selected"" value=""([^""]*)""")
            If lo_Option.Success AndAlso Not m.Value.Contains("disabled=") Then lo_Fields.AddRange({m.Groups(1).Value, WebUtility.HtmlDecode(lo_Option.Groups(1).Value)})
        Next
        Return Post(lo_Fields.Concat(fields).ToArray())
    End Function

    ''' <summary>
    ''' A client callback of a control (as a TreeView expanding a node sends it, with the form's
    ''' fields): the answer's data, after the event validation it carries is put into the page, as
    ''' the browser's script does.
    ''' </summary>
    Public Function Callback(ByVal target As String, ByVal argument As String, ByVal ParamArray fields() As String) As String
        Dim lo_Page As String = LastPage
        Dim ls_Answer As String = Submit(New String() {"__CALLBACKID", target, "__CALLBACKPARAM", argument}.Concat(fields).ToArray())
        Dim li_Bar As Integer = ls_Answer.IndexOf("|"c)
        Dim li_Length As Integer = CInt(ls_Answer.Substring(0, li_Bar))
        LastPage = Regex.Replace(lo_Page, "(id=""__EVENTVALIDATION"" value="")[^""]*", "${1}" & ls_Answer.Substring(li_Bar + 1, li_Length))
        Return ls_Answer.Substring(li_Bar + 1 + li_Length)
    End Function

    ''' <summary>Posts the last page's form with a file, as a file input sends it.</summary>
    Public Function Upload(ByVal fileField As String, ByVal fileName As String, ByVal content As String, ByVal ParamArray fields() As String) As String
        Dim lo_Form As New MultipartFormDataContent()
        For Each m As Match In Regex.Matches(LastPage, "<input type=""hidden"" name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            lo_Form.Add(New StringContent(WebUtility.HtmlDecode(m.Groups(2).Value)), m.Groups(1).Value)
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            lo_Form.Add(New StringContent(fields(i + 1)), fields(i))
        Next
        lo_Form.Add(New ByteArrayContent(System.Text.Encoding.UTF8.GetBytes(content)), fileField, fileName)
        Return Send(New HttpRequestMessage(HttpMethod.Post, LastUrl) With {.Content = lo_Form})
    End Function

    ''' <summary>Clicks a LinkButton (a __doPostBack link).</summary>
    Public Function Click(ByVal linkId As String) As String
        Return Post("__EVENTTARGET", linkId, "__EVENTARGUMENT", "")
    End Function

    ''' <summary>Where the last response (before any redirect) sent the browser, or Nothing.</summary>
    Public Property RedirectedTo As Uri

    Private Function Send(ByVal request As HttpRequestMessage) As String
        RedirectedTo = Nothing
        ' A form sends the page it came from as its referrer, and keeps it through the redirects.
        Dim lo_Referrer As Uri = If(request.Method = HttpMethod.Post, LastUrl, Nothing)
        Do
            request.Headers.Referrer = lo_Referrer
            Dim lo_Response As HttpResponseMessage = _client.SendAsync(request).Result
            LastStatus = lo_Response.StatusCode
            If lo_Response.Headers.Location IsNot Nothing Then
                Dim lo_Next As New Uri(request.RequestUri, lo_Response.Headers.Location)
                If RedirectedTo Is Nothing Then RedirectedTo = lo_Next
                request = New HttpRequestMessage(HttpMethod.Get, lo_Next)
                Continue Do
            End If
            LastUrl = request.RequestUri
            LastPage = lo_Response.Content.ReadAsStringAsync().Result
            Return LastPage
        Loop
    End Function

    ''' <summary>The text of the element with this id (a Label renders as a span).</summary>
    Public Function Text(ByVal id As String) As String
        Dim m As Match = Regex.Match(LastPage, "id=""" & id & """[^>]*>([^<]*)<")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>
    ''' Brings the session to the state a successful login leaves: the login page's own steps after
    ''' the licence check (tests/TestLogin), then the main page, as after the login's redirect.
    ''' </summary>
    Public Sub LogIn(ByVal user As String, ByVal password As String, Optional ByVal handedOn As String = "")
        Dim ls_Result As String = [Get]("/Mobile/TestLogin.aspx?user=" & user & "&password=" & password & handedOn)
        If Not ls_Result.StartsWith("Logged in") Then Throw New InvalidOperationException(ls_Result)
    End Sub

    ''' <summary>LogIn with the firm's security switch on while the login reads it (tests that use it run alone).</summary>
    Public Sub LogInWithSecurityOn(ByVal user As String, ByVal password As String, Optional ByVal handedOn As String = "")
        Db.Execute("INSERT INTO BQSTable (ParamName, ParamValue, UserID) VALUES ('SECURITYON', '-1', '')")
        Try
            LogIn(user, password, handedOn)
        Finally
            Db.Execute("DELETE FROM BQSTable WHERE ParamName = 'SECURITYON'")
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _client.Dispose()
    End Sub
End Class

''' <summary>Direct access to the site's database, to set up and check data.</summary>
Public Module Db
    Public Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cn As New NpgsqlConnection(Environment.GetEnvironmentVariable("WEBSUITE_DB"))
            cn.Open()
            Using cmd As New NpgsqlCommand(sql, cn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>A web user with this ID and password (added once).</summary>
    Public Sub AddWebUser(ByVal user As String, ByVal password As String)
        Execute("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, EmpPassword, Status, IsSub) VALUES (@p0, @p0, 'Tester', @p1, 'Active', 0) ON CONFLICT DO NOTHING", user, password)
        Execute("INSERT INTO WebUsers (EmployeeID, Misc1) VALUES (@p0, '') ON CONFLICT DO NOTHING", user)
    End Sub
End Module

''' <summary>Values read out of a page the site sent.</summary>
Public Module PageText
    ''' <summary>The value of the page's text box of this name.</summary>
    Public Function Box(ByVal page As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(page, "<input[^>]*value=""([^""]*)""[^>]*name=""" & Regex.Escape(name) & """").Groups(1).Value)
    End Function
End Module
