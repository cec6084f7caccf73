<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Opening the result entry screen for a billed test.</summary>
Public Class OpenScreenTests
  <Fact>
  Public Sub OpensWithHeaderAndSavedHtmlResult()
    ' Bill 1001, count 2, is an IP bill with a saved HTML result, opened by U01.
    Dim html As String = New Site("U01").Get(Site.Entry("R", "1001", 2, "R02"))
    Assert.Equal("P1001", Site.Text(html, "DivPtId"))
    Assert.Equal("Mr. JOHN MATHEW", Site.Text(html, "DivPtName"))
    Assert.Equal("Male/45 Y", Site.Text(html, "DivPtAge"))
    Assert.Equal("BL/26/1001", Site.Text(html, "DivBillNo"))
    Assert.Equal("S1002", Site.Text(html, "DivSample"))
    Assert.Equal("W102", Site.Text(html, "DivworkListNo"))
    Assert.Equal("DR. ANIL KUMAR", Site.Text(html, "DivDoctor"))
    Assert.Equal("DR. GEORGE VARGHESE", Site.Text(html, "DivRefDoctor"))
    Assert.Equal("MES General Hospital", Site.Text(html, "DivHospitalClinic"))
    Assert.Equal("X-RAY CHEST PA", Site.Text(html, "lblProcedure"))
    ' The patient type appears both as text and as a class next to "Legend".
    Assert.Matches("id=""DivpatType""[^>]*class=""IP Legend"">IP<", html)
    ' Here the sample time is shown on yellow. For count 1 it is red, and for U02's bill 1002 it
    ' has no colour at all.
    Assert.Matches("id=""DivSampleTime""[^>]*background-color:yellow;"">2 days", html)
    ' Fields gives what a browser would post, with checked boxes as "on".
    Dim fields As Dictionary(Of String, String) = Site.Fields(html)
    Assert.Equal("CHEST PA NORMAL", fields("txtReportNameEdit"))
    Assert.Equal("4", fields("hidFormCode"))
    Assert.Equal("<p>Saved chest findings.</p>", fields("ckFormContent"))
    Assert.Equal("<p>Saved chest impression.</p>", fields("txtImpression"))
    Assert.Equal("<p>Saved chest footer.</p>", fields("txtFooterNote"))
    Assert.Equal("DR. BEENA THOMAS", fields("txtAprovDoctor"))
    Assert.Equal("SUNITHA MENON", fields("txtLbTechnican"))
    Assert.Equal("on", fields("chkProvisional"))
    Assert.Equal("on", fields("ChkPanic"))
    Assert.Equal("on", fields("chkAbnormal"))
    ' Print is enabled here because a result is saved; without one it is disabled.
    Assert.DoesNotMatch("id=""btnPrint""[^>]*disabled", html)
    Assert.Contains("Allowed File Types: <b>JPG,JPEG,PNG</b>", html)
    Assert.Matches("id=""txtAprovDoctor""[^>]*class=""Mandatory""", html)
    ' The page script turns each of the three textareas into a CKEditor.
    For Each editor As String In {"ckFormContent", "txtImpression", "txtFooterNote"}
      Assert.Contains("CKEDITOR.replace(""" & editor & """", html)
    Next
  End Sub

  <Fact>
  Public Sub WithoutResultShowsDefaultFooterAndTechnician()
    Dim html As String = New Site("U01").Get(Site.Entry("R", "1001", 1, "R01"))
    Dim fields As Dictionary(Of String, String) = Site.Fields(html)
    ' With no saved result, the default footer is filled in, content is empty and the scan number
    ' is 0.
    Assert.Equal("<p>Kindly correlate clinically.</p>", fields("txtFooterNote"))
    Assert.Equal("", fields("ckFormContent"))
    Assert.Equal("0", fields("hidScanNo"))
    ' The technician is preset, both the name and the LT01 code.
    Assert.Equal("RAJESH KUMAR", fields("txtLbTechnican"))
    Assert.Equal("LT01", fields("hidLbCode"))
    Assert.Matches("id=""DivSampleTime""[^>]*background-color:red;", html)
    Assert.Matches("id=""btnPrint""[^>]*disabled", html)
  End Sub

  <Fact>
  Public Sub UserWithoutRightsSeesRtfResultConvertedAndLabBlocksHidden()
    ' U02 opens bill 1002, whose result is saved as RTF and hidden.
    Dim html As String = New Site("U02").Get(Site.Entry("R", "1002", 1, "R03"))
    Assert.Equal("Mrs. MARY JOSEPH", Site.Text(html, "DivPtName"))
    Assert.Matches("id=""DivpatType""[^>]*class=""OP Legend"">OP<", html)
    Dim fields As Dictionary(Of String, String) = Site.Fields(html)
    Assert.Contains("<strong>Saved</strong> CT findings.", fields("ckFormContent"))
    Assert.Contains("Saved CT impression.", fields("txtImpression"))
    ' The RTF is converted to HTML before it reaches the editor, so no \rtf text shows.
    Assert.DoesNotContain("\rtf", fields("ckFormContent"))
    Assert.Equal("<p>Saved CT footer.</p>", fields("txtFooterNote"))
    Assert.Equal("on", fields("chkHideResult"))
    ' Text returns Nothing when no element has the id, so Null means the sample and work-list
    ' blocks are not rendered.
    Assert.Null(Site.Text(html, "DivSample"))
    Assert.Null(Site.Text(html, "DivworkListNo"))
    Assert.Matches("id=""txtLbTechnican""[^>]*disabled", html)
    Assert.Matches("id=""btnPrint""[^>]*disabled", html)
    Assert.DoesNotMatch("id=""DivSampleTime""[^>]*background-color", html)
  End Sub

  <Fact>
  Public Sub OpensWhenTheBillHasNoIpOp()
    ' Shared data is changed here, so Finally restores 'O'. The assembly attribute runs tests one
    ' at a time, so no other test sees the NULL.
    Site.Db("UPDATE billmast SET bmc_ipop = NULL WHERE bmc_slno = '1003'")
    Try
      Dim html As String = New Site("U01").Get(Site.Entry("R", "1003", 1, "R01"))
      Assert.DoesNotContain("Error on loading result", html)
      ' With no IP/OP the type cell is present but empty.
      Assert.Equal("", Site.Text(html, "DivpatType"))
      ' This infant's age is shown in months and days.
      Assert.Equal("Female/3 M 12 D", Site.Text(html, "DivPtAge"))
    Finally
      Site.Db("UPDATE billmast SET bmc_ipop = 'O' WHERE bmc_slno = '1003'")
    End Try
  End Sub

  <Fact>
  Public Sub WithoutSessionGoesToSignInAndBack()
    Dim web As New Site()
    ' HttpClient follows the redirect, so RequestMessage holds the final sign-in URL.
    Dim response As HttpResponseMessage = web.Client.GetAsync(Site.Root & Site.Entry("R", "1001", 2, "R02")).Result
    Assert.Equal("/Login.aspx", response.RequestMessage.RequestUri.AbsolutePath)
    ' ReturnUrl is taken still URL-encoded and passed on unchanged.
    Dim returnUrl As String = Regex.Match(response.RequestMessage.RequestUri.Query, "ReturnUrl=([^&]+)").Groups(1).Value
    ' Signing in with a ReturnUrl leads on to the entry page, so its header appears.
    Dim html As String = web.Get("/Login.aspx?UserCode=U02&ReturnUrl=" & returnUrl)
    Assert.Equal("P1001", Site.Text(html, "DivPtId"))
  End Sub

  <Fact>
  Public Sub WithoutSubTestWarnsInsteadOfFailing()
    ' Unlike Entry, this URL has no Pdsubcode. The page warns but still renders the form.
    Dim html As String = New Site("U01").Get("/LabResult/ResultEntryFormatedForm.aspx?Result=R&BmcSlno=1001&bmcCnt=2&PdCode=R02")
    Assert.Contains("ShowError('Warning','Error on loading result');", html)
    Assert.Contains("id=""txtReportNameEdit""", html)
  End Sub
End Class
