Namespace Cylaza.Sysatro.CAS.Domain
  ''' <summary>A formatted result of one bill line and test, as saved from the result entry screen.</summary>
  Public Class FormatedFormResultDTO
    Public Property UserCode As String
    Public Property MultiHospitalCode As String
    Public Property bmc_slno As String
    Public Property bmc_cnt As String
    Public Property ou_code As String
    Public Property pd_code As String
    Public Property tsc_pdcodesub As String
    Public Property FORMID As String
    Public Property SCAN_NO As String
    Public Property SCANDATA As String
    Public Property IMPRESSION As String
    Public Property FooterNote As String
    Public Property SRC_RADDOCODE As String
    Public Property LT_CODE As String
    Public Property TSC_CHECKED As String = "N"
    Public Property TSC_ProvUserCode As String
    Public Property TSC_RESULTHIDE As String = "N"
    Public Property PT_NO As String
    Public Property PTC_PTNAME As String
    Public Property PTC_SEX As String
    Public Property PTN_DAYAGE As String
    Public Property PTN_MONTHAGE As String
    Public Property PTN_YEARAGE As String
    Public Property REFDO_CODE As String
    Public Property SA_CODE As String
    ''' <summary>T: saved; C: not saved, the result is already verified (ReturnRemarks names the test).</summary>
    Public Property ReturnStatus As String
    Public Property ReturnRemarks As String
  End Class
End Namespace
