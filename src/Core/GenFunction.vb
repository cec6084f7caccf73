Imports System.Globalization
Imports System.IO
Imports System.Net

Namespace Cylaza.Sysatro.CAS.Core
  ''' <summary>General functions of the screens: session, dates, log file, client scripts and FTP folders.</summary>
  Public Class GenFunction
    ''' <summary>Sends a user without a session to the sign-in page, which returns to the page asked for.</summary>
    Public Sub CheckSession()
      Dim context As HttpContext = HttpContext.Current
      If Len(context.Session("UserCode")) <= 0 Then
        context.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl), True)
      End If
    End Sub

    Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
      Return CDate(value).ToString(format, CultureInfo.InvariantCulture)
    End Function

    Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
      Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
    End Function

    ''' <summary>Appends the message and the exception to the day's log file in App_Data/Logs.</summary>
    Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal source As String, ByVal user As String)
      Dim folder As String = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "Logs")
      Directory.CreateDirectory(folder)
      File.AppendAllText(Path.Combine(folder, "Log_" & Date.Now.ToString("yyyyMMdd") & ".txt"),
        Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & vbCrLf & If(ex Is Nothing, "", ex.ToString & vbCrLf))
    End Sub

    ''' <summary>Runs the script in the browser after a full or a partial postback: as a startup script when
    ''' startUp is True, else as a script block.</summary>
    Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal startUp As Boolean)
      Dim key As String = Guid.NewGuid.ToString
      If startUp Then
        ScriptManager.RegisterStartupScript(page, page.GetType(), key, script, True)
      Else
        ScriptManager.RegisterClientScriptBlock(page, page.GetType(), key, script, True)
      End If
    End Sub

    ''' <summary>Creates each missing level of folder under ftpRoot; True when the folder is there.</summary>
    Public Function FtpCreateFolder(ByVal ftpRoot As String, ByVal user As String, ByVal password As String, ByVal folder As String) As Boolean
      Dim url As String = ftpRoot.TrimEnd("/"c)
      For Each part As String In folder.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
        url &= "/" & part
        Try
          FtpRequest(url & "/", user, password, WebRequestMethods.Ftp.MakeDirectory).GetResponse().Close()
        Catch ex As WebException When TypeOf ex.Response Is FtpWebResponse
          ' the level is there already
        End Try
      Next
      Try
        FtpRequest(url & "/", user, password, WebRequestMethods.Ftp.ListDirectory).GetResponse().Close()
        Return True
      Catch ex As WebException
        Return False
      End Try
    End Function

    Private Shared Function FtpRequest(ByVal url As String, ByVal user As String, ByVal password As String, ByVal method As String) As FtpWebRequest
      Dim request As FtpWebRequest = DirectCast(WebRequest.Create(url), FtpWebRequest)
      request.Credentials = New NetworkCredential(user, password)
      request.Method = method
      request.KeepAlive = False
      Return request
    End Function
  End Class
End Namespace
