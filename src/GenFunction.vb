Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Shared page helpers: the session check, startup scripts, the error log and date parsing.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' A visitor with no UserCode in the session is sent to the sign-in page.
        ''' </summary>
        Public Sub CheckSession()
            If HttpContext.Current.Session("UserCode") Is Nothing Then
                HttpContext.Current.Response.Redirect("~/Login.aspx")
            End If
        End Sub

        ''' <summary>
        ''' Each call registers its script under a key of its own, so no script replaces another,
        ''' after a full postback and an UpdatePanel postback alike.
        ''' </summary>
        Public Sub RunScript(ByVal page As Page,ByVal script As String,ByVal addScriptTags As Boolean)
            ScriptManager.RegisterStartupScript(page,page.GetType(),Guid.NewGuid().ToString(),script,addScriptTags)
        End Sub

        ''' <summary>
        ''' Appends one dated line to App_Data/ErrorLog.txt.
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String,ByVal ex As Exception,ByVal s1 As String,ByVal s2 As String)
            Dim logFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory,"App_Data","ErrorLog.txt")
            File.AppendAllText(logFile,DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss",CultureInfo.InvariantCulture) & " " & message & " | " & Convert.ToString(ex) & " | " & s1 & " | " & s2 & Environment.NewLine)
        End Sub

        ''' <summary>
        ''' Parses text in exactly the given format, in the invariant culture.
        ''' </summary>
        Public Function ConvertToDate(ByVal text As String,ByRef result As Date,ByVal format As String) As Boolean
            Return Date.TryParseExact(text,format,CultureInfo.InvariantCulture,DateTimeStyles.None,result)
        End Function
    End Class
End Namespace
