Imports Cylaza.Sysatro.CAS.Core

''' <summary>
''' Lists the diagnoses of the patient PtNo.
''' </summary>
Partial Class LR_DiagnosisView
  Inherits System.Web.UI.Page

  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    Dim _genFun As New GenFunction
    _genFun.CheckSession()
    gvDiagnosis.DataSource = New DiagnosisBLL().GetPatientDiagnosis(Request("PtNo"))
    gvDiagnosis.DataBind()
  End Sub
End Class
