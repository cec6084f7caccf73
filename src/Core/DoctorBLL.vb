Imports Npgsql
Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
  ''' <summary>Doctors, retrieved by Criteria on the fields DoCode, DocName and Active.</summary>
  Public Class DoctorBLL
    Public Function RetrieveAsDt(ByVal criteria As Criteria, ByVal orderBy As String) As DataTable
      Using cn As NpgsqlConnection = DataAccess.Open()
        ' The command is created before its text so that criteria.ToSql can add its parameters to
        ' this command while it builds the WHERE clause.
        Dim cmd As New NpgsqlCommand("", cn)
        ' An empty orderBy sorts by "DocName". Any other value is pasted into the SQL as it is
        ' given.
        cmd.CommandText = "SELECT * FROM (SELECT do_code AS ""DoCode"", doc_name AS ""DocName"", doc_active AS ""Active"" FROM doctor) d" &
          " WHERE " & criteria.ToSql(cmd) & " ORDER BY " & If(orderBy = "", """DocName""", orderBy)
        Return DataAccess.Fill(cmd)
      End Using
    End Function
  End Class
End Namespace
