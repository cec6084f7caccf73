Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
  ''' <summary>Hospital settings and mandatory fields.</summary>
  Public Class SettingsBLL
    ''' <summary>The file storage settings of the signed-in user's hospital.</summary>
    Public Function GetHospitalSettings() As HospitalSettingsDto
      Dim settings As New HospitalSettingsDto
      ' The hospital comes from Session("HoCode"), so this needs a current request with session
      ' state. Outside a request, HttpContext.Current is Nothing and the call throws.
      Dim dt As DataTable = DataAccess.GetTable("SELECT ftpimagepath, ftpusername, ftppassword, webimagepath FROM hospital WHERE mh_code = @p0", HttpContext.Current.Session("HoCode"))
      ' If no hospital row matches, all four paths and credentials keep their "" defaults.
      If dt.Rows.Count > 0 Then
        settings.FtpImagePath = dt.Rows(0)("ftpimagepath")
        settings.FtpUserName = dt.Rows(0)("ftpusername")
        settings.FtpPassword = dt.Rows(0)("ftppassword")
        settings.WebImagePath = dt.Rows(0)("webimagepath")
      End If
      Return settings
    End Function

    Public Function GetMandatoryFieldsForModule(ByVal moduleCode As String) As DataTable
      ' Each row pairs a screen with one of its mandatory fields for the module. A module with
      ' none gives an empty table.
      Return DataAccess.GetTable("SELECT mdc_screen, mdc_field FROM mandatoryfield WHERE mo_code = @p0", moduleCode)
    End Function
  End Class
End Namespace
