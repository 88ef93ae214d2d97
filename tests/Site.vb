' Drives the started site over HTTP as one browser would, and its database through Npgsql.
Public Class SiteUser
    Public Const PagePath As String = "/admin/exportpasswords/default.aspx"
    Private ReadOnly client As HttpClient

    Public Sub New(userName As String)
        client = New HttpClient(New HttpClientHandler() With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = False}) With {.BaseAddress = New Uri("http://127.0.0.1:8080")}
        If userName IsNot Nothing Then
            client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(userName & ":any")))
        End If
    End Sub

    Public Function [Get](path As String) As HttpResponseMessage
        Return client.GetAsync(path).Result
    End Function

    Public Function Text(response As HttpResponseMessage) As String
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ' Posts the form of a page read before, with its view state and event validation.
    Public Function Post(path As String, page As String, fields As Dictionary(Of String, String)) As HttpResponseMessage
        For Each name As String In {"__VIEWSTATE", "__EVENTVALIDATION"}
            fields(name) = Regex.Match(page, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value
        Next
        Return client.PostAsync(path, New FormUrlEncodedContent(fields)).Result
    End Function

    ' The zip window: its answer to OK with the password typed.
    Public Function StoreZipPassword(password As String) As String
        Dim window As String = Text([Get]("/zipprotection.aspx"))
        Return Text(Post("/zipprotection.aspx", window, New Dictionary(Of String, String) From {{"ZipPassword", password}, {"OKButton", "OK"}}))
    End Function

    ' The Export link with a format chosen, the zip window (skipped with no password), then the postback it has the page make.
    Public Function Export(format As String, password As String, addAuditRecords As Boolean) As ZipFile
        Dim page As String = Text([Get](PagePath))
        If password IsNot Nothing Then StoreZipPassword(password)
        Dim fields As New Dictionary(Of String, String) From {{"__EVENTTARGET", format & "Button"}, {"__EVENTARGUMENT", ""}, {"ExportOptions", format}}
        If addAuditRecords Then fields("AddAuditRecords") = "on"
        Return ZipFile.Read(New MemoryStream(Post(PagePath, page, fields).Content.ReadAsByteArrayAsync().Result))
    End Function

    Public Shared Function ReadEntry(entry As ZipEntry, password As String) As String
        Using stream As New MemoryStream()
            entry.ExtractWithPassword(stream, password)
            Return Encoding.UTF8.GetString(stream.ToArray())
        End Using
    End Function

    Public Shared Function Database(sql As String) As Object
        Using connection As New NpgsqlConnection("Host=127.0.0.1;Database=exportpasswords;Username=exportpasswords;Password=exportpasswords")
            connection.Open()
            Using command As New NpgsqlCommand(sql, connection)
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function
End Class
