Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
  ''' <summary>Runs SQL against the laboratory database (connection string "LabDb"); values go in as parameters @p0, @p1, ...</summary>
  Friend NotInheritable Class DataAccess
    ''' <summary>
    ''' Each call opens a new connection from the "LabDb" connection string. The caller owns it and
    ''' must dispose it, as GetTable, Scalar and Execute do with Using.
    ''' </summary>
    Public Shared Function Open() As NpgsqlConnection
      Dim cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("LabDb").ConnectionString)
      cn.Open()
      Return cn
    End Function

    Public Shared Function Command(ByVal cn As NpgsqlConnection, ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
      Dim cmd As New NpgsqlCommand(sql, cn)
      For i As Integer = 0 To values.Length - 1
        cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
      Next
      Return cmd
    End Function

    ''' <summary>
    ''' The reader is loaded fully into the table before it is disposed, so the returned table still
    ''' holds its rows after the caller closes the connection.
    ''' </summary>
    Public Shared Function Fill(ByVal cmd As NpgsqlCommand) As DataTable
      Dim dt As New DataTable("Table")
      Using reader As NpgsqlDataReader = cmd.ExecuteReader()
        dt.Load(reader)
      End Using
      Return dt
    End Function

    Public Shared Function GetTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
      Using cn As NpgsqlConnection = Open()
        Return Fill(Command(cn, sql, values))
      End Using
    End Function

    Public Shared Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
      Using cn As NpgsqlConnection = Open()
        Return Command(cn, sql, values).ExecuteScalar()
      End Using
    End Function

    Public Shared Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
      Using cn As NpgsqlConnection = Open()
        Return Command(cn, sql, values).ExecuteNonQuery()
      End Using
    End Function
  End Class
End Namespace
