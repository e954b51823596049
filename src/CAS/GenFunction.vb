Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Core.BaseFunctions

    ''' <summary>Common functions of the screens: session, scripts, dates and the log</summary>
    Public Class GenFunction

        ''' <summary>Sends a visitor with no signed-in user to the sign-in page, which returns to this page</summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If Len(context.Session("UserCode")) = 0 Then
                context.Response.Redirect(VirtualPathUtility.ToAbsolute(ConfigurationManager.AppSettings("LoginUrl")) & "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl), True)
            End If
        End Sub

        ''' <summary>Runs the script in the browser once the page (or an UpdatePanel's partial postback) has loaded</summary>
        Public Sub RunScript(page As Page, script As String, addScriptTags As Boolean)
            ScriptManager.RegisterStartupScript(page, page.GetType(), script, script, addScriptTags)
        End Sub

        Public Function ConvertToDate(value As String, ByRef result As DateTime, format As String) As Boolean
            Return DateTime.TryParseExact(value, format, CultureInfo.InvariantCulture, DateTimeStyles.None, result)
        End Function

        ''' <summary>Appends the message and the exception to App_Data/Log/yyyyMMdd.log</summary>
        Public Sub AddToLogFile(message As String, ex As Exception, userCode As String, extra As String)
            Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data", "Log")
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, Date.Now.ToString("yyyyMMdd") & ".log"),
                Date.Now.ToString("yyyy-MM-dd HH:mm:ss ") & message & " " & userCode & " " & extra & Environment.NewLine & If(ex Is Nothing, "", ex.ToString() & Environment.NewLine))
        End Sub

    End Class

End Namespace
