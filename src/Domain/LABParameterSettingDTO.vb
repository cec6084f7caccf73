Namespace Cylaza.Sysatro.CAS.Domain
  ''' <summary>Lab parameters of one hospital and lab.</summary>
  Public Class LABParameterSettingDTO
    Public Property WorkListRequired As String = ""
    Public Property SCRequired As String = ""
    Public Property formattedformpathologist As String = ""
  End Class
End Namespace
