<%@ WebHandler Language="VB" Class="SignIn" %>
' Stand-in sign-in: signing in belongs to the larger records application, not to this project.
' It sets Session("UserCode"), Session("UserName") and Session("HoCode") from its query and
' redirects to ReturnUrl. The start command copies it into the application beside the page.
Imports System.Web
Imports System.Web.SessionState

Public Class SignIn
    Implements IHttpHandler, IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Session("UserCode") = context.Request("UserCode")
        context.Session("UserName") = context.Request("UserName")
        context.Session("HoCode") = context.Request("HoCode")
        context.Response.Redirect(context.Request("ReturnUrl"))
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
