' Stand-in for the site's sign-in page /mobile/Obsalia/Login.aspx, which is not part of this
' project (Web.config maps the path to this handler). It asks for a name, signs that name in with
' Forms authentication without a password and returns to ReturnUrl.
Public Class LoginStandIn
    Implements System.Web.IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        Dim userName = context.Request.Form("UserName")
        If String.IsNullOrEmpty(userName) Then
            context.Response.ContentType = "text/html"
            context.Response.Write("<!DOCTYPE html><html><head><title>Sign in</title></head><body><form method=""post""><label>User name <input name=""UserName"" /></label> <input type=""submit"" value=""Sign in"" /></form></body></html>")
        Else
            System.Web.Security.FormsAuthentication.RedirectFromLoginPage(userName, False)
        End If
    End Sub
End Class
