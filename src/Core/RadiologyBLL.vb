Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
  ''' <summary>Files attached to results.</summary>
  Public Class RadiologyBLL
    ''' <summary>True (boxed) when the row is stored.</summary>
    Public Function InsertAttachment(ByVal attachment As RadiologyAttachmentDTO, ByVal moduleCode As String) As Object
      ' The result is True only when exactly one row was inserted, and it is returned boxed as
      ' Object. A failing insert throws instead of giving False.
      Return DataAccess.Execute("INSERT INTO radiologyattachment (pt_no, pd_code, bmc_slno, mo_code, rac_filename) VALUES (@p0, @p1, @p2, @p3, @p4)",
        attachment.Ptno, attachment.PdCode, attachment.BmcSlno, moduleCode, attachment.FileName) = 1
    End Function

    Public Function DeleteImage(ByVal ptNo As String, ByVal bmcSlno As String, ByVal pdCode As String, ByVal fileName As String) As Integer
      ' Returns the number of rows deleted, which is 0 when nothing matches. The module code is
      ' not in this condition, so a matching name is deleted whatever mo_code its row has.
      Return DataAccess.Execute("DELETE FROM radiologyattachment WHERE pt_no = @p0 AND bmc_slno = @p1 AND pd_code = @p2 AND rac_filename = @p3", ptNo, bmcSlno, pdCode, fileName)
    End Function

    Public Function GetUploadedData(ByVal ptNo As String, ByVal pdCode As String, ByVal moduleCode As String, ByVal bmcSlno As String) As DataTable
      ' Only file names are returned, sorted by rac_slno. The match includes the module code.
      Return DataAccess.GetTable("SELECT rac_filename FROM radiologyattachment WHERE pt_no = @p0 AND pd_code = @p1 AND mo_code = @p2 AND bmc_slno = @p3 ORDER BY rac_slno",
        ptNo, pdCode, moduleCode, bmcSlno)
    End Function
  End Class
End Namespace
