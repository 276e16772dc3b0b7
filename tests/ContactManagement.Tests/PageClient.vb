''' <summary>
''' Drives the Contact Management page through nginx as the browser posts it: each post sends the
''' last response's inputs and selects, the session cookie and the values a test sets. Also reaches
''' the page's database, so that tests put in their own rows and check what a job writes.
''' </summary>
Public Class PageClient

    Public Shared ReadOnly PageUrl As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("WEB_PORT"), "8080") & "/FrontDesk/ContactManagement.aspx"
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})

    Public Property Html As String
    Public Property Response As HttpResponseMessage

    Public Sub New()
        Response = _client.GetAsync(PageUrl).Result
        Html = Response.Content.ReadAsStringAsync().Result
        Assert.Equal(HttpStatusCode.OK, Response.StatusCode)
    End Sub

    ''' <summary>
    ''' Posts the form back: __EVENTTARGET and __EVENTARGUMENT as __doPostBack sends them, the
    ''' form's current values, then the given name/value pairs over them.
    ''' </summary>
    Public Sub Post(ByVal eventTarget As String, ByVal eventArgument As String, ParamArray values() As String)
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim type As String = Attribute(input.Value, "type")
            If type <> "button" AndAlso type <> "submit" AndAlso type <> "image" AndAlso Attribute(input.Value, "name") IsNot Nothing Then
                form(Attribute(input.Value, "name")) = If(Attribute(input.Value, "value"), "")
            End If
        Next
        For Each sel As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim options As MatchCollection = Regex.Matches(sel.Groups(2).Value, "<option\b[^>]*>")
            If options.Count > 0 Then
                Dim chosen As Match = options.Cast(Of Match).FirstOrDefault(Function(o) o.Value.Contains("selected"))
                form(Attribute(sel.Groups(1).Value, "name")) = Attribute(If(chosen, options(0)).Value, "value")
            End If
        Next
        form("__EVENTTARGET") = eventTarget
        form("__EVENTARGUMENT") = eventArgument
        For i As Integer = 0 To values.Length - 1 Step 2
            form(values(i)) = values(i + 1)
        Next
        Response = _client.PostAsync(PageUrl, New FormUrlEncodedContent(form)).Result
        Html = Response.Content.ReadAsStringAsync().Result
        Assert.Equal(HttpStatusCode.OK, Response.StatusCode)
    End Sub

    ''' <summary>The messages that the handlers' ShowError scripts show, as "Kind: message".</summary>
    Public ReadOnly Property Messages As List(Of String)
        Get
            Return Regex.Matches(Html, "ShowError\('(\w+)','([^']*)'\)").Cast(Of Match).Select(Function(m) m.Groups(1).Value & ": " & m.Groups(2).Value).ToList()
        End Get
    End Property

    ''' <summary>The contact codes of the rows the grid shows, in order.</summary>
    Public ReadOnly Property GridCodes As List(Of Integer)
        Get
            Return Regex.Matches(Html, "<input[^>]*name=""grdContacts\$\w+\$hidcno""[^>]*>").Cast(Of Match).Select(Function(m) CInt(Attribute(m.Value, "value"))).ToList()
        End Get
    End Property

    ''' <summary>The value of the input with this id, or the selected option of the select.</summary>
    Public Function Value(ByVal id As String) As String
        Dim input As Match = Regex.Match(Html, "<input\b[^>]*\bid=""" & id & """[^>]*>")
        If input.Success Then Return If(Attribute(input.Value, "value"), "")
        Dim selected As Match = Regex.Match(Html, "<select\b[^>]*\bid=""" & id & """[^>]*>.*?<option\b[^>]*selected[^>]*>", RegexOptions.Singleline)
        Return If(selected.Success, Attribute(Regex.Match(selected.Value, "<option\b[^>]*selected[^>]*>$").Value, "value"), Nothing)
    End Function

    ''' <summary>The option texts of the select with this id.</summary>
    Public Function Options(ByVal id As String) As List(Of String)
        Dim sel As Match = Regex.Match(Html, "<select\b[^>]*\bid=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline)
        Return Regex.Matches(sel.Groups(1).Value, "<option\b[^>]*>([^<]*)</option>").Cast(Of Match).Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToList()
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>A mark in upper case, unique to one test, for the names it puts in.</summary>
    Public Shared Function Mark() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper()
    End Function

    ''' <summary>Runs SQL on the page's database, @p0, @p1 … being the values; returns the first column of the first row.</summary>
    Public Shared Function Sql(ByVal text As String, ParamArray values() As Object) As Object
        Dim config As XElement = XElement.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "src", "Web.config"))
        Using connection As New NpgsqlConnection(config...<add>.First(Function(a) a.@name = "ContactManagement").@connectionString)
            connection.Open()
            Using command As New NpgsqlCommand(text, connection)
                For i As Integer = 0 To values.Length - 1
                    command.Parameters.AddWithValue("p" & i, values(i))
                Next
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Puts in a contact group; returns its code.</summary>
    Public Shared Function AddGroup(ByVal name As String, ByVal status As String) As Integer
        Return CInt(Sql("INSERT INTO CONTACT_GROUPS (CGC_DESC, CGC_STATUS) VALUES (@p0, @p1) RETURNING CGN_CODE", name, status))
    End Function

    ''' <summary>Puts in a contact; returns its code.</summary>
    Public Shared Function AddContact(ByVal group As Integer, ByVal name As String, ByVal location As String, ByVal status As String) As Integer
        Return CInt(Sql("INSERT INTO CONTACTS (CGN_CODE, COC_NAME, COC_CONTACTPERSON, COC_PHONE, COC_MOBILE, COC_EMAIL, COC_LOCATION, COC_ADDRESS, COC_ALTCONTACT, COC_STATUS)" &
            " VALUES (@p0, @p1, 'PERSON', '0441234567', '9876543210', 'a@b.com', @p2, 'ADDRESS', 'ALT', @p3) RETURNING CON_CODE", group, name, location, status))
    End Function

End Class
