Namespace Cylaza.Sysatro.CAS.Core
  ''' <summary>The diagnoses of patients.</summary>
  Public Class DiagnosisBLL
    Public Function GetPatientDiagnosis(ByVal ptNo As String) As DataTable
      ' Returns the newest diagnosis first. A patient number with no diagnoses gives an empty
      ' table.
      Return DataAccess.GetTable("SELECT dg_code, dgc_desc, dgd_date FROM patientdiagnosis WHERE pt_no = @p0 ORDER BY dgd_date DESC", ptNo)
    End Function
  End Class
End Namespace
