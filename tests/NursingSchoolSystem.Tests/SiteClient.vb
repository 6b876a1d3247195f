Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports MySqlConnector
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the started site as a browser does: it keeps cookies, follows redirects and posts a
''' page's form back with its hidden fields, current values and the clicked button.
''' </summary>
Public Class SiteClient
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("NSS_URL"), "http://127.0.0.1:8080/")

    Private ReadOnly http As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Public Property Html As String = ""
    Public Property Url As Uri

    Public Function [Get](path As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(New Uri(BaseUrl), path)))
    End Function

    ''' <summary>Clicks the submit button whose ID is given, after setting fields by control ID.</summary>
    Public Function Click(buttonId As String, Optional fields As Object = Nothing, Optional fileName As String = Nothing, Optional file As Byte() = Nothing) As String
        Dim form = FormFields(fields)
        Dim name = NameOf_(buttonId)
        form(name) = Regex.Match(Html, "name=""" & Regex.Escape(name) & """[^>]*value=""([^""]*)""").Groups(1).Value
        If fileName Is Nothing Then Return Post(form)
        Dim content As New MultipartFormDataContent()
        For Each field In form
            content.Add(New StringContent(field.Value), field.Key)
        Next
        content.Add(New ByteArrayContent(file), NameOf_("fuExcel"), fileName)
        Return Post(form, content)
    End Function

    ''' <summary>Raises a postback event, as __doPostBack does for a link or a grid command.</summary>
    Public Function PostBack(target As String, argument As String, Optional fields As Object = Nothing) As String
        Dim form = FormFields(fields)
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        Return Post(form)
    End Function

    Private Function Post(form As Dictionary(Of String, String), Optional content As HttpContent = Nothing) As String
        Dim action = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Return Send(New HttpRequestMessage(HttpMethod.Post, New Uri(Url, action)) With {.Content = If(content, New FormUrlEncodedContent(form))})
    End Function

    Public Function Send(request As HttpRequestMessage) As String
        Dim response = http.SendAsync(request).Result
        Html = response.Content.ReadAsStringAsync().Result
        Url = response.RequestMessage.RequestUri
        Assert.True(response.IsSuccessStatusCode, $"{CInt(response.StatusCode)} at {Url}: {Html}")
        Return Html
    End Function

    ''' <summary>Clicks the link with the given text (Edit, Update, Delete, ...) in the first grid row that shows rowText and has one.</summary>
    Public Function Command(rowText As String, name As String, Optional fields As Object = Nothing) As String
        For Each row As Match In Regex.Matches(Html, "<tr.*?</tr>", RegexOptions.Singleline)
            Dim link = Regex.Match(WebUtility.HtmlDecode(row.Value), "__doPostBack\('([^']*)','([^']*)'\)""[^>]*>" & name & "<")
            If row.Value.Contains(rowText) AndAlso link.Success Then Return PostBack(link.Groups(1).Value, link.Groups(2).Value, fields)
        Next
        Throw New Xunit.Sdk.XunitException($"No {name} in a row of {rowText}")
    End Function

    ''' <summary>The form's name for a control ID (a content page's names end in $ID).</summary>
    Public Function NameOf_(id As String) As String
        Dim m = Regex.Match(Html, "name=""([^""]*\$)?" & Regex.Escape(id) & """")
        Assert.True(m.Success, "No control " & id)
        Return m.Value.Substring(6, m.Value.Length - 7)
    End Function

    ''' <summary>What the browser would post: inputs, checked boxes and selected options, then the given values.</summary>
    Public Function FormFields(Optional fields As Object = Nothing) As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim type = Attr(input.Value, "type")
            If type = "submit" OrElse type = "file" OrElse ((type = "checkbox" OrElse type = "radio") AndAlso Not input.Value.Contains("checked")) Then Continue For
            If Attr(input.Value, "name") <> "" Then form(Attr(input.Value, "name")) = If(type = "checkbox", "on", Attr(input.Value, "value"))
        Next
        For Each sel As Match In Regex.Matches(Html, "<select\b[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim opts = Regex.Matches(sel.Groups(2).Value, "<option[^>]*>")
            Dim chosen = opts.Cast(Of Match)().FirstOrDefault(Function(o) o.Value.Contains("selected"))
            If chosen IsNot Nothing OrElse opts.Count > 0 Then form(sel.Groups(1).Value) = Attr(If(chosen, opts(0)).Value, "value")
        Next
        If fields IsNot Nothing Then
            For Each p In fields.GetType().GetProperties()
                Dim value = p.GetValue(fields)
                If value Is Nothing Then form.Remove(NameOf_(p.Name)) Else form(NameOf_(p.Name)) = value.ToString()
            Next
        End If
        Return form
    End Function

    ''' <summary>The value of a select's option by its text, for choosing it.</summary>
    Public Function OptionValue(selectId As String, text As String) As String
        Dim sel = Regex.Match(Html, "<select\b[^>]*name=""[^""]*" & Regex.Escape(selectId) & """[^>]*>(.*?)</select>", RegexOptions.Singleline)
        Return Regex.Match(sel.Groups(1).Value, "value=""([^""]*)"">" & Regex.Escape(text) & "<").Groups(1).Value
    End Function

    ''' <summary>The text of the element with the given control ID.</summary>
    Public Function Text(id As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Html, "id=""([^""]*_)?" & Regex.Escape(id) & """[^>]*>([^<]*)<").Groups(2).Value)
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\b" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    Public Function SignIn(username As String, password As String) As String
        [Get]("Login.aspx")
        Return Click("btnLogin", New With {.txtUsername = username, .txtPassword = password})
    End Function

    Public Shared Function AsSuperAdmin() As SiteClient
        Dim client As New SiteClient()
        client.SignIn("superadmin", "Admin@123")
        Return client
    End Function

    ''' <summary>Signs in as a new user of the given role.</summary>
    Public Shared Function AsNewUser(role As String) As SiteClient
        Dim client As New SiteClient()
        client.SignIn(Db.AddUser(role, "Secret1"), "Secret1")
        Return client
    End Function
End Class

''' <summary>The site's database, read and written directly to arrange and check what the pages do.</summary>
Public Module Db
    Private Const ConnectionString As String = "Server=127.0.0.1;Database=nursing_school;Uid=nss;Pwd=nss;SslMode=None"

    Public Function Scalar(sql As String, ParamArray args As Object()) As Object
        Using con As New MySqlConnection(ConnectionString)
            con.Open()
            Using cmd As New MySqlCommand(sql, con)
                For i = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, args(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Function Count(sql As String, ParamArray args As Object()) As Integer
        Return Convert.ToInt32(Scalar(sql, args))
    End Function

    Public Function Hash(password As String) As String
        Return Convert.ToBase64String(System.Security.Cryptography.SHA256.HashData(System.Text.Encoding.UTF8.GetBytes(password)))
    End Function

    ''' <summary>Adds a role of its own and a user in it, and returns the username.</summary>
    Public Function AddUserInNewRole(password As String) As String
        Dim role = "Role" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Scalar("INSERT INTO roles(role_name) VALUES(@p0)", role)
        Return AddUser(role, password)
    End Function

    ''' <summary>Adds a user with the given role name and returns a unique username.</summary>
    Public Function AddUser(role As String, password As String, Optional active As Boolean = True) As String
        Dim username = "u" & Guid.NewGuid().ToString("N").Substring(0, 10)
        Scalar("INSERT INTO users(full_name, username, password_hash, role_id, is_active)
                SELECT @p0, @p0, @p1, role_id, @p2 FROM roles WHERE role_name=@p3", username, Hash(password), active, role)
        Return username
    End Function
End Module
