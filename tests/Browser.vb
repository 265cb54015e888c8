''' <summary>
''' A browser's visit to the started site: it keeps its cookies, follows no redirect, and posts
''' back a page's form fields as the browser would.
''' </summary>
Public Class Browser
    Public Shared ReadOnly Root As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080")
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer})

    Public Function GetPage(path As String) As HttpResponseMessage
        Return client.GetAsync(Root & path).Result
    End Function

    ''' <summary>
    ''' Posts the form of the page at path with __EVENTTARGET set, the named fields replaced.
    ''' </summary>
    Public Function PostBack(path As String, target As String, ParamArray fields() As String) As HttpResponseMessage
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Text(GetPage(path)), "<input [^>]*>")
            Dim name = Regex.Match(input.Value, " name=""([^""]*)""")
            If name.Success AndAlso Not input.Value.Contains("disabled") AndAlso Not input.Value.Contains("type=""submit""") Then
                form(name.Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(input.Value, " value=""([^""]*)""").Groups(1).Value)
            End If
        Next
        form("__EVENTTARGET") = target
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return client.PostAsync(Root & path, New FormUrlEncodedContent(form)).Result
    End Function

    Public Function SignIn(userName As String, Optional signInPage As String = "/login.aspx") As HttpResponseMessage
        Return PostBack(signInPage, "", "UserName", userName, "SignInButton", "Sign in")
    End Function

    Public Shared Function Text(response As HttpResponseMessage) As String
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>
    ''' Runs SQL on the site's database and returns the first value of its first row.
    ''' </summary>
    Public Shared Function Sql(statement As String) As Object
        Using conn As New Npgsql.NpgsqlConnection("Host=127.0.0.1;Database=emailtemplates;Username=app;Password=app"), cmd As New Npgsql.NpgsqlCommand(statement, conn)
            conn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Class
