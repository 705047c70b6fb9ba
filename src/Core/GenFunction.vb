Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Helpers the EMR pages share: session check, client script, error log, dates.</summary>
    Public Class GenFunction
        ''' <summary>Sends a request whose session holds no signed-in user to the sign-in page.</summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session Is Nothing OrElse context.Session("UserCode") Is Nothing Then
                context.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
            End If
        End Sub

        ''' <summary>Registers a script block for the page, full or partial render; addScriptTag runs it once the document is ready.</summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal addScriptTag As Boolean)
            If addScriptTag Then
                script = "$(document).ready(function() {   " & script & "});"
            End If
            ScriptManager.RegisterClientScriptBlock(page, page.GetType(), Guid.NewGuid().ToString("N"), script, True)
        End Sub

        ''' <summary>Appends the message and the exception to the log file named by the setting LogFile.</summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal moduleName As String, ByVal userCode As String)
            Dim path As String = ConfigurationManager.AppSettings("LogFile")
            If String.IsNullOrEmpty(path) Then Exit Sub
            If path.StartsWith("~") AndAlso HttpContext.Current IsNot Nothing Then path = HttpContext.Current.Server.MapPath(path)
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(path)))
            File.AppendAllText(path, String.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2} {3}{4}{5}{4}", Date.Now, message, moduleName, userCode, Environment.NewLine, ex))
        End Sub

        ''' <summary>Reads text in the given format; False when it is not such a date.</summary>
        Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function
    End Class
End Namespace
