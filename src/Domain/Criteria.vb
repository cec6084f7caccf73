Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Domain
  ''' <summary>Conditions on the fields of a retrieve, rendered as SQL with their values as parameters.</summary>
  Public Class Criteria
    Private ReadOnly _items As New List(Of String())

    Public Sub Clear()
      _items.Clear()
    End Sub

    ''' <summary>Adds "field operator value"; conjunction joins it to the next condition. LIKE matches anywhere.</summary>
    Public Sub Add(ByVal field As String, ByVal [operator] As String, ByVal value As String, ByVal conjunction As String)
      _items.Add(New String() {field, [operator], value, conjunction})
    End Sub

    Friend Function ToSql(ByVal command As NpgsqlCommand) As String
      Dim sql As New System.Text.StringBuilder()
      For Each item As String() In _items
        Dim name As String = "c" & command.Parameters.Count
        Dim value As String = item(2)
        If item(1).Trim.ToUpper = "LIKE" Then value = "%" & value & "%"
        command.Parameters.AddWithValue(name, value)
        sql.Append("""" & item(0).Replace("""", "") & """ " & item(1) & " @" & name & " " & item(3))
      Next
      Return sql.ToString
    End Function
  End Class
End Namespace
