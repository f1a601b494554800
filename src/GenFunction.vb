Imports System.Globalization
Imports System.IO
Imports System.Web

Public Class GenFunction

    ''' <summary>
    ''' Nothing or DBNull gives an empty string; other values go through CDate, so non-date text
    ''' throws.
    ''' </summary>
    Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return CDate(value).ToString(format, CultureInfo.InvariantCulture)
    End Function

    Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal strModule As String, ByVal strUser As String)
        ' The log lives under App_Data of the application folder; CreateDirectory does nothing
        ' when the folder already exists.
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data")
        Directory.CreateDirectory(folder)
        File.AppendAllText(Path.Combine(folder, "ErrorLog.txt"), Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & message & vbCrLf & Convert.ToString(ex) & vbCrLf)
    End Sub

    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        ' A missing or empty DoCode in session redirects to the login page with the encoded
        ' current URL as ReturnUrl.
        If Convert.ToString(context.Session("DoCode")) = "" Then
            context.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
        End If
    End Sub

End Class
