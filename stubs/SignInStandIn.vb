' STAND-IN for the hospital system's sign-in page, which is not part of this code (a sign-in service is not
' rebuilt). web.config maps it to ~/Login.aspx, where GenFunction.CheckCRMSession sends a request with no
' signed-in user. It asks for a hospital code, user code and user name (no password), puts them in the session
' as HoCode, UserCode and UserName, and returns to the CRM page.
Imports System.Web
Imports System.Web.SessionState

Public Class SignInStandIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If context.Request.HttpMethod = "POST" Then
            context.Session("HoCode") = context.Request.Form("HoCode")
            context.Session("UserCode") = context.Request.Form("UserCode")
            context.Session("UserName") = context.Request.Form("UserName")
            context.Response.Redirect("~/CRM/CRMHISInformation.aspx")
        Else
            context.Response.ContentType = "text/html"
            context.Response.Write("<!DOCTYPE html><html><head><title>Sign in (stand-in)</title></head><body>" &
                                   "<h3>Sign in (stand-in)</h3><form method='post'>" &
                                   "<p><label>Hospital code <input name='HoCode' /></label></p>" &
                                   "<p><label>User code <input name='UserCode' /></label></p>" &
                                   "<p><label>User name <input name='UserName' /></label></p>" &
                                   "<p><input type='submit' value='Sign in' /></p></form></body></html>")
        End If
    End Sub
End Class
