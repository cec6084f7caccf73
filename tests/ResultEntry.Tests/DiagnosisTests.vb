''' <summary>The diagnosis popup.</summary>
Public Class DiagnosisTests
  <Fact>
  Public Sub ListsThePatientsDiagnosesOrSaysThereAreNone()
    Dim web As New Site("U02")
    Dim html As String = web.Get("/LabResult/DiagnosisView.aspx?PtNo=P1001")
    ' Line breaks and tabs are removed so that the row's cells match as one run of text; the dots
    ' in the date are regex wildcards.
    Assert.Matches("<td>K76.0</td><td>Fatty liver</td><td>02/11/2026</td>", html.Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, ""))
    Assert.Contains("Essential hypertension", html)
    Assert.DoesNotContain("Headache", html)
    ' P1003 has no diagnoses, so the page says so.
    Assert.Contains("No diagnosis found", web.Get("/LabResult/DiagnosisView.aspx?PtNo=P1003"))
  End Sub
End Class
