Namespace Cylaza.Sysatro.CAS.Core
    Public Class GenFunction

        ''' <summary>
        ''' Registers the script as a startup script of the page's ScriptManager, so that it runs after
        ''' a full or a partial postback, once the page's elements exist. addScriptTag wraps it in
        ''' document.ready, as in the page's own RunScript. The script is its own key.
        ''' </summary>
        Public Sub RunScript(ByVal oPage As Web.UI.Page, ByVal Script As String, ByVal addScriptTag As Boolean)
            If addScriptTag Then
                Script = "$(document).ready(function() {   " & Script & "});"
            End If
            Web.UI.ScriptManager.RegisterStartupScript(oPage, oPage.GetType(), Script, Script, True)
        End Sub

        ''' <summary>
        ''' True, with the date in dResult, when sText parses exactly in sFormat.
        ''' </summary>
        Public Function ConvertToDate(ByVal sText As String, ByRef dResult As Date, ByVal sFormat As String) As Boolean
            Return Date.TryParseExact(sText, sFormat, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dResult)
        End Function

        ''' <summary>
        ''' Appends the message, the user and page given, and the exception to the log file named by
        ''' the LogFile setting in web.config.
        ''' </summary>
        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sUserCode As String, ByVal sPageName As String)
            IO.File.AppendAllText(HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile")),
                Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & sUserCode & " " & sPageName & " " & sMessage & vbLf & ex.ToString & vbLf)
        End Sub

    End Class
End Namespace
