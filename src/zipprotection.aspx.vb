' The window the Export link opens: stores the zip file's password in the session, then has the
' page that opened it post back the chosen export.
Partial Public Class zipprotection
    Inherits System.Web.UI.Page

    Protected WithEvents ZipPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents OKButton As System.Web.UI.WebControls.Button
    Protected WithEvents Message As System.Web.UI.WebControls.Label

    Protected Sub OKButton_Click(sender As Object, e As System.EventArgs) Handles OKButton.Click
        If ZipPassword.Text = "" Then
            Message.Text = "Please type the password to protect the zip file with."
        Else
            Session("ZipProtection") = ZipPassword.Text
            ClientScript.RegisterStartupScript(Me.GetType(), "Export", "window.opener.ExportWithZipProtection(); window.close();", True)
        End If
    End Sub

End Class
