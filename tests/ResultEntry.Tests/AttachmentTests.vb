''' <summary>Image attachments: UploadImage, the list on the screen, DeleteImage.</summary>
Public Class AttachmentTests
  ''' <summary>
  ''' These fixed bytes are sent by every upload. They are then compared with the bytes fetched back
  ''' from the stored image's URL.
  ''' </summary>
  Private Shared ReadOnly Png As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP8z8DwHwAFBQIAX8jx0gAAAABJRU5ErkJggg==")

  ''' <summary>
  ''' Calls the UploadImage page method with the bytes in base64. It returns the answer's Flag
  ''' property, or "" when the answer has none.
  ''' </summary>
  Private Shared Function Upload(ByVal web As Site, ByVal ext As String, ByVal ptNo As String, ByVal bmcSlno As String, ByVal billDate As String, Optional ByVal pdCode As String = "R01") As String
    Dim answer = web.PageMethod("UploadImage", New With {.data = Convert.ToBase64String(Png), ext, .bmcslno = bmcSlno, .billdate = billDate, .ptno = ptNo, .pdcode = pdCode})
    Return If(answer.TryGetProperty("Flag", Nothing), answer.GetProperty("Flag").GetString(), "")
  End Function

  Private Shared Function Thumbnails(ByVal web As Site, ByVal url As String) As List(Of String)
    ' Collects the src of each <img src='...'> in the page at url, in page order.
    Return Regex.Matches(web.Get(url), "<img src='([^']+)'").Select(Function(m) m.Groups(1).Value).ToList()
  End Function

  <Fact>
  Public Sub UploadsIntoThePatientsOwnStorageAndListsIt()
    Dim web As New Site("U01")
    Assert.Equal("Success", Upload(web, "png", "P1003", "1003", "03/12/2026"))
    Dim fileName As String = Site.Db("SELECT rac_filename FROM radiologyattachment WHERE pt_no = 'P1003' AND bmc_slno = '1003' AND pd_code = 'R01' AND mo_code = 'LR' ORDER BY rac_slno DESC LIMIT 1")
    ' The name is made of the bill serial, the patient number, and the bill date's digits without
    ' slashes ("03/12/2026" gives 03122026) followed by six more digits. Then come 14 digits and
    ' the extension as given.
    Assert.Matches("^1003_P1003_03122026\d{6}_\d{14}\.png$", fileName)
    ' P1003's image is expected under the store2 path, its own storage, rather than the
    ' hospital's.
    Dim image As String = Site.Root & "/ftpfiles/store2/PatientDocs/P1003/LabresultFormattedFormImages/" & fileName
    Assert.Contains(image, Thumbnails(web, Site.Entry("R", "1003", 1, "R01")))
    Assert.Equal(Png, web.Client.GetByteArrayAsync(image).Result)
  End Sub

  <Fact>
  Public Sub ListUsesHospitalStorageWhenThePatientsRowHasNoPath()
    Dim web As New Site("U01")
    ' The upper-case "PNG" extension is accepted. The expected URL for P1002 has no store2 part,
    ' which matches the hospital storage named in the test.
    Assert.Equal("Success", Upload(web, "PNG", "P1002", "1002", "02/12/2026", "R03"))
    Dim image As String = Thumbnails(web, Site.Entry("R", "1002", 1, "R03")).Single()
    Assert.StartsWith(Site.Root & "/ftpfiles/PatientDocs/P1002/LabresultFormattedFormImages/1002_P1002_02122026", image)
    Assert.Equal(Png, web.Client.GetByteArrayAsync(image).Result)
  End Sub

  <Fact>
  Public Sub DeleteRemovesFileAndRow()
    Dim web As New Site("U01")
    Assert.Equal("Success", Upload(web, "jpg", "P1003", "1003", "03/12/2026"))
    Dim image As String = Thumbnails(web, Site.Entry("R", "1003", 1, "R01")).Last()
    Dim fileName As String = image.Substring(image.LastIndexOf("/") + 1)
    ' The same delete from a Site built without a user code answers "Failure", and the file can
    ' still be fetched afterwards.
    Assert.Equal("Failure", New Site().PageMethod("DeleteImage", New With {.imageName = fileName, .ptno = "P1003", .bmcslno = "1003", .pdcode = "R01"}).GetString())
    Assert.Equal(Png, web.Client.GetByteArrayAsync(image).Result)
    Assert.Equal("Success", web.PageMethod("DeleteImage", New With {.imageName = fileName, .ptno = "P1003", .bmcslno = "1003", .pdcode = "R01"}).GetString())
    ' Site.Db returns the scalar as text, so the count is compared with "0".
    Assert.Equal("0", Site.Db("SELECT count(*) FROM radiologyattachment WHERE rac_filename = @p0", fileName))
    Assert.Equal(Net.HttpStatusCode.NotFound, web.Client.GetAsync(image).Result.StatusCode)
    Assert.DoesNotContain(image, Thumbnails(web, Site.Entry("R", "1003", 1, "R01")))
  End Sub

  <Fact>
  Public Sub RefusesDisallowedTypesAndPathCharacters()
    Dim web As New Site("U01")
    ' The row count is taken first so that the check at the end proves that none of the refused
    ' calls stored a row.
    Dim before As String = Site.Db("SELECT count(*) FROM radiologyattachment")
    ' A "txt" extension is refused. So are an upload from a Site with no user code, "../" in the
    ' patient number, "/" in the bill serial, and a delete whose name holds "../".
    Assert.Equal("Failure", Upload(web, "txt", "P1001", "1001", "01/12/2026"))
    Assert.Equal("Failure", Upload(New Site(), "png", "P1003", "1003", "03/12/2026"))
    Assert.Equal("Failure", Upload(web, "png", "../P1001", "1001", "01/12/2026"))
    Assert.Equal("Failure", Upload(web, "png", "P1001", "10/01", "01/12/2026"))
    Assert.Equal("Failure", web.PageMethod("DeleteImage", New With {.imageName = "../x.png", .ptno = "P1001", .bmcslno = "1001", .pdcode = "R01"}).GetString())
    Assert.Equal(before, Site.Db("SELECT count(*) FROM radiologyattachment"))
  End Sub
End Class
