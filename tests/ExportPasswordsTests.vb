''' <summary>
''' These tests drive the running site over HTTP through SiteUser and check its database directly.
''' The constructor runs before every test and reseeds the shared database, so no test depends on
''' another's state. They cover the page and its styling, the role redirect, the Basic challenge,
''' both CSV layouts inside a password-protected zip, audit rows, the choice of zip encryption by
''' FIPS mode, the mail alert and refusal of an empty zip password.
''' </summary>
Public Class ExportPasswordsTests
    Private Const Admin As String = "DOMAIN\admin"
    Private Const MailFolder As String = "/tmp/exportpasswords-mail"
    ''' <summary>
    ''' The path climbs four levels from the test binaries to the site's upload folder, which must
    ''' hold no CSV after any export.
    ''' </summary>
    Private ReadOnly UploadFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../web/upload")

    ' Two shared lists with three passwords, one private list; settings: no alerts, FIPS off.
    Public Sub New()
        ' RESTART IDENTITY resets the serial columns so the lists get IDs 1 to 3 and the passwords
        ' 1 to 4. The INSERT values and the PasswordID <> 4 check depend on that. The E'' Notes
        ' value holds a comma, embedded quotes and a real newline to exercise the CSV quoting.
        SiteUser.Database("TRUNCATE SecurityAdminRoles, Passwords, PasswordLists, Auditing RESTART IDENTITY;
            UPDATE SystemSettings SET AlertExportedPasswords = '0', FIPSMode = false, CSSStyling = '.test-styling { color: red; }';
            INSERT INTO SecurityAdminRoles VALUES ('DOMAIN\admin', 'PS Export All Passwords');
            INSERT INTO PasswordLists (PasswordList, PrivatePasswordList) VALUES ('Servers', false), ('Websites', false), ('Own', true);
            INSERT INTO Passwords (PasswordListID, Title, UserName, Password, URL, Notes) VALUES
                (1, 'Database', 'sa', 'db-secret', '', E'comma, \""quote\"" and\nline break'), (2, 'Intranet', 'admin', 'web-secret', 'http://intranet', ''),
                (2, 'Mail', 'bob', 'mail-secret', '', ''), (3, 'Private', 'me', 'private-secret', '', '')")
    End Sub

    <Fact>
    Public Sub OpensPageForRoleHolder()
        Dim user As New SiteUser(Admin)
        Dim response As HttpResponseMessage = user.Get(SiteUser.PagePath)
        Dim page As String = user.Text(response)
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        ' The styling from SystemSettings must appear inside the head element.
        Assert.Matches("<head[\s\S]*<style type=""text/css"">.test-styling { color: red; }</style>[\s\S]*</head>", page)
        Assert.Contains("Export All Passwords", page)
        Assert.Contains("value=""FormattedCSV"" onclick=""showHideReportDescription();"" /><label for=""ExportOptions_0"">Fomatted CSV file with Unique Headings", page)
        Assert.Contains("value=""KeePassCSV"" onclick=""showHideReportDescription();"" /><label for=""ExportOptions_1"">KeePass Compatible CSV file", page)
        Assert.Contains("name=""AddAuditRecords"" checked=""checked""", page)
        Assert.Contains("onclick=""return OpenZipWindow();""", page)
        ' Each of these static files must also be served to the signed-in user.
        For Each path As String In {"/App_JScript/jquery-1.9.1.min.js", "/App_Themes/stylesheet-8000.css", "/images/black-export-16.png"}
            Assert.Equal(HttpStatusCode.OK, user.Get(path).StatusCode)
        Next
    End Sub

    <Fact>
    Public Sub SendsUserWithoutRoleToErrorPage()
        Dim user As New SiteUser("DOMAIN\clerk")
        Dim response As HttpResponseMessage = user.Get(SiteUser.PagePath)
        ' AllowAutoRedirect is off in SiteUser, so the redirect itself is visible here.
        Assert.Equal(HttpStatusCode.Redirect, response.StatusCode)
        Assert.Equal("/error/nonsecurityadmin.aspx", response.Headers.Location.OriginalString)
        response = user.Get("/error/nonsecurityadmin.aspx")
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Contains("not a security administrator", user.Text(response))
    End Sub

    <Fact>
    Public Sub ChallengesRequestWithoutCredentials()
        ' Passing Nothing sends no Authorization header, which should produce a 401 with a Basic
        ' challenge.
        Dim response As HttpResponseMessage = New SiteUser(Nothing).Get(SiteUser.PagePath)
        Assert.Equal(HttpStatusCode.Unauthorized, response.StatusCode)
        Assert.Equal("Basic", response.Headers.WwwAuthenticate.Single().Scheme)
    End Sub

    <Fact>
    Public Sub ExportsSharedPasswordsAsFormattedCsv()
        Dim user As New SiteUser(Admin)
        Using zip As ZipFile = user.Export("FormattedCSV", "zip-secret", True)
            ' The zip holds a single entry, named from the user with its backslash turned into a
            ' hyphen.
            Dim entry As ZipEntry = zip.Single()
            Assert.Equal("results-DOMAIN-admin.csv", entry.FileName)
            Assert.Throws(Of BadPasswordException)(Function() SiteUser.ReadEntry(entry, "other"))
            ' Only the three shared passwords appear, sorted by list and title. Quotes are
            ' doubled, the newline stays inside its field, and the unset custom fields are "".
            Assert.Equal("""PasswordList"",""Title"",""UserName"",""Password"",""URL"",""Notes"",""CustomField1"",""CustomField2"",""CustomField3"",""CustomField4""" & vbCrLf &
                         """Servers"",""Database"",""sa"",""db-secret"","""",""comma, """"quote"""" and" & vbLf & "line break"","""","""","""",""""" & vbCrLf &
                         """Websites"",""Intranet"",""admin"",""web-secret"",""http://intranet"","""","""","""","""",""""" & vbCrLf &
                         """Websites"",""Mail"",""bob"",""mail-secret"","""","""","""","""","""",""""" & vbCrLf, SiteUser.ReadEntry(entry, "zip-secret"))
        End Using
        ' The temporary CSV must be gone after a successful export.
        Assert.Empty(Directory.GetFiles(UploadFolder, "*.csv"))
        ' Posted again with no zip password stored, the export fails and leaves no CSV behind.
        user.Export("FormattedCSV", Nothing, True).Dispose()
        Assert.Empty(Directory.GetFiles(UploadFolder, "*.csv"))
    End Sub

    <Fact>
    Public Sub ExportsSharedPasswordsAsKeePassCsv()
        Dim user As New SiteUser(Admin)
        Using zip As ZipFile = user.Export("KeePassCSV", "zip-secret", True)
            Dim csv As String = SiteUser.ReadEntry(zip.Single(), "zip-secret")
            ' The five-column layout uses its own headers and starts with the Servers list's only
            ' password.
            Assert.StartsWith("""Account"",""Login Name"",""Password"",""Web Site"",""Comments""" & vbCrLf & """Database"",""sa"",""db-secret"",", csv)
            Assert.EndsWith(vbCrLf & """Mail"",""bob"",""mail-secret"","""",""""" & vbCrLf, csv)
            Assert.DoesNotContain("private-secret", csv)
        End Using
        Assert.Empty(Directory.GetFiles(UploadFolder, "*.csv"))
        user.Export("KeePassCSV", Nothing, True).Dispose()
        Assert.Empty(Directory.GetFiles(UploadFolder, "*.csv"))
    End Sub

    <Fact>
    Public Sub AuditBoxAddsOneRowPerExportedPassword()
        Call New SiteUser(Admin).Export("FormattedCSV", "zip-secret", True).Dispose()
        ' The audit box adds three rows, and password 4, from the private list, gets none.
        Assert.Equal(3L, SiteUser.Database("SELECT count(*) FROM Auditing WHERE UserID = 'DOMAIN\admin' AND Activity = 'Password Exported' AND PasswordID <> 4"))
        Call New SiteUser(Admin).Export("KeePassCSV", "zip-secret", False).Dispose()
        ' With the box unchecked, the second export adds no rows, so the total stays at 3.
        Assert.Equal(3L, SiteUser.Database("SELECT count(*) FROM Auditing"))
    End Sub

    <Fact>
    Public Sub FipsModeChoosesZipCryptoOverAes256()
        Using zip As ZipFile = New SiteUser(Admin).Export("FormattedCSV", "zip-secret", False)
            ' With FIPS mode off, the entry uses AES-256. After the update, it must use PkzipWeak.
            Assert.Equal(EncryptionAlgorithm.WinZipAes256, zip.Single().Encryption)
        End Using
        SiteUser.Database("UPDATE SystemSettings SET FIPSMode = true")
        Using zip As ZipFile = New SiteUser(Admin).Export("FormattedCSV", "zip-secret", False)
            Assert.Equal(EncryptionAlgorithm.PkzipWeak, zip.Single().Encryption)
        End Using
    End Sub

    <Fact>
    Public Sub AlertsMailOnlyWhenAnAddressIsSet()
        Directory.CreateDirectory(MailFolder)
        ' Earlier runs may have left files in the folder, so counts are compared against this
        ' starting number.
        Dim before As Integer = Directory.GetFiles(MailFolder).Length
        Call New SiteUser(Admin).Export("FormattedCSV", "zip-secret", False).Dispose()
        ' With AlertExportedPasswords set to '0', the export sends no mail.
        Assert.Equal(before, Directory.GetFiles(MailFolder).Length)
        SiteUser.Database("UPDATE SystemSettings SET AlertExportedPasswords = 'security@example.com'")
        Call New SiteUser(Admin).Export("KeePassCSV", "zip-secret", False).Dispose()
        ' The newest file by write time is the alert from this export.
        Dim mail As String = File.ReadAllText(Directory.GetFiles(MailFolder).OrderBy(Function(name) File.GetLastWriteTimeUtc(name)).Last())
        Assert.Equal(before + 1, Directory.GetFiles(MailFolder).Length)
        Assert.Contains("To: security@example.com", mail)
        Assert.Contains("Subject: Passwords Exported", mail)
        Assert.Contains("DOMAIN\admin exported All Shared Password Lists from Administration Area", mail)
    End Sub

    <Fact>
    Public Sub RefusesEmptyZipPassword()
        ' An empty password only shows the prompt message and never registers the opener script.
        Dim window As String = New SiteUser(Admin).StoreZipPassword("")
        Assert.Contains("Please type the password", window)
        Assert.DoesNotContain("window.opener", window)
    End Sub
End Class
