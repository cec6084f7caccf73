Partial Public Class LR_ResultEntryFormatedForm

  '''<summary>
  '''ScriptManager1 control.
  '''</summary>
  Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

  '''<summary>
  '''divLoadMessage control.
  '''</summary>
  Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress

  '''<summary>
  '''DivPtId control.
  '''</summary>
  Protected WithEvents DivPtId As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivPtName control.
  '''</summary>
  Protected WithEvents DivPtName As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivPtAge control.
  '''</summary>
  Protected WithEvents DivPtAge As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivPtype control.
  '''</summary>
  Protected WithEvents DivPtype As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivBillNo control.
  '''</summary>
  Protected WithEvents DivBillNo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivSample control.
  '''</summary>
  Protected WithEvents DivSample As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DvSample control.
  '''</summary>
  Protected WithEvents DvSample As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''hidSex control.
  '''</summary>
  Protected WithEvents hidSex As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''hidDayAge control.
  '''</summary>
  Protected WithEvents hidDayAge As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''hidMothAge control.
  '''</summary>
  Protected WithEvents hidMothAge As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''hidYearAge control.
  '''</summary>
  Protected WithEvents hidYearAge As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''RefDoctor control.
  '''</summary>
  Protected WithEvents RefDoctor As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''hidSalutatio control.
  '''</summary>
  Protected WithEvents hidSalutatio As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''hidScanNo control.
  '''</summary>
  Protected WithEvents hidScanNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''DivDoctor control.
  '''</summary>
  Protected WithEvents DivDoctor As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivpatType control.
  '''</summary>
  Protected WithEvents DivpatType As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivRefDoctor control.
  '''</summary>
  Protected WithEvents DivRefDoctor As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivHospitalClinic control.
  '''</summary>
  Protected WithEvents DivHospitalClinic As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivworkListNo control.
  '''</summary>
  Protected WithEvents DivworkListNo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivworkList control.
  '''</summary>
  Protected WithEvents DivworkList As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivSampleTime control.
  '''</summary>
  Protected WithEvents DivSampleTime As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''DivElapse control.
  '''</summary>
  Protected WithEvents DivElapse As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''HidBmcCnt control.
  '''</summary>
  Protected WithEvents HidBmcCnt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''HidBmcSlno control.
  '''</summary>
  Protected WithEvents HidBmcSlno As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''hidRPC_SLNO control.
  '''</summary>
  Protected WithEvents hidRPC_SLNO As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''HidPD_CODE control.
  '''</summary>
  Protected WithEvents HidPD_CODE As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''HidBillDate control.
  '''</summary>
  Protected WithEvents HidBillDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''lblProcedure control.
  '''</summary>
  Protected WithEvents lblProcedure As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''txtReportNameEdit control.
  '''</summary>
  Protected WithEvents txtReportNameEdit As Global.System.Web.UI.HtmlControls.HtmlInputText

  '''<summary>
  '''hdnReportId control.
  '''</summary>
  Protected WithEvents hdnReportId As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''hidFormCode control.
  '''</summary>
  Protected WithEvents hidFormCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''txtLbTechnican control.
  '''</summary>
  Protected WithEvents txtLbTechnican As Global.System.Web.UI.HtmlControls.HtmlInputText

  '''<summary>
  '''hidLbCode control.
  '''</summary>
  Protected WithEvents hidLbCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''txtAprovDoctor control.
  '''</summary>
  Protected WithEvents txtAprovDoctor As Global.System.Web.UI.HtmlControls.HtmlInputText

  '''<summary>
  '''hidAprovDoctor control.
  '''</summary>
  Protected WithEvents hidAprovDoctor As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''chkProvisional control.
  '''</summary>
  Protected WithEvents chkProvisional As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

  '''<summary>
  '''chkHideResult control.
  '''</summary>
  Protected WithEvents chkHideResult As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

  '''<summary>
  '''btnClear control.
  '''</summary>
  Protected WithEvents btnClear As Global.System.Web.UI.HtmlControls.HtmlInputButton

  '''<summary>
  '''ckFormContent control.
  '''</summary>
  Protected WithEvents ckFormContent As Global.CKEditor.NET.CKEditorControl

  '''<summary>
  '''txtImpression control.
  '''</summary>
  Protected WithEvents txtImpression As Global.CKEditor.NET.CKEditorControl

  '''<summary>
  '''txtFooterNote control.
  '''</summary>
  Protected WithEvents txtFooterNote As Global.CKEditor.NET.CKEditorControl

  '''<summary>
  '''hidFileName control.
  '''</summary>
  Protected WithEvents hidFileName As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''hidVirtualPath control.
  '''</summary>
  Protected WithEvents hidVirtualPath As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''rptAttachmants control.
  '''</summary>
  Protected WithEvents rptAttachmants As Global.System.Web.UI.WebControls.Repeater

  '''<summary>
  '''FupFname control.
  '''</summary>
  Protected WithEvents FupFname As Global.System.Web.UI.WebControls.FileUpload

  '''<summary>
  '''hidfile control.
  '''</summary>
  Protected WithEvents hidfile As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''lblAllowedTypes control.
  '''</summary>
  Protected WithEvents lblAllowedTypes As Global.System.Web.UI.WebControls.Label

  '''<summary>
  '''spfile control.
  '''</summary>
  Protected WithEvents spfile As Global.System.Web.UI.HtmlControls.HtmlGenericControl

  '''<summary>
  '''btnUpload control.
  '''</summary>
  Protected WithEvents btnUpload As Global.System.Web.UI.WebControls.Button

  '''<summary>
  '''UpdatePanel2 control.
  '''</summary>
  Protected WithEvents UpdatePanel2 As Global.System.Web.UI.UpdatePanel

  '''<summary>
  '''ChkPanic control.
  '''</summary>
  Protected WithEvents ChkPanic As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

  '''<summary>
  '''chkAbnormal control.
  '''</summary>
  Protected WithEvents chkAbnormal As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

  '''<summary>
  '''Anch_Diag_View control.
  '''</summary>
  Protected WithEvents Anch_Diag_View As Global.System.Web.UI.HtmlControls.HtmlInputButton

  '''<summary>
  '''BtnTempSaveButton control.
  '''</summary>
  Protected WithEvents BtnTempSaveButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

  '''<summary>
  '''hdnMode control.
  '''</summary>
  Protected WithEvents hdnMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

  '''<summary>
  '''btnSave control.
  '''</summary>
  Protected WithEvents btnSave As Global.System.Web.UI.HtmlControls.HtmlInputButton

  '''<summary>
  '''btnLoad control.
  '''</summary>
  Protected WithEvents btnLoad As Global.System.Web.UI.HtmlControls.HtmlInputButton

  '''<summary>
  '''btnPrint control.
  '''</summary>
  Protected WithEvents btnPrint As Global.System.Web.UI.HtmlControls.HtmlInputButton

  '''<summary>
  '''btnViewpreResult control.
  '''</summary>
  Protected WithEvents btnViewpreResult As Global.System.Web.UI.HtmlControls.HtmlInputButton

  '''<summary>
  '''btnclose control.
  '''</summary>
  Protected WithEvents btnclose As Global.System.Web.UI.HtmlControls.HtmlInputButton

  '''<summary>
  '''Upd1 control.
  '''</summary>
  Protected WithEvents Upd1 As Global.System.Web.UI.UpdatePanel

  '''<summary>
  '''form1 control.
  '''</summary>
  Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
