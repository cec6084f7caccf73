Partial Public Class LR_ResultPrintPreview

  '''<summary>
  '''form1 control.
  '''</summary>
  Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

  '''<summary>
  '''rptResults control.
  '''</summary>
  Protected WithEvents rptResults As Global.System.Web.UI.WebControls.Repeater
End Class
