Namespace Cylaza.Sysatro.CAS.Core
  ''' <summary>Where a patient's files are stored.</summary>
  Public Class PatientFileBLL
    Public Function GetScannedFilePath(ByVal ptNo As String) As DataTable
      ' The table holds the FTP path, credentials and web path stored for this patient. It is
      ' empty when the patient has no row.
      Return DataAccess.GetTable("SELECT sfc_ftppath, sfc_ftppathusname, sfc_ftppathpwd, sfc_httppath FROM scannedfilepath WHERE pt_no = @p0", ptNo)
    End Function
  End Class
End Namespace
