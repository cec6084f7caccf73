''' <summary>Saving a formatted result (BtnTempSaveButton), its refusals, and Clear.</summary>
Public Class SaveTests
  ''' <summary>
  ''' Bill 1001, count 3, is the entry these tests save into; BrowserTests saves into it as well.
  ''' </summary>
  Private Shared ReadOnly Url As String = Site.Entry("R", "1001", 3, "R03")

  ''' <summary>
  ''' These are the values a user sets before saving; the report name keeps its "CT-" prefix here,
  ''' and the reopened page shows it without that prefix.
  ''' </summary>
  Private Shared Function Choices(ByVal content As String) As Dictionary(Of String, String)
    Return New Dictionary(Of String, String) From {
      {"txtReportNameEdit", "CT-CT BRAIN PLAIN"}, {"hidFormCode", "5"}, {"ckFormContent", content}, {"txtImpression", "<p>Typed impression</p>"},
      {"txtFooterNote", "<p>Typed footer</p>"}, {"txtAprovDoctor", "DR. BEENA THOMAS"}, {"hidAprovDoctor", "D02"}, {"chkProvisional", "on"}, {"chkHideResult", "on"}}
  End Function

  <Fact>
  Public Sub SavesThenUpdatesTheResult()
    Dim web As New Site("U01")
    Dim html As String = web.PostBack(Url, web.Get(Url), "BtnTempSaveButton", Choices("<p>Typed findings</p>"))
    Assert.Contains("ShowError('Info','Data saved successfully ')", html)
    Dim scanNo As String = Site.Fields(html)("hidScanNo")
    ' The row is matched on every saved column. scan_no is cast to text to compare with the hidden
    ' field, and pt_no and the age of 45 come from the bill.
    Assert.Equal(scanNo, Site.Db("SELECT scan_no::text FROM scanresult WHERE bmc_slno = '1001' AND bmc_cnt = 3 AND scandata = '<p>Typed findings</p>'" &
      " AND impression = '<p>Typed impression</p>' AND src_footernote = '<p>Typed footer</p>' AND formid = 5 AND src_raddocode = 'D02' AND pt_no = 'P1001' AND ptn_yearage = 45"))
    ' concat_ws joins the four columns with spaces: 'P' for provisional, the user who saved it,
    ' 'Y' for hidden, and the technician.
    Assert.Equal("P U01 Y LT01", Site.Db("SELECT concat_ws(' ', tsc_checked, tsc_provusercode, tsc_resulthide, lt_code) FROM testresult WHERE bmc_slno = '1001' AND bmc_cnt = 3"))

    ' The reopened page is the base for the second post, so it carries the saved hidScanNo.
    Dim reopened As String = web.Get(Url)
    Dim fields As Dictionary(Of String, String) = Site.Fields(reopened)
    Assert.Equal("CT BRAIN PLAIN", fields("txtReportNameEdit"))
    Assert.Equal("<p>Typed findings</p>", fields("ckFormContent"))
    Assert.Equal("<p>Typed footer</p>", fields("txtFooterNote"))
    Assert.Equal("DR. BEENA THOMAS", fields("txtAprovDoctor"))
    Assert.Equal("on", fields("chkProvisional"))
    Assert.Equal("on", fields("chkHideResult"))
    Assert.Equal(scanNo, fields("hidScanNo"))

    ' Nothing removes chkProvisional, as a browser leaves out an unchecked box.
    Dim again As New Dictionary(Of String, String) From {{"ckFormContent", "<p>Changed findings</p>"}, {"chkProvisional", Nothing}}
    Assert.Contains("Data saved successfully", web.PostBack(Url, reopened, "BtnTempSaveButton", again))
    ' Still one row, so the second save updated the row rather than adding one.
    Assert.Equal("1", Site.Db("SELECT count(*) FROM scanresult WHERE bmc_slno = '1001' AND bmc_cnt = 3"))
    Assert.Equal("<p>Changed findings</p>", Site.Db("SELECT scandata FROM scanresult WHERE scan_no = @p0", CInt(scanNo)))
    ' With provisional unchecked, tsc_checked becomes 'N'.
    Assert.Equal("N", Site.Db("SELECT tsc_checked FROM testresult WHERE bmc_slno = '1001' AND bmc_cnt = 3"))
  End Sub

  <Fact>
  Public Sub RefusesWithoutTechnicianReportOrApprovingDoctor()
    ' The count before is compared at the end, so none of the refusals may add a row.
    Dim before As String = Site.Db("SELECT count(*) FROM scanresult")
    Dim clerk As New Site("U02")
    Dim noTechnician As String = Site.Entry("R", "1003", 1, "R01")
    ' U02's post of this entry carries no technician, so the save is refused.
    Assert.Contains("ShowError('Warning','Please select lab technician');", clerk.PostBack(noTechnician, clerk.Get(noTechnician), "BtnTempSaveButton", Choices("<p>x</p>")))
    Dim web As New Site("U01")
    Dim noReport As Dictionary(Of String, String) = Choices("<p>x</p>")
    noReport("txtReportNameEdit") = ""
    Assert.Contains("ShowError('Warning','Please select report name');", web.PostBack(Url, web.Get(Url), "BtnTempSaveButton", noReport))
    Dim noDoctor As Dictionary(Of String, String) = Choices("<p>x</p>")
    noDoctor("txtAprovDoctor") = ""
    ' Both the shown name and the hidden code are cleared.
    noDoctor("hidAprovDoctor") = ""
    Assert.Contains("ShowError('Warning','Please select approved doctor');", web.PostBack(Url, web.Get(Url), "BtnTempSaveButton", noDoctor))
    Assert.Equal(before, Site.Db("SELECT count(*) FROM scanresult"))
  End Sub

  <Fact>
  Public Sub RefusesAVerifiedResult()
    Dim web As New Site("U01")
    Dim url As String = Site.Entry("L", "1002", 2, "L01")
    ' The L entry of bill 1002, count 2, is already verified.
    Dim html As String = web.PostBack(url, web.Get(url), "BtnTempSaveButton", New Dictionary(Of String, String) From {{"ckFormContent", "<p>Overwritten</p>"}})
    Assert.Contains("ShowError('Warning','Cannot save the result, BIOPSY is already verified ');", html)
    ' The verified findings remain as they were.
    Assert.Equal("<p>Verified biopsy findings.</p>", Site.Db("SELECT scandata FROM scanresult WHERE bmc_slno = '1002' AND bmc_cnt = 2"))
  End Sub

  <Fact>
  Public Sub ClearEmptiesReportAndEditors()
    Dim web As New Site("U01")
    Dim url As String = Site.Entry("R", "1001", 2, "R02")
    ' btnClear returns the page with the report and editor fields empty.
    Dim fields As Dictionary(Of String, String) = Site.Fields(web.PostBack(url, web.Get(url), "btnClear"))
    For Each name As String In {"txtReportNameEdit", "hidFormCode", "ckFormContent", "txtImpression", "txtFooterNote"}
      Assert.Equal("", fields(name))
    Next
  End Sub
End Class
