''' <summary>Print and View Previous, and the preview page they open.</summary>
Public Class PrintTests
  ''' <summary>
  ''' The page is fetched and the named button posted with its fields unchanged; the reply holds the
  ''' page's startup script.
  ''' </summary>
  Private Shared Function Click(ByVal web As Site, ByVal url As String, ByVal button As String) As String
    Return web.PostBack(url, web.Get(url), button)
  End Function

  <Fact>
  Public Sub PrintOpensThePreviewOfTheEnteredResult()
    Dim web As New Site("U01")
    ' The preview is then fetched with the same client, whose cookies carry the sign-in.
    Assert.Contains("PrintPreview('ResultPrintPreview.aspx?Page=ResultPrint');", Click(web, Site.Entry("R", "1001", 2, "R02"), "btnPrint"))
    Dim preview As String = web.Get("/LabResult/ResultPrintPreview.aspx?Page=ResultPrint")
    Assert.Contains("BL/26/1001", preview)
    Assert.Contains("CHEST PA NORMAL", preview)
    Assert.Contains("<p>Saved chest findings.</p>", preview)
    Assert.Contains("<p>Saved chest impression.</p>", preview)
    Assert.Contains("<p>Saved chest footer.</p>", preview)
    ' Exactly one PrintResult block means only this entry's result is printed.
    Assert.Single(Regex.Matches(preview, "class=""PrintResult"""))
  End Sub

  <Fact>
  Public Sub PrintShowsHiddenResultsOnlyWithTheRightAndNeverBlockedOnes()
    Dim web As New Site("U01")
    ' U01 may print bill 1002's hidden result.
    Click(web, Site.Entry("R", "1002", 1, "R03"), "btnPrint")
    Assert.Contains("<strong>Saved</strong> CT findings.", web.Get("/LabResult/ResultPrintPreview.aspx?Page=ResultPrint"))
    ' U02 has no right to hidden results and is refused.
    Assert.Contains("ShowError('Warning','Sorry You Have No Permission To View Hidden Results ');", Click(New Site("U02"), Site.Entry("R", "1002", 1, "R03"), "btnPrint"))
    ' Count 3 is blocked and is refused even for U01.
    Assert.Contains("ShowError('Warning','Sorry you have no permission to view hidden or blocked results ');", Click(web, Site.Entry("R", "1002", 3, "R02"), "btnPrint"))
    ' Bill 1003 has no entry-completed result to print.
    Assert.Contains("ShowError('Warning','Entry completed results not found ');", Click(web, Site.Entry("R", "1003", 1, "R01"), "btnPrint"))
  End Sub

  <Fact>
  Public Sub ViewPreviousListsTheBillsResults()
    Dim clerk As New Site("U02")
    ' Clerk U02 sees the biopsy but not the hidden CT result, and neither user sees blocked
    ' findings.
    Assert.Contains("PrintPreview('ResultPrintPreview.aspx?Page=ResultPreview&PrintStat=N&Mode=P');", Click(clerk, Site.Entry("R", "1002", 1, "R03"), "btnViewpreResult"))
    Dim preview As String = clerk.Get("/LabResult/ResultPrintPreview.aspx?Page=ResultPreview&PrintStat=N&Mode=P")
    Assert.Contains("BIOPSY REPORT", preview)
    Assert.DoesNotContain("CT BRAIN PLAIN", preview)
    Assert.DoesNotContain("Blocked chest findings", preview)
    Dim web As New Site("U01")
    Click(web, Site.Entry("R", "1002", 1, "R03"), "btnViewpreResult")
    preview = web.Get("/LabResult/ResultPrintPreview.aspx?Page=ResultPreview&PrintStat=N&Mode=P")
    Assert.Contains("BIOPSY REPORT", preview)
    ' U01 also sees the hidden CT result.
    Assert.Contains("CT BRAIN PLAIN", preview)
    Assert.DoesNotContain("Blocked chest findings", preview)
    Assert.Contains("ShowError('Warning','No result found ');", Click(web, Site.Entry("R", "1003", 1, "R01"), "btnViewpreResult"))
  End Sub
End Class
