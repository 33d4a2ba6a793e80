Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Core

    Public Class GenFunction

        ''' <summary>The hospital system's sign-in page (in this repository, the stand-in of stubs/SignInStandIn.vb).</summary>
        Private Const SignInUrl As String = "~/Login.aspx"

        ''' <summary>Sends a request with no signed-in user to the sign-in page and ends it there.</summary>
        Public Sub CheckCRMSession()
            If HttpContext.Current.Session("UserCode") Is Nothing Then
                HttpContext.Current.Response.Redirect(SignInUrl, True)
            End If
        End Sub

        ''' <summary>
        ''' Registers <paramref name="script"/> with the page's ScriptManager (each different script once) to run in the
        ''' browser: after an UpdatePanel's async postback, as soon as its content is in; after a full load, once the
        ''' document is ready and, where the page's ready handler starts an async postback, when that ends, so that
        ''' the script finds the content it brings.
        ''' </summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal addScriptTags As Boolean)
            Dim _run As String = script
            If Not ScriptManager.GetCurrent(page).IsInAsyncPostBack Then
                _run = "$(function () { var prm = Sys.WebForms.PageRequestManager.getInstance(), run = function () { prm.remove_endRequest(run); " &
                       script & " }; if (prm.get_isInAsyncPostBack()) { prm.add_endRequest(run); } else { run(); } });"
            End If
            ScriptManager.RegisterStartupScript(page, page.GetType(), script, _run, addScriptTags)
        End Sub

        ''' <summary>
        ''' Appends a dated line with the message and the exception to the log file <paramref name="fileName"/>
        ''' (ErrorLog.txt when empty) in <paramref name="folder"/> (the site's App_Data when empty). Never throws.
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal fileName As String, ByVal folder As String)
            Try
                If folder = "" Then folder = HostingEnvironment.MapPath("~/App_Data")
                If fileName = "" Then fileName = "ErrorLog.txt"
                File.AppendAllText(Path.Combine(folder, fileName),
                                   DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "  " & message &
                                   If(ex Is Nothing, "", "  " & ex.ToString()) & Environment.NewLine)
            Catch
            End Try
        End Sub

        ''' <summary>The date formatted with <paramref name="format"/>, whatever the culture.</summary>
        Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
            Return Convert.ToDateTime(value, CultureInfo.InvariantCulture).ToString(format, CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
