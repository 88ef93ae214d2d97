' Stand-in for IIS Windows Authentication: a request without credentials gets the Basic
' challenge; with Basic credentials the user becomes the name given (e.g. DOMAIN\admin).
' The password is not checked.
Public Class BasicSignInModule
    Implements IHttpModule

    Public Sub Init(application As HttpApplication) Implements IHttpModule.Init
        AddHandler application.AuthenticateRequest, AddressOf Authenticate
    End Sub

    Private Sub Authenticate(sender As Object, e As EventArgs)
        Dim application As HttpApplication = CType(sender, HttpApplication)
        Dim header As String = application.Request.Headers("Authorization")
        If header Is Nothing OrElse Not header.StartsWith("Basic ") Then
            application.Response.StatusCode = 401
            application.Response.AddHeader("WWW-Authenticate", "Basic realm=""Windows""")
            application.CompleteRequest()
            Return
        End If
        Dim credentials As String = Encoding.UTF8.GetString(Convert.FromBase64String(header.Substring(6)))
        Dim name As String = credentials.Split(":"c)(0)
        application.Context.User = New GenericPrincipal(New GenericIdentity(name, "Basic"), New String() {})
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
