Imports System.Data.SqlClient
Imports System.IO
Imports Ionic.Zip
Imports System.Data
Imports System.Web
Imports Passwordstate

Partial Class admin_exportpasswords_default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, postbacks included, so both export buttons only run for users who
    ''' pass the role check. Session status and the CSS block are set only on the first load. A
    ''' Redirect with True ends the request at once.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then

            QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & ReturnCSSStyling()

        End If

        ' Check Page Access
        If QueryIfSecurityAdminRole("PS Export All Passwords") = False Then
            Response.Redirect("/error/nonsecurityadmin.aspx", True)
        End If

    End Sub


    ''' <summary>
    ''' Marks the session as running an export and raises an alert if alerts are on. It then fetches
    ''' every password, builds a CSV, writes it to a per-user temp file and streams it to the
    ''' browser as an encrypted zip. The Finally block then cleans up.
    ''' </summary>
    Protected Sub FormattedCSVButton_Click(sender As Object, e As System.EventArgs) Handles FormattedCSVButton.Click
        Session("ReportRunning") = True
        Session("ExportingAllPasswordsFromAdmin") = True

        ' The alert fires only when the session value is neither empty nor "0". With And, both
        ' comparisons are always evaluated.
        If Session("AlertExportedPasswords").ToString <> "" And Session("AlertExportedPasswords").ToString <> "0" Then
            AlertPasswordsExported("All Shared Password Lists from Administration Area", "")
        End If

        ''''''''''''''''''''''''''''''''''
        ' Let's get the data
        Dim _folderName As String = ""
        ' All field arguments start empty, _includePassword is False and the export ID array has
        ' one empty entry. These exact values go to CreateCSVStringForExport.
        Dim _title As String = ""
        Dim _username As String = ""
        Dim _password As String = ""
        Dim _url As String = ""
        Dim _notes As String = ""
        Dim _customfield1 As String = ""
        Dim _customfield2 As String = ""
        Dim _customfield3 As String = ""
        Dim _customfield4 As String = ""

        Dim _includePassword As Boolean = False

        Dim _exportIDs(0) As String
        _exportIDs(0) = ""

        Dim _directoryPath As String = Server.MapPath("~")

        ' The checkbox state decides the argument to ExportAllPasswords. The table it returns is
        ' disposed in the Finally block.
        Dim _dt As DataTable = ExportAllPasswords(AddAuditRecords.Checked)
        Dim _generatedCSVString As String = CreateCSVStringForExport(_dt, _folderName, _title, _username, _password, _url, _notes, _customfield1, _customfield2, _customfield3, _customfield4, _includePassword, _exportIDs)

        Dim _zipFilename As String
        Dim _userIDForFilename As String = Session("UserID").Replace("\", "-")

        ' Try/Finally makes sure the temp CSV, the DataTable, the zip password and both session
        ' flags are cleared even if writing or zipping throws.
        Try
            ' write contents to csv file
            If File.Exists(_directoryPath & "upload\results-" & _userIDForFilename & ".csv") = True Then
                File.Delete(_directoryPath & "upload\results-" & _userIDForFilename & ".csv")
            End If

            File.WriteAllText(_directoryPath & "\upload\results-" & _userIDForFilename & ".csv", _generatedCSVString)


            ' Zip up results file
            Response.Clear()
            ' With buffering off, the zip bytes go to the client as Save writes them, not after
            ' the whole archive is built in memory.
            Response.BufferOutput = False

            ' A timestamp to the second in the name gives distinct names to downloads made at
            ' different seconds.
            _zipFilename = String.Format("results-{0}.zip", DateTime.Now.ToString("yyyy-MMM-dd-HHmmss"))

            Response.ContentType = "application/zip"
            Response.AddHeader("content-disposition", "inline; filename=""" & _zipFilename & """")

            If File.Exists(_directoryPath & "upload\results-" & _userIDForFilename & ".csv") = True Then

                Using zip As ZipFile = New ZipFile()
                    ' The archive password comes from the session. It is removed in the Finally
                    ' block, so it is used for this one download only.
                    zip.Password = Session("ZipProtection")

                    ' In FIPS mode the encryption setting is left at the library default.
                    ' Otherwise WinZip AES-256 is used.
                    If System.Web.HttpContext.Current.Session("FIPSMode") = True Then
                        ' don't use AES encryption as this is not FIPS compliant
                    Else
                        zip.Encryption = EncryptionAlgorithm.WinZipAes256
                    End If

                    ' The empty directory argument places the CSV at the root of the archive.
                    zip.AddFile(_directoryPath & "upload\results-" & _userIDForFilename & ".csv", "")
                    ' The archive is written straight into the response stream, so no zip file is
                    ' ever created on disk.
                    zip.Save(Response.OutputStream)
                End Using

            End If

        Finally
            ' Delete our csv file
            If File.Exists(_directoryPath & "upload\results-" & _userIDForFilename & ".csv") = True Then
                File.Delete(_directoryPath & "upload\results-" & _userIDForFilename & ".csv")
            End If

            _dt.Dispose()
            Session.Remove("ZipProtection")

            Session("ReportRunning") = False
            Session("ExportingAllPasswordsFromAdmin") = False
        End Try

        ' can't use Response.End, only this method - set in web.config for httphandlers so zip file transmits properly, without an error on the client side complaining about corruption of zip file
        HttpContext.Current.Response.End()

    End Sub


    ''' <summary>
    ''' Follows the same steps as the formatted export. Here the rows come from
    ''' ExportAllPasswordsForKeePass, and the response is closed inside the Try before cleanup.
    ''' </summary>
    Protected Sub KeePassCSVButton_Click(sender As Object, e As System.EventArgs) Handles KeePassCSVButton.Click
        Session("ReportRunning") = True
        Session("ExportingAllPasswordsFromAdmin") = True

        If Session("AlertExportedPasswords").ToString <> "" And Session("AlertExportedPasswords").ToString <> "0" Then
            AlertPasswordsExported("All Shared Password Lists from Administration Area", "")
        End If

        ''''''''''''''''''''''''''''''''''
        ' Let's get the data
        Dim _folderName As String = ""
        Dim _title As String = ""
        Dim _username As String = ""
        Dim _password As String = ""
        Dim _url As String = ""
        Dim _notes As String = ""
        Dim _customfield1 As String = ""
        Dim _customfield2 As String = ""
        Dim _customfield3 As String = ""
        Dim _customfield4 As String = ""

        Dim _includePassword As Boolean = False

        Dim _exportIDs(0) As String
        _exportIDs(0) = ""

        Dim _directoryPath As String = Server.MapPath("~")

        ' This KeePass-specific query also takes the audit checkbox state. Its table is passed to
        ' the same CSV builder with the same empty arguments.
        Dim _dt As DataTable = ExportAllPasswordsForKeePass(AddAuditRecords.Checked)
        Dim _generatedCSVString As String = CreateCSVStringForExport(_dt, _folderName, _title, _username, _password, _url, _notes, _customfield1, _customfield2, _customfield3, _customfield4, _includePassword, _exportIDs)

        Dim _zipFilename As String
        ' The same hyphen substitution applies here. Both export buttons therefore share one temp
        ' file name per user.
        Dim _userIDForFilename As String = Session("UserID").Replace("\", "-")

        Try
            ' write contents to csv file
            If File.Exists(_directoryPath & "upload\results-" & _userIDForFilename & ".csv") = True Then
                File.Delete(_directoryPath & "upload\results-" & _userIDForFilename & ".csv")
            End If

            File.WriteAllText(_directoryPath & "\upload\results-" & _userIDForFilename & ".csv", _generatedCSVString)


            ' Zip up results file
            Response.Clear()
            Response.BufferOutput = False

            _zipFilename = String.Format("results-{0}.zip", DateTime.Now.ToString("yyyy-MMM-dd-HHmmss"))

            Response.ContentType = "application/zip"
            Response.AddHeader("content-disposition", "inline; filename=""" & _zipFilename & """")

            If File.Exists(_directoryPath & "upload\results-" & _userIDForFilename & ".csv") = True Then

                Using zip As ZipFile = New ZipFile()
                    ' The same session password protects this archive and is removed afterward.
                    zip.Password = Session("ZipProtection")

                    If System.Web.HttpContext.Current.Session("FIPSMode") = True Then
                        ' don't use AES encryption as this is not FIPS compliant
                    Else
                        zip.Encryption = EncryptionAlgorithm.WinZipAes256
                    End If


                    zip.AddFile(_directoryPath & "upload\results-" & _userIDForFilename & ".csv", "")
                    zip.Save(Response.OutputStream)
                End Using

            End If

            ' Closing the response ends transmission of the zip before the Finally block runs.
            Response.Close()

        Finally
            ' Delete our csv file - as we can no longer reference it after the prev (close) method
            If File.Exists(_directoryPath & "upload\results-" & _userIDForFilename & ".csv") = True Then
                File.Delete(_directoryPath & "upload\results-" & _userIDForFilename & ".csv")
            End If

            _dt.Dispose()
            Session.Remove("ZipProtection")

            ' Resetting both flags marks the export as finished for the rest of the session.
            Session("ReportRunning") = False
            Session("ExportingAllPasswordsFromAdmin") = False
        End Try

        ' can't use Response.End, only this method - set in web.config for httphandlers so zip file transmits properly, without an error on the client side complaining about corruption of zip file
        HttpContext.Current.Response.End()

    End Sub

End Class
