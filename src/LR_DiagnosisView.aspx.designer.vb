Partial Public Class LR_DiagnosisView

  '''<summary>
  '''form1 control.
  '''</summary>
  Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

  '''<summary>
  '''gvDiagnosis control.
  '''</summary>
  Protected WithEvents gvDiagnosis As Global.System.Web.UI.WebControls.GridView
End Class
