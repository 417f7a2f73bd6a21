' Stand-in for the application's sign-in (a sign-in service is not rebuilt here): signs in the account named in a
' Basic Authorization header, without checking any password, and asks for that header when a request has none.
Public Class BasicSignInModule
    Implements IHttpModule

    Public Sub Init(application As HttpApplication) Implements IHttpModule.Init
        AddHandler application.AuthenticateRequest, AddressOf Authenticate
    End Sub

    Private Sub Authenticate(sender As Object, e As EventArgs)
        Dim application = DirectCast(sender, HttpApplication)
        Dim header = application.Request.Headers("Authorization")
        If header IsNot Nothing AndAlso header.StartsWith("Basic ") Then
            Dim account = Encoding.UTF8.GetString(Convert.FromBase64String(header.Substring(6))).Split(":"c)(0)
            application.Context.User = New GenericPrincipal(New GenericIdentity(account, "Basic"), New String() {})
        Else
            application.Response.StatusCode = 401
            application.Response.AddHeader("WWW-Authenticate", "Basic realm=""Reports""")
            application.CompleteRequest()
        End If
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
