Namespace Passwordstate

    ' The shared functions the administrators' pages call, on the database that web.config names.
    Public Module PasswordFunctions

        Private Function QueryTable(sql As String, ParamArray values() As Object) As DataTable
            Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("PasswordsDatabase").ConnectionString)
                connection.Open()
                Using command As New NpgsqlCommand(sql, connection)
                    For i As Integer = 0 To values.Length - 1
                        ' Parameters are added under the names p0, p1 and so on, which the SQL
                        ' text refers to as @p0, @p1.
                        command.Parameters.AddWithValue("p" & i, values(i))
                    Next
                    Dim table As New DataTable()
                    Using reader As NpgsqlDataReader = command.ExecuteReader()
                        ' Load reads all rows while the reader and connection are still open, so
                        ' the table stays usable after both Using blocks close.
                        table.Load(reader)
                    End Using
                    Return table
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Fills the session only once, when UserID is missing. QueryIfSecurityAdminRole,
        ''' ExportSharedPasswords and AlertPasswordsExported call ToString on Session("UserID"), so
        ''' this must run before them. SystemSettings needs at least one row, or Rows(0) throws.
        ''' </summary>
        Public Sub QuerySessionStatus(url As String)
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserID") Is Nothing Then
                Dim settings As DataRow = QueryTable("SELECT AlertExportedPasswords, FIPSMode FROM SystemSettings").Rows(0)
                context.Session("UserID") = context.User.Identity.Name
                ' AlertPasswordsExported later uses this string as the mail recipient.
                context.Session("AlertExportedPasswords") = settings("AlertExportedPasswords").ToString()
                context.Session("FIPSMode") = settings("FIPSMode")
            End If
        End Sub

        Public Function ReturnCSSStyling() As String
            ' The stored CSS is placed between the tags as it stands: '.test-styling { color: red;
            ' }' becomes <style type="text/css">.test-styling { color: red; }</style>. A NULL
            ' value gives an empty style element.
            Return "<style type=""text/css"">" & QueryTable("SELECT CSSStyling FROM SystemSettings").Rows(0)(0).ToString() & "</style>"
        End Function

        Public Function QueryIfSecurityAdminRole(role As String) As Boolean
            ' The result is true when at least one SecurityAdminRoles row pairs the session's user
            ' with the role.
            Return QueryTable("SELECT 1 FROM SecurityAdminRoles WHERE UserID = @p0 AND Role = @p1", HttpContext.Current.Session("UserID").ToString(), role).Rows.Count > 0
        End Function

        ''' <summary>
        ''' Shared passwords are those whose list has PrivatePasswordList false. The audit INSERT
        ''' uses the same FROM and WHERE text as the SELECT, so it writes exactly one Auditing row
        ''' for each exported password, before the rows are read.
        ''' </summary>
        Private Function ExportSharedPasswords(columns As String, addAuditRecords As Boolean) As DataTable
            ' The text starts with a space so that it can follow either a column list or the
            ' INSERT's SELECT list.
            Const sharedPasswords As String = " FROM Passwords p JOIN PasswordLists l ON l.PasswordListID = p.PasswordListID WHERE NOT l.PrivatePasswordList"
            If addAuditRecords Then
                QueryTable("INSERT INTO Auditing (UserID, PasswordListID, PasswordID, Activity, Description) SELECT @p0, p.PasswordListID, p.PasswordID, 'Password Exported', @p1" & sharedPasswords,
                           HttpContext.Current.Session("UserID").ToString(), "Exported with all shared password lists from the Administration area")
            End If
            ' Rows are sorted by list name and then by title, so Servers/Database comes before
            ' Websites/Intranet and Websites/Mail.
            Return QueryTable("SELECT " & columns & sharedPasswords & " ORDER BY l.PasswordList, p.Title")
        End Function

        Public Function ExportAllPasswords(addAuditRecords As Boolean) As DataTable
            ' The aliases are double-quoted so that PostgreSQL keeps their mixed case, because the
            ' CSV header is built from these column names.
            Return ExportSharedPasswords("l.PasswordList AS ""PasswordList"", p.Title AS ""Title"", p.UserName AS ""UserName"", p.Password AS ""Password"", p.URL AS ""URL"", p.Notes AS ""Notes"", " &
                                         "p.CustomField1 AS ""CustomField1"", p.CustomField2 AS ""CustomField2"", p.CustomField3 AS ""CustomField3"", p.CustomField4 AS ""CustomField4""", addAuditRecords)
        End Function

        Public Function ExportAllPasswordsForKeePass(addAuditRecords As Boolean) As DataTable
            ' Aliases containing spaces, such as "Login Name", need the quotes in order to be
            ' valid identifiers.
            Return ExportSharedPasswords("p.Title AS ""Account"", p.UserName AS ""Login Name"", p.Password AS ""Password"", p.URL AS ""Web Site"", p.Notes AS ""Comments""", addAuditRecords)
        End Function

        Private Function CsvField(value As Object) As String
            ' Every field is quoted and any inner quote is doubled, so commas and line breaks stay
            ' inside one field. For example, comma, "quote" becomes "comma, ""quote""", and a NULL
            ' becomes "".
            Return """" & value.ToString().Replace("""", """""") & """"
        End Function

        Public Function CreateCSVStringForExport(dt As DataTable, folderName As String, title As String, username As String, password As String, url As String, notes As String,
                                                 customField1 As String, customField2 As String, customField3 As String, customField4 As String,
                                                 includePassword As Boolean, exportIDs() As String) As String
            Dim csv As New StringBuilder()
            ' The header row lists the column names in table order. Each record ends in CRLF, and
            ' a line break inside a value stays within its quotes.
            csv.Append(String.Join(",", dt.Columns.Cast(Of DataColumn)().Select(Function(column) CsvField(column.ColumnName))) & vbCrLf)
            For Each row As DataRow In dt.Rows
                csv.Append(String.Join(",", row.ItemArray.Select(Function(value) CsvField(value))) & vbCrLf)
            Next
            Return csv.ToString()
        End Function

        Public Sub AlertPasswordsExported(what As String, passwordList As String)
            Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
            Using message As New MailMessage()
                message.To.Add(session("AlertExportedPasswords").ToString())
                message.Subject = "Passwords Exported"
                ' When passwordList is empty, the part in parentheses is left out, giving "user
                ' exported what on yyyy-MM-dd HH:mm:ss.".
                message.Body = String.Format("{0} exported {1}{2} on {3:yyyy-MM-dd HH:mm:ss}.", session("UserID"), what, If(passwordList = "", "", " (" & passwordList & ")"), DateTime.Now)
                Using client As New SmtpClient()
                    ' Mono's SmtpClient reads the host and sender from mailSettings, but not how to deliver.
                    Dim settings As Net.Configuration.SmtpSection = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), Net.Configuration.SmtpSection)
                    ' When the configured method is a pickup directory, Send writes the message as
                    ' a file into that folder instead of connecting to a server.
                    client.DeliveryMethod = settings.DeliveryMethod
                    client.PickupDirectoryLocation = settings.SpecifiedPickupDirectory.PickupDirectoryLocation
                    client.Send(message)
                End Using
            End Using
        End Sub

    End Module

End Namespace
