' Stand-in for Windows sign-in (integrated authentication), which this host lacks. Registered as
' an HttpModule in web.config, it sets the request's user to the user name of the request's HTTP
' Basic credentials, as the winlogin of tbl_employers; the password is not checked. A request
' without credentials is answered 401 with a Basic challenge, as Windows sign-in makes the browser
' sign in, so a browser asks once for the user name and sends it with every page and frame after.
Imports System.Security.Principal
Imports System.Text
Imports System.Web

Public Class BasicSignInModule
    Implements IHttpModule

    Public Sub Init(ByVal application As HttpApplication) Implements IHttpModule.Init
        AddHandler application.AuthenticateRequest, AddressOf SignIn
    End Sub

    Private Sub SignIn(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim context As HttpContext = DirectCast(sender, HttpApplication).Context
        Dim header As String = context.Request.Headers("Authorization")
        If header Is Nothing OrElse Not header.StartsWith("Basic ", System.StringComparison.OrdinalIgnoreCase) Then
            context.Response.StatusCode = 401
            context.Response.AddHeader("WWW-Authenticate", "Basic realm=""Intranet""")
            DirectCast(sender, HttpApplication).CompleteRequest()
            Return
        End If
        Dim name As String = Encoding.UTF8.GetString(System.Convert.FromBase64String(header.Substring(6).Trim())).Split(":"c)(0)
        context.User = New GenericPrincipal(New GenericIdentity(name, "Basic"), New String() {})
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
