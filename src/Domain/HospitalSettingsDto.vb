Namespace Cylaza.Sysatro.CAS.Domain
  ''' <summary>Where a hospital stores its files: FTP path and credentials, and the web path that serves them.</summary>
  Public Class HospitalSettingsDto
    Public Property FtpImagePath As String = ""
    Public Property FtpUserName As String = ""
    Public Property FtpPassword As String = ""
    Public Property WebImagePath As String = ""
  End Class
End Namespace
