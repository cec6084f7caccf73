Namespace Cylaza.Sysatro.CAS.Core
  ''' <summary>The menus and rights of users.</summary>
  Public Class MenuBLL
    ''' <summary>The rights (CMENU_UNIQUEID) that the user holds in the module.</summary>
    Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String, ByVal moduleCode As String, ByVal menuType As String, ByVal parent As String) As DataTable
      Return DataAccess.GetTable("SELECT cmenu_uniqueid FROM userright WHERE us_code = @p0 AND mo_code = @p1", userCode, moduleCode)
    End Function
  End Class
End Namespace
