Namespace Cylaza.Sysatro.CAS.Domain
    Public Class GenFunction

        ' Registered through the ScriptManager so the script also runs after an UpdatePanel
        ' round trip; the script itself is the key, so each script on a load is kept.
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal addScriptTags As Boolean)
            ScriptManager.RegisterStartupScript(page, page.GetType(), script, script, addScriptTags)
        End Sub

        ' A request with no signed-in hospital goes to the sign-in page, which brings it back.
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If CStr(context.Session("HoCode")) = "" Then
                context.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
            End If
        End Sub

        Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

        ' Appends one line to the file named by the LogFile setting.
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userName As String, ByVal pageName As String)
            Dim logPath As String = HttpContext.Current.Server.MapPath(WebConfigurationManager.AppSettings("LogFile"))
            Directory.CreateDirectory(Path.GetDirectoryName(logPath))
            File.AppendAllText(logPath, String.Join(" | ", Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), _
                message, ex.GetType().FullName, userName, pageName) & Environment.NewLine)
        End Sub

        ' A database null gives an empty string.
        Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
            If IsDBNull(value) OrElse value Is Nothing Then Return ""
            Return CDate(value).ToString(format, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
