''' <summary>The screen in headless Chromium: live editors and the client script.</summary>
Public Class BrowserTests
  ''' <summary>
  ''' All three CKEditor instances must report 'ready' before the tests read or set editor data.
  ''' </summary>
  Private Const EditorsReady As String = "['ckFormContent', 'txtImpression', 'txtFooterNote'].every(function (n) { return CKEDITOR.instances[n].status == 'ready'; })"

  ''' <summary>
  ''' Opening the entry path without a session lands on the sign-in form, and submitting it returns
  ''' to the entry page, as WithoutSessionGoesToSignInAndBack shows.
  ''' </summary>
  Private Shared Function SignedIn(ByVal userCode As String, ByVal entry As String) As Browser
    Dim browser As New Browser()
    browser.Open(entry)
    ' The sign-in form must exist before it is filled.
    browser.WaitFor("document.getElementsByName('UserCode').length")
    browser.Run("document.getElementsByName('UserCode')[0].value = '" & userCode & "'; document.forms[0].submit();")
    ' CKEDITOR is checked first so that the instance lookups are not reached before the script
    ' loads.
    browser.WaitFor("window.CKEDITOR && " & EditorsReady)
    Return browser
  End Function

  ''' <summary>Types the text into the input as keys would: value set, then a keyup.</summary>
  Private Shared Function Type(ByVal id As String, ByVal text As String) As String
    ' The text goes inside single quotes as given, so it must not hold a quote. The keyup bubbles,
    ' so handlers bound on ancestors fire too.
    Return "var input = document.getElementById('" & id & "'); input.value = '" & text & "'; input.dispatchEvent(new KeyboardEvent('keyup', { bubbles: true }));"
  End Function

  <Fact>
  Public Sub EditorsAreLiveWithTheResult()
    ' Bill 1001, count 2, holds a saved HTML result.
    Using browser As Browser = SignedIn("U01", Site.Entry("R", "1001", 2, "R02"))
      Assert.Equal("<p>Saved chest findings.</p>", browser.Run("CKEDITOR.instances.ckFormContent.getData().trim()"))
      Assert.Equal("<p>Saved chest footer.</p>", browser.Run("CKEDITOR.instances.txtFooterNote.getData().trim()"))
    End Using
  End Sub

  <Fact>
  Public Sub PickingAReportFillsTheEditorsAndSaveStoresThem()
    Using browser As Browser = SignedIn("U01", Site.Entry("R", "1001", 3, "R03"))
      browser.Run(Type("txtAprovDoctor", "beena"))
      ' The doctor list fills from a server look-up, so it is waited for.
      browser.WaitFor("$('#txtAprovDoctorList a').length")
      browser.Run("$('#txtAprovDoctorList a')[0].click()")
      ' The typed "beena" matches DR. BEENA THOMAS (D02, per LookupTests), and clicking the entry
      ' stores the code in the hidden field.
      Assert.Equal("D02", browser.Run("$('#hidAprovDoctor').val()"))
      ' The answer to the empty text comes two seconds late, after the answer to "normal": it is dropped.
      browser.Run("$.ajax = (function (ajax) { return function (o) { if (o.data.indexOf('""sFilter"":""""') > 0) { var done = o.success; o.success = function (d) { setTimeout(function () { done(d); window.late = true; }, 2000); }; } return ajax(o); }; })($.ajax);")
      ' The empty text is sent before "normal", so its request is issued first but, through the
      ' patched $.ajax, answered last.
      browser.Run(Type("txtReportNameEdit", ""))
      browser.Run(Type("txtReportNameEdit", "normal"))
      ' This waits for both the list and the late reply, so the checks below see the list after
      ' the stale answer has arrived.
      browser.WaitFor("$('#txtReportNameEditList a').length && window.late")
      Assert.Equal("normal", browser.Run("$('#txtReportNameEditList span').first().text()"))
      ' No link lacks "NORMAL", so the late, unfiltered answer did not replace the filtered list.
      Assert.Equal("0", browser.Run("$('#txtReportNameEditList a').filter(function () { return $(this).text().toUpperCase().indexOf('NORMAL') < 0; }).length"))
      browser.Run("$('#txtReportNameEditList a')[0].click()")
      ' Picking the template reloads the editors; 'echotexture' appears in template 1's findings
      ' in LookupTests.
      browser.WaitFor("CKEDITOR.instances.ckFormContent.getData().indexOf('echotexture') > 0 && " & EditorsReady)
      Assert.Equal("<p>Ultrasound footer.</p>", browser.Run("CKEDITOR.instances.txtFooterNote.getData().trim()"))
      browser.Run("CKEDITOR.instances.ckFormContent.setData('<p>Seen in the browser</p>')")
      browser.Run("$('#btnSave').click()")
      ' The trailing space belongs to the message as the page writes it.
      browser.WaitFor("$('#divMessage').text() == 'Data saved successfully '")
      ' The database row shows that the editor text set by script was posted on save.
      Assert.Equal("<p>Seen in the browser</p>", Site.Db("SELECT scandata FROM scanresult WHERE bmc_slno = '1001' AND bmc_cnt = 3").Trim())
      browser.WaitFor(EditorsReady)
    End Using
  End Sub

  <Fact>
  Public Sub ButtonsOpenPopupsAndCloseClosesTheWindow()
    Using browser As Browser = SignedIn("U01", Site.Entry("R", "1001", 2, "R02"))
      ' window.open is wrapped to record each URL while still opening the window.
      browser.Run("window.opened = []; window.open = (function (open) { return function (url) { opened.push(url); return open.apply(window, arguments); }; })(window.open);")
      browser.Run("$('#Anch_Diag_View').click()")
      ' Diagnosis View is recorded at once. Print goes through a server round trip (PrintTests),
      ' so its URL is waited for.
      Assert.Equal("DiagnosisView.aspx?PtNo=P1001", browser.Run("opened[0]"))
      browser.Run("$('#btnPrint').click()")
      browser.WaitFor("opened.length == 2")
      Assert.Equal("ResultPrintPreview.aspx?Page=ResultPrint", browser.Run("opened[1]"))
      ' A window opened by script is one its own script may close. The trailing true makes the
      ' returned value a boolean, not a Window.
      browser.Run("window.child = window.open(location.href); true")
      ' child.$ ensures jQuery is loaded in the child before its button is clicked.
      browser.WaitFor("child.document.readyState == 'complete' && child.$")
      browser.Run("child.$('#btnclose').click()")
      browser.WaitFor("child.closed")
    End Using
  End Sub

  <Fact>
  Public Sub ChosenImageIsUploadedAndListed()
    ' Bill 1003, count 1, has no saved result.
    Using browser As Browser = SignedIn("U01", Site.Entry("R", "1003", 1, "R01"))
      ' A DataTransfer is how a script can fill input.files. The function builds a File from the
      ' embedded base64 bytes under the given name, then fires change.
      Dim choose As String = "(function (name) { var files = new DataTransfer(); files.items.add(new File([Uint8Array.from(atob('iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP8z8DwHwAFBQIAX8jx0gAAAABJRU5ErkJggg=='), function (c) { return c.charCodeAt(0); })], name)); " &
        "var input = document.getElementById('FupFname'); input.files = files.files; input.dispatchEvent(new Event('change', { bubbles: true })); })"
      ' The image count is taken first so that the upload must add exactly one image.
      Dim before As Integer = CInt(browser.Run("$('img').length"))
      browser.Run(choose & "('note.txt')")
      ' A .txt name is refused with a message before the .png is tried.
      browser.WaitFor("$('#divMessage').text() == 'Uploaded file type is not allowed'")
      browser.Run(choose & "('scan.png')")
      ' The new image must be the last one and actually loaded, with naturalWidth 1 as the check
      ' requires.
      browser.WaitFor("$('img').length == " & (before + 1) & " && $('img').last()[0].naturalWidth == 1")
    End Using
  End Sub
End Class
