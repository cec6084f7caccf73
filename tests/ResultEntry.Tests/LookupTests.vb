''' <summary>Report form, technician and approving doctor look-ups (LoadAjax) and loading a report template (btnLoad).</summary>
Public Class LookupTests
  ''' <summary>
  ''' LoadAjax takes one paramData dictionary of Type, sFilter and ResultType, and answers with
  ''' script text in "d". The result type defaults to "R".
  ''' </summary>
  Private Shared Function Lookup(ByVal web As Site, ByVal type As String, ByVal filter As String, Optional ByVal resultType As String = "R") As String
    Return web.PageMethod("LoadAjax", New With {.paramData = New Dictionary(Of String, String) From {{"Type", type}, {"sFilter", filter}, {"ResultType", resultType}}}).GetString()
  End Function

  <Fact>
  Public Sub ListsActiveReportFormsOfTheResultType()
    Dim web As New Site("U01")
    Dim radiology As String = Lookup(web, "FormName", "abdomen")
    Assert.Contains("InsertForm('USG-ABDOMEN NORMAL','ABDOMEN NORMAL','1');", radiology)
    ' The typed text is shown in red in the typed case, so "abdomen" inside "USG-ABDOMEN FATTY
    ' LIVER" matches whatever its case.
    Assert.Contains("USG-<span style='color:red'>abdomen</span> FATTY LIVER", radiology)
    Assert.DoesNotContain("OLD FORMAT", radiology)
    ' Even an empty filter, which lists every R form, must not bring in the lab biopsy forms.
    Assert.DoesNotContain("BIOPSY", Lookup(web, "FormName", ""))
    Dim lab As String = Lookup(web, "FormName", "", "L")
    Assert.Contains("HISTO-BIOPSY REPORT", lab)
    Assert.Contains("HISTO-FNAC REPORT", lab)
    Assert.DoesNotContain("USG-", lab)
    ' No match gives the text "No Data Found" rather than an empty answer.
    Assert.Contains("No Data Found", Lookup(web, "FormName", "nothing like it"))
    ' A Site made without a user code has no sign-in, so the page method answers "Session
    ' Expired".
    Assert.Contains("Session Expired", Lookup(New Site(), "FormName", "abdomen"))
  End Sub

  ''' <summary>
  ''' Form 2 is expected as bare fragments and form 1 as paragraphs; Contains lets the surrounding
  ''' markup vary.
  ''' </summary>
  <Theory>
  <InlineData("2", "<strong>Liver</strong>: enlarged, bright echotexture.", "Grade I fatty liver.", "Rtf footer.")>
  <InlineData("1", "<p><b>Liver</b>: normal in size and echotexture.</p>", "<p>Normal study.</p>", "<p>Ultrasound footer.</p>")>
  Public Sub LoadsTheChosenTemplateIntoTheEditors(ByVal formId As String, ByVal content As String, ByVal impression As String, ByVal footer As String)
    Dim web As New Site("U01")
    Dim url As String = Site.Entry("R", "1001", 1, "R01")
    ' The GET supplies view state and fields. btnLoad is posted with hidFormCode set to the chosen
    ' id, and the reply's textareas are read back.
    Dim fields As Dictionary(Of String, String) = Site.Fields(web.PostBack(url, web.Get(url), "btnLoad", New Dictionary(Of String, String) From {{"hidFormCode", formId}}))
    Assert.Contains(content, fields("ckFormContent"))
    Assert.Contains(impression, fields("txtImpression"))
    Assert.Contains(footer, fields("txtFooterNote"))
  End Sub

  <Fact>
  Public Sub TemplateOfAnotherResultTypeIsNotLoaded()
    Dim web As New Site("U01")
    Dim url As String = Site.Entry("L", "1001", 1, "R01")
    Dim html As String = web.PostBack(url, web.Get(url), "btnLoad", New Dictionary(Of String, String) From {{"hidFormCode", "1"}})
    ' Template 1 is listed for R; loading it from an L entry gives a warning script instead.
    Assert.Contains("ShowError('Warning','Failed to load template.');", html)
  End Sub

  <Fact>
  Public Sub ListsMatchingActiveTechnicians()
    Dim web As New Site("U01")
    Dim list As String = Lookup(web, "LBTechnician", "raj")
    Assert.Contains("InsertTechnicians('RAJESH KUMAR','LT01');", list)
    ' RAJAN OLD matches "raj" too, yet it is absent.
    Assert.DoesNotContain("RAJAN OLD", list)
    Assert.Contains("No Data Found", Lookup(web, "LBTechnician", "zzz"))
  End Sub

  <Fact>
  Public Sub ListsPathologistsWhereTheLabSaysSoElseActiveDoctors()
    ' For U01 the approving list holds pathologists D02 and D03 without ANIL. For U02 it is the
    ' active doctors matching "anil", without BEENA or DEEPA.
    Dim pathologists As String = Lookup(New Site("U01"), "AproveDoctor", "dr")
    Assert.Contains("InsertDoctor('DR. BEENA THOMAS','D02');", pathologists)
    Assert.Contains("InsertDoctor('DR. CHANDRAN NAIR','D03');", pathologists)
    Assert.DoesNotContain("ANIL", pathologists)
    Dim doctors As String = Lookup(New Site("U02"), "AproveDoctor", "anil")
    Assert.Contains("InsertDoctor('DR. ANIL KUMAR','D01');", doctors)
    Assert.DoesNotContain("DEEPA", doctors)
    Assert.DoesNotContain("BEENA", doctors)
  End Sub
End Class
