Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Core

    '''<summary>
    '''Functions that the hospital system's pages share: the signed-in session, scripts, dates and the log file.
    '''</summary>
    Public Class GenFunction

        '''<summary>
        '''Sends a request without a signed-in user (Session("UserCode")) to the sign-in page (appSettings LoginUrl),
        '''which returns to the requested page.
        '''</summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserCode") Is Nothing Then
                context.Response.Redirect(ConfigurationManager.AppSettings("LoginUrl") + "?ReturnUrl=" + HttpUtility.UrlEncode(context.Request.RawUrl))
            End If
        End Sub

        '''<summary>
        '''Runs a script in the browser once this request's page, or its UpdatePanel's async postback, has loaded.
        '''The flag is the callers' and changes nothing here.
        '''</summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal bFlag As Boolean)
            ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString(), script, True)
        End Sub

        '''<summary>
        '''Reads sDate in the format sFormat (invariant culture) into dDate; Date.MinValue where it does not fit.
        '''</summary>
        Public Sub ConvertToDate(ByVal sDate As String, ByRef dDate As Date, ByVal sFormat As String)
            Date.TryParseExact(sDate, sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dDate)
        End Sub

        '''<summary>
        '''Appends the message, the two notes and the exception to the log file (appSettings LogFile).
        '''</summary>
        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sNote1 As String, ByVal sNote2 As String)
            Dim sPath As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile"))
            Directory.CreateDirectory(Path.GetDirectoryName(sPath))
            File.AppendAllText(sPath, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + sMessage + " " + sNote1 + " " + sNote2 + Environment.NewLine + ex.ToString() + Environment.NewLine)
        End Sub

    End Class

End Namespace
