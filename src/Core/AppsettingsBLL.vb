Namespace Cylaza.Sysatro.CAS.Core
  ''' <summary>Application settings.</summary>
  Public Class AppsettingsBLL
    ''' <summary>The image file types that may be attached, comma separated ("" when not set).</summary>
    Public Function GetImageFileTypes() As String
      Return If(DataAccess.Scalar("SELECT ap_value FROM appsettings WHERE ap_key = 'IMAGEFILETYPES'"), "").ToString
    End Function
  End Class
End Namespace
