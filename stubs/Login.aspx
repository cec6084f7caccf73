<%@ Page Language="VB" %>
<%-- Stand-in for the wider program's sign-in (not part of this code): takes a sample user code, fills the
     session (HoCode, UserCode, UserName, LbCode) from the users table and returns to the page asked for.
     No password. The build copies it into the site. --%>
<script runat="server">
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
    Dim userCode As String = Request.QueryString("UserCode")
    If String.IsNullOrEmpty(userCode) Then Return
    Using cn As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("LabDb").ConnectionString)
      cn.Open()
      Dim cmd As New Npgsql.NpgsqlCommand("SELECT us_code, usc_name, mh_code, ou_code FROM users WHERE us_code = @p0", cn)
      cmd.Parameters.AddWithValue("p0", userCode.Trim.ToUpper)
      Using reader As Npgsql.NpgsqlDataReader = cmd.ExecuteReader()
        If Not reader.Read() Then
          lblMessage.Text = "Unknown user " & Server.HtmlEncode(userCode)
          Return
        End If
        Session("UserCode") = reader("us_code")
        Session("UserName") = reader("usc_name")
        Session("HoCode") = reader("mh_code")
        Session("LbCode") = reader("ou_code")
      End Using
    End Using
    Response.Redirect(If(Request.QueryString("ReturnUrl"), "~/"))
  End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
  <form method="get" action="Login.aspx">
    <input type="hidden" name="ReturnUrl" value="<%= Server.HtmlEncode(Request.QueryString("ReturnUrl")) %>" />
    User code <input type="text" name="UserCode" autofocus />
    <input type="submit" value="Sign in" />
    <asp:Label ID="lblMessage" runat="server" ForeColor="Red" />
  </form>
</body>
</html>
