' STAND-IN for the product's sign-in, which is not part of this code. It signs nobody in for real:
' /Login.aspx?UserCode=..&UserName=..&HoCode=..&ReturnUrl=.. puts those three values into the session,
' as the real sign-in does, and goes on to ReturnUrl. Without a UserCode it only says what it needs.
Imports System.Web
Imports System.Web.SessionState

Public Class LoginStub
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim request As HttpRequest = context.Request
        If String.IsNullOrEmpty(request("UserCode")) Then
            context.Response.ContentType = "text/plain"
            context.Response.Write("Sign-in stand-in: call /Login.aspx?UserCode=..&UserName=..&HoCode=..&ReturnUrl=..")
            Exit Sub
        End If
        context.Session("UserCode") = request("UserCode")
        context.Session("UserName") = request("UserName")
        context.Session("HoCode") = request("HoCode")
        context.Response.Redirect(If(request("ReturnUrl"), "~/"), False)
    End Sub
End Class
