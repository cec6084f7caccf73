Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Configuration
Imports SautinSoft


Partial Class LR_ResultEntryFormatedForm
  Inherits System.Web.UI.Page
  ''' <summary>
  ''' Shared business-layer instance used by LoadLabResult and by the verification check in
  ''' SaveTemplate. Other methods create their own LabResultBLL.
  ''' </summary>
  Dim _labBLL As New LabResultBLL()
  ''' <summary>
  ''' Helper used throughout the page for session checks, logging, date formatting and client-script
  ''' registration.
  ''' </summary>
  Dim _genFun As New GenFunction
  ''' <summary>
  ''' Filled only on the first request. On postbacks, ValidateImageData reads the upper-cased copy
  ''' kept in ViewState("sFileTypes").
  ''' </summary>
  Public sAllowedTypes As String
  ''' <summary>
  ''' Runs CheckSession on every request. Everything else runs only on the first request, because
  ''' the controls keep their values through ViewState on postback.
  ''' </summary>
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    _genFun.CheckSession()
    If Not IsPostBack Then
      ' Zero means no formatted result has been saved yet. LoadLabResult overwrites it with
      ' SCAN_NO when one exists, and the print-button rules test it.
      hidScanNo.Value = 0
      Dim ToolbarList As New ArrayList

      ' Each string array becomes one toolbar group in the two rich-text editors. A "-" entry is a
      ' separator inside its group.
      ToolbarList.Add(New String() {"Bold", "Italic", "Underline", "Strike", "-", "Subscript", "Superscript"})
      ToolbarList.Add(New String() {"JustifyLeft", "JustifyCenter", "JustifyRight", "JustifyBlock"})
      ToolbarList.Add(New String() {"Styles", "Format", "Font", "FontSize"})
      ToolbarList.Add(New String() {"TextColor", "BGColor"})
      ToolbarList.Add(New String() {"NumberedList", "BulletedList", "-", "Outdent", "Indent", "Blockquote", "CreateDiv", "IndentBlock"})


      txtImpression.config.toolbar = ToolbarList.ToArray
      txtFooterNote.config.toolbar = ToolbarList.ToArray
      ToolbarList = Nothing

      ' Order matters. LoadRights stores ViewState("Rights"), which LoadLabResult reads for the
      ' technician and print checks. LoadLabResult fills DivPtId, HidPD_CODE and HidBmcSlno, which
      ' LoadAttachments needs to find the patient's files.
      LoadRights()
      FillCompos()
      LoadLabResult()

      Dim objAppBLL As New AppsettingsBLL
      sAllowedTypes = objAppBLL.GetImageFileTypes
      ' When no file types are configured, ViewState("sFileTypes") stays unset and the
      ' allowed-types label is not shown.
      If sAllowedTypes.Trim <> "" Then
        ViewState("sFileTypes") = sAllowedTypes.ToUpper
        lblAllowedTypes.Text = "Allowed File Types: <b>" & sAllowedTypes & "</b>"
      End If
      LoadMandatoryFields()
      LoadAttachments()
    End If
  End Sub
#Region "Load Rights"
  ''' <summary>
  ''' Caches the user's menu rights for module "LR" as a DataTable in ViewState("Rights"). Later
  ''' code checks a right by counting rows whose CMENU_UNIQUEID equals a key. The lab parameters
  ''' also decide whether the worklist and sample panels are shown.
  ''' </summary>
  Private Sub LoadRights()
    Dim ObjMenuBLL As New MenuBLL
    Dim dtData As New DataTable
    dtData = ObjMenuBLL.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "LR", "S", "")
    Me.ViewState("Rights") = dtData
    Dim labBll As New LabResultBLL
    Dim paramBO As New LABParameterSettingDTO
    _genFun.CheckSession()
    paramBO = labBll.GetLabParameter(Session("HoCode"), Session("LbCode"))
    ' The worklist panel is shown only for "Y"; any other value, including empty, hides it.
    Select Case paramBO.WorkListRequired
      Case "Y"
        DivworkList.Visible = True
      Case Else
        DivworkList.Visible = False
    End Select

    ' The default is the opposite of the worklist: the sample panel is hidden only for "N" and
    ' shown for anything else.
    Select Case paramBO.SCRequired
      Case "N"
        DvSample.Visible = False
      Case Else
        DvSample.Visible = True
    End Select
  End Sub
#End Region

#Region "Composite Bind"
  ''' <summary>
  ''' Chooses the test description source from the Result request value. "L" reads lab test
  ''' descriptions and "R" reads radiology descriptions of type "R". Any other value, or no value,
  ''' leaves the cleared table.
  ''' </summary>
  Private Sub FillCompos()
    Dim labBll As New LabResultBLL
    Dim dt As New DataTable
    dt = labBll.GetFormatedReportType()
    dt.Clear()
    If Not IsNothing(Request("Result")) Then

      If Request("Result") = "L" Then
        dt = labBll.GetLabTestDescription(Session("HoCode"))

      ElseIf Request("Result") = "R" Then
        dt = labBll.GetRadiologyTestDescription(Session("HoCode"), "R")

      End If
    End If
  End Sub
#End Region

#Region "Load Result"
  ''' <summary>
  ''' Load result entry form for given bmcslno,bmcCNt
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub LoadLabResult()
    Try
      Dim dt As New DataTable
      Dim BmcSlno As String
      Dim BmcCnt As String
      Dim labcode As String
      Dim PDcode As String
      Dim pdsubcode As String
      Dim sCriteria As String = ""
      ' Identifiers come from the request (BmcSlno, bmcCnt, PdCode, Pdsubcode) and the lab code
      ' from the session. SaveTemplate and btnPrint read the same request values again on
      ' postback.
      BmcSlno = Request("BmcSlno")
      BmcCnt = Request("bmcCnt")
      labcode = Session("LbCode").ToString.Trim()
      PDcode = Request("PdCode") ' HidPD_CODE.Value.Trim
      pdsubcode = Request("Pdsubcode")
      ' Restricts the result lookup to the sub-procedure. Single quotes are doubled so the value
      ' stays one SQL string literal. If Pdsubcode is absent, Trim on Nothing throws and the Catch
      ' shows the load error.
      sCriteria = sCriteria & "AND  testresult.TSC_PDCODESUB = '" & pdsubcode.Trim.Replace("'", "''") & "'"
      ' HidBmcSlno is read later by LoadAttachments, after this method has returned.
      HidBmcSlno.Value = BmcSlno
      HidBmcCnt.Value = BmcCnt
      Dim ptname, PtAgeSex, PtSex As String

      ptname = ""
      PtAgeSex = ""

      ' All header fields below come from the first row of this result. When the result is empty,
      ' the header stays blank and only the rights checks at the end run.
      dt = _labBLL.GetNormalValueResult(BmcSlno, "", labcode, Session("HoCode"), PDcode, BmcCnt, "", sCriteria)


      If dt.Rows.Count > 0 Then
        HidBillDate.Value = IIf(Not IsDBNull(dt.Rows(0).Item("bmd_date")), _genFun.GetDateString(dt.Rows(0).Item("bmd_date"), "dd/MM/yyyy"), "")
        HidPD_CODE.Value = IIf(Not IsDBNull(dt.Rows(0).Item("TSC_PDCODESUB")), dt.Rows(0).Item("TSC_PDCODESUB"), "")
        DivBillNo.InnerText = IIf(Not IsDBNull(dt.Rows(0).Item("BM_NO")), dt.Rows(0).Item("BM_NO"), "")
        ' Joins salutation and name with ". " and then collapses a doubled dot. For example, alias
        ' "Mr." and name "ABC" first give "Mr.. ABC", which becomes "Mr. ABC".
        ptname = Replace((IIf(Not IsDBNull(dt.Rows(0).Item("Sac_Alias")), dt.Rows(0).Item("Sac_Alias"), "") & ". " & IIf(Not IsDBNull(dt.Rows(0).Item("PTC_NAME")), dt.Rows(0).Item("PTC_NAME"), "")), "..", ".")

        ' Builds the age from the non-zero parts only. For example, year 5, month 3 and day 0 give
        ' "5 Y 3 M "; a zero or null part is left out.
        If Not IsDBNull(dt.Rows(0).Item("PTN_YEARAGE")) Then
          If dt.Rows(0).Item("PTN_YEARAGE") > 0 Then
            PtAgeSex = PtAgeSex & dt.Rows(0).Item("PTN_YEARAGE").ToString & " Y "
          End If
        End If
        If Not IsDBNull(dt.Rows(0).Item("PTN_MONTHAGE")) Then
          If dt.Rows(0).Item("PTN_MONTHAGE") > 0 Then
            PtAgeSex = PtAgeSex & dt.Rows(0).Item("PTN_MONTHAGE").ToString & " M "
          End If
        End If
        If Not IsDBNull(dt.Rows(0).Item("PTN_dAYAGE")) Then
          If dt.Rows(0).Item("PTN_dAYAGE") > 0 Then
            PtAgeSex = PtAgeSex & dt.Rows(0).Item("PTN_dAYAGE").ToString & " D"
          End If
        End If

        DivDoctor.InnerText = IIf(Not IsDBNull(dt.Rows(0).Item("DOC_NAME")), dt.Rows(0).Item("DOC_NAME"), "")
        DivPtId.InnerText = IIf(Not IsDBNull(dt.Rows(0).Item("PT_NO")), dt.Rows(0).Item("PT_NO"), "")
        ' The legend class and text are set only for "I" or "O". Any other code leaves DivpatType
        ' unchanged.
        If Not IsDBNull(dt.Rows(0).Item("BMC_IPOP")) Then
          If dt.Rows(0).Item("BMC_IPOP").Trim.Length > 0 Then

            Select Case dt.Rows(0).Item("BMC_IPOP").Trim
              Case "I"
                DivpatType.Attributes.Add("class", "IP Legend")
                DivpatType.InnerText = "IP"
              Case "O"
                DivpatType.Attributes.Add("class", "OP Legend")
                DivpatType.InnerText = "OP"
            End Select
          End If
        End If


        ' Any code other than M, F or T, including O, is shown as "Other".
        Select Case dt.Rows(0).Item("PTC_SEX")
          Case "M"
            PtSex = "Male"
          Case "F"
            PtSex = "Female"
          Case "T"
            PtSex = "Transgender"
          Case "O"
            PtSex = "Other"
          Case Else
            PtSex = "Other"
        End Select

        DivPtName.InnerText = ptname
        ' For example, "Female/5 Y 3 M ".
        DivPtAge.InnerText = PtSex & "/" & PtAgeSex


        ' The raw sex code and the three age parts are kept in hidden fields because SaveTemplate
        ' copies them into the saved result. Null ages become 0.
        hidSex.Value = IIf(Not IsDBNull(dt.Rows(0).Item("PTC_SEX")), dt.Rows(0).Item("PTC_SEX"), "")
        hidDayAge.Value = IIf(Not IsDBNull(dt.Rows(0).Item("PTN_dAYAGE")), dt.Rows(0).Item("PTN_dAYAGE"), 0)
        hidMothAge.Value = IIf(Not IsDBNull(dt.Rows(0).Item("PTN_MONTHAGE")), dt.Rows(0).Item("PTN_MONTHAGE"), 0)
        hidYearAge.Value = IIf(Not IsDBNull(dt.Rows(0).Item("PTN_YEARAGE")), dt.Rows(0).Item("PTN_YEARAGE"), 0)
        ' Upper-cases "Mes " to "MES " in the hospital name. The replacement is case-sensitive.
        DivHospitalClinic.InnerText = IIf(Not IsDBNull(dt.Rows(0).Item("HospitalName")), dt.Rows(0).Item("HospitalName").ToString.Trim.Replace("Mes ", "MES "), "")
        DivSample.InnerHtml = IIf(Not IsDBNull(dt.Rows(0).Item("SMC_SLNO")), dt.Rows(0).Item("SMC_SLNO"), 0)
        DivSampleTime.InnerHtml = IIf(Not IsDBNull(dt.Rows(0).Item("Elapsetime")), dt.Rows(0).Item("Elapsetime"), "")

        ' Colours the elapsed-time box against the procedure duration. With Duration 60, an
        ' elapsed time of 70 exceeds it and turns red; 30 gives 30*2 = 60 >= 60 and turns yellow;
        ' 20 gives 40 < 60 and gets no colour. A duration of 0 or null turns the colouring off.
        Dim ActualElapse As Integer = IIf(Not IsDBNull(dt.Rows(0).Item("ActElapsetime")), dt.Rows(0).Item("ActElapsetime"), 0)
        Dim Duration As Integer = IIf(Not IsDBNull(dt.Rows(0).Item("Pdn_Duration")), dt.Rows(0).Item("Pdn_Duration"), 0)

        If Duration > 0 Then
          If Duration < ActualElapse Then
            DivSampleTime.Style.Add("background-color", "red")
          Else
            If (ActualElapse * 2) >= Duration Then
              DivSampleTime.Style.Add("background-color", "yellow")
            End If
          End If
        End If

        DivworkListNo.InnerText = IIf(Not IsDBNull(dt.Rows(0).Item("TSC_WORKLISTNO")), dt.Rows(0).Item("TSC_WORKLISTNO"), "")

        ' Only "P" marks the result as provisional. SaveTemplate writes "P" back only while the
        ' box is ticked.
        If dt.Rows(0).Item("TSC_CHECKED") = "P" Then
          chkProvisional.Checked = True
        Else
          chkProvisional.Checked = False
        End If

        If dt.Rows(0).Item("TSC_PANIC").ToString = "Y" Then
          ChkPanic.Checked = True
        Else
          ChkPanic.Checked = False
        End If
        If dt.Rows(0).Item("TSC_ABNORMAL").ToString = "Y" Then
          chkAbnormal.Checked = True

        Else
          chkAbnormal.Checked = False

        End If
        chkHideResult.Checked = dt.Rows(0).Item("TSC_RESULTHIDE").ToString = "Y"

        ' The user's default technician is shown first. If the result already has a technician
        ' (LT_CODE), the lookup below replaces it.
        Dim dtTechnicanDefault As DataTable
        dtTechnicanDefault = _labBLL.GetDefaultLabTechnician(Session("UserCode"))
        If dtTechnicanDefault.Rows.Count > 0 Then
          txtLbTechnican.Value = dtTechnicanDefault.Rows(0).Item("LTC_DESC")
          hidLbCode.Value = dtTechnicanDefault.Rows(0).Item("LT_CODE")
        End If

        If Not IsDBNull(dt.Rows(0).Item("LT_CODE")) Then
          Dim dtTechnican As DataTable
          dtTechnican = _labBLL.GetLabTechnician("", dt.Rows(0).Item("LT_CODE"))
          If dtTechnican.Rows.Count > 0 Then
            txtLbTechnican.Value = dtTechnican.Rows(0).Item("LTC_DESC")
            hidLbCode.Value = dt.Rows(0).Item("LT_CODE")
          End If
        End If


        lblProcedure.InnerText = IIf(Not IsDBNull(dt.Rows(0).Item("MainProcedure")), dt.Rows(0).Item("MainProcedure"), 0)
        RefDoctor.Value = IIf(IsDBNull(dt.Rows(0).Item("BMC_DOCODE")), "", dt.Rows(0).Item("BMC_DOCODE"))
        hidSalutatio.Value = IIf(IsDBNull(dt.Rows(0).Item("SA_CODE")), "", dt.Rows(0).Item("SA_CODE"))
        DivRefDoctor.InnerText = IIf(IsDBNull(dt.Rows(0).Item("RefDocotr")), "", dt.Rows(0).Item("RefDocotr"))


        ' Looks up a saved formatted result for this bill, count, procedure and sub-procedure. A
        ' returned row means the form was saved before, so its content, impression and approver
        ' are reloaded.
        Dim dtResult As New DataTable
        dtResult = _labBLL.GetScanResultResultEntry(BmcSlno, BmcCnt, PDcode, HidPD_CODE.Value.Trim, Session("HoCode"), Session("LbCode"), "N")

        If dtResult.Rows.Count > 0 Then
          btnPrint.Disabled = False
          ' hidScanNo and hidFormCode carry the saved scan number and form id into SaveTemplate
          ' and btnLoad.
          hidScanNo.Value = dtResult.Rows(0).Item("SCAN_NO")
          txtReportNameEdit.Value = dtResult.Rows(0).Item("REPORTNAME")
          hidFormCode.Value = dtResult.Rows(0).Item("FORMID")
          ' SRC_HTMLDATA "N" marks content stored as RTF, which is converted to HTML for the
          ' editors. Any other value means the stored text is already HTML and is used as is.
          If dtResult.Rows(0).Item("SRC_HTMLDATA") = "N" Then
            If Not IsDBNull(dtResult.Rows(0).Item("SCANDATA")) Then
              ckFormContent.Text = ConvertRtfToText(dtResult.Rows(0).Item("SCANDATA"), False, False)
            End If

            If Not IsDBNull(dtResult.Rows(0).Item("IMPRESSION")) Then
              txtImpression.Text = ConvertRtfToText(dtResult.Rows(0).Item("IMPRESSION"), False, False)
            End If
          Else
            If Not IsDBNull(dtResult.Rows(0).Item("SCANDATA")) Then
              ckFormContent.Text = dtResult.Rows(0).Item("SCANDATA")
            End If

            If Not IsDBNull(dtResult.Rows(0).Item("IMPRESSION")) Then
              txtImpression.Text = dtResult.Rows(0).Item("IMPRESSION")
            End If
          End If
          ' The approving doctor is restored only when a doctor code is stored. DOC_NAME is read
          ' from the same row.
          If Not IsDBNull(dtResult.Rows(0).Item("SRC_RADDOCODE")) Then
            txtAprovDoctor.Value = dtResult.Rows(0).Item("DOC_NAME")
            hidAprovDoctor.Value = dtResult.Rows(0).Item("SRC_RADDOCODE")
          End If

          Dim footerNotedt As DataTable
          Dim oBLL As New LabResultBLL
          ' The saved footer note comes from the interpretation data for this procedure. A null
          ' column clears the footer; when no row comes back, the footer keeps its current text.
          footerNotedt = oBLL.GetInterPretation(BmcSlno, BmcCnt, PDcode, PDcode, "N"c, "Y"c, "N")
          If Not footerNotedt Is Nothing AndAlso footerNotedt.Rows.Count > 0 Then
            If Not IsDBNull(footerNotedt.Rows(0).Item("interepretation")) Then
              txtFooterNote.Text = footerNotedt.Rows(0).Item("interepretation")
            Else
              txtFooterNote.Text = ""
            End If
          End If

        Else
          ' No saved result exists, so the footer is pre-filled from the procedure's default
          ' interpretation of type "F", and hidScanNo goes back to 0.
          Dim objLabLbl As New LabResultBLL
          Dim obj As Object = objLabLbl.LoadIntepretation(Request("PdCode"), HttpContext.Current.Session("HOCODE"), "F")
          If Not IsNothing(obj) AndAlso Len(obj.ToString) > 0 Then
            txtFooterNote.Text = obj.ToString
          Else
            txtFooterNote.Text = ""
          End If
          hidScanNo.Value = 0
        End If
      End If


      'Disabled filter added
      Dim flag As Integer = 0

      ' A right is granted when at least one row in ViewState("Rights") has that menu id.
      flag = DirectCast(Me.ViewState("Rights"), DataTable).Select("CMENU_UNIQUEID='ALLOW_LABTECH_CHANGE'").Count

      If flag > 0 Then
        txtLbTechnican.Disabled = False
      Else
        txtLbTechnican.Disabled = True
      End If


      flag = DirectCast(Me.ViewState("Rights"), DataTable).Select("CMENU_UNIQUEID='FORMATFRMPRNT_BEFOREAPRVL'").Count

      If flag > 0 Then
        btnPrint.Disabled = False
      Else
        btnPrint.Disabled = True
      End If

      ' This hidden-result check sets btnPrint in each branch, so it decides the button's final
      ' state. Without the right, printing is disabled. With it, printing is enabled only once a
      ' saved result exists (hidScanNo > 0).
      Dim flag1 As Integer = 0

      flag1 = DirectCast(Me.ViewState("Rights"), DataTable).Select("CMENU_UNIQUEID='ALLOW_TO_VIEW_HIDDEN_RESU'").Count

      If flag1 = 0 Then
        btnPrint.Disabled = True
      Else
        If Val(hidScanNo.Value) > 0 Then
          btnPrint.Disabled = False
        Else
          btnPrint.Disabled = True
        End If
      End If
    Catch ex As Exception
      ' Any failure during the load is logged and reported as a client warning. Controls filled
      ' before the failure keep their values.
      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
      _genFun.RunScript(Page, "ShowError('Warning','Error on loading result');", True)

    End Try
  End Sub
#End Region

#Region "Run Script"
  ''' <summary>
  ''' The key combines the current second with Rnd, so several scripts in one response get different
  ''' keys. ScriptManager emits a block only once for each type and key pair.
  ''' </summary>
  Private Sub RunScript(ByVal Script As String)
    ScriptManager.RegisterClientScriptBlock(Page, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
  End Sub
#End Region

#Region "Save and Load"

  ''' <summary>
  ''' SaveTemplate reports success or failure to the user itself, through client scripts.
  ''' </summary>
  Protected Sub BtnTempSaveButton_ServerClick(sender As Object, e As EventArgs) Handles BtnTempSaveButton.ServerClick
    SaveTemplate()
  End Sub

  ''' <summary>
  ''' Page method behind the autocomplete boxes. paramData must hold "Type" and "sFilter", plus
  ''' "ResultType" for form names. The reply is an HTML list whose links call InsertForm,
  ''' InsertTechnicians or InsertDoctor in the page script. A missing key raises an exception, which
  ''' becomes "Error Happens".
  ''' </summary>
  <WebMethod()> _
  Public Shared Function LoadAjax(ByVal paramData As Dictionary(Of String, String)) As String


    Dim objLab As New LabResultBLL
    Dim dt As New DataTable
    Dim Str As New StringBuilder
    Dim STRFINAL As String = ""
    Str.Append("")


    Try
      ' Without a user in the session, the only reply is a one-item list saying the session has
      ' expired.
      If Len(HttpContext.Current.Session("UserCode")) <= 0 Then
        Str.AppendLine("<Ul>")
        Str.AppendLine("<li><a><span style='color:red'>Session Expired</span></a><li>")
        Str.AppendLine("</Ul>")
        STRFINAL = Str.ToString
        Return STRFINAL
      End If

      Select Case paramData("Type")
        Case "FormName"

          ' Form lookups are limited to active procedures of the session hospital. For ResultType
          ' "L" these are procedures whose report type is "R"; otherwise they are procedures whose
          ' active group belongs to a category of type "R".
          Dim sCriteria As String = ""
          If paramData("sFilter").Trim.Length <= 0 Then

            If paramData("ResultType") = "L" Then

              Dim sQuery As String = "SELECT PRODESCRIPTION.PD_CODE FROM PRODESCRIPTION,vw_prodescription WHERE     PRODESCRIPTION.PDC_STATUS = 'Y'  AND PRODESCRIPTION.pd_code = vw_prodescription.pd_code  AND vw_prodescription.MH_CODE = '" & HttpContext.Current.Session("HoCode") & "'    AND PRODESCRIPTION.PDC_REPTYPE = 'R'"
              sCriteria = "  PD_CODE in (" & sQuery & ")"

            Else
              Dim sQuery As String = " SELECT PRODESCRIPTION.PD_CODE FROM PRODESCRIPTION, vw_prodescription, procategory, progroup  WHERE     PRODESCRIPTION.PDC_STATUS = 'Y' AND PRODESCRIPTION.pd_code = vw_prodescription.pd_code AND vw_prodescription.MH_CODE = '" & HttpContext.Current.Session("HoCode") & "' AND progroup.pg_code = prodescription.pg_code AND progroup.pc_code = procategory.pc_code AND pgc_status = 'Y' AND procategory.pcc_type = 'R'"
              sCriteria = "   PD_CODE in (" & sQuery & ")"

            End If

          End If

          ' A non-empty filter adds a case-insensitive substring match on REPORTNAME. Quotes in
          ' the filter are doubled for the SQL literal.
          If paramData("sFilter").Trim.Length > 0 Then
            If paramData("ResultType") = "L" Then
              Dim sQuery As String = "SELECT PRODESCRIPTION.PD_CODE FROM PRODESCRIPTION,vw_prodescription WHERE     PRODESCRIPTION.PDC_STATUS = 'Y'  AND PRODESCRIPTION.pd_code = vw_prodescription.pd_code  AND vw_prodescription.MH_CODE = '" & HttpContext.Current.Session("HoCode") & "'    AND PRODESCRIPTION.PDC_REPTYPE = 'R'"
              sCriteria = "   upper(REPORTNAME)  like '%" & paramData("sFilter").Trim.ToUpper.Replace("'", "''") & "%'  and PD_CODE in (" & sQuery & ")"
            Else
              Dim sQuery As String = " SELECT PRODESCRIPTION.PD_CODE FROM PRODESCRIPTION, vw_prodescription, procategory, progroup  WHERE     PRODESCRIPTION.PDC_STATUS = 'Y' AND PRODESCRIPTION.pd_code = vw_prodescription.pd_code AND vw_prodescription.MH_CODE = '" & HttpContext.Current.Session("HoCode") & "' AND progroup.pg_code = prodescription.pg_code AND progroup.pc_code = procategory.pc_code AND pgc_status = 'Y' AND procategory.pcc_type = 'R'"
              sCriteria = "  upper(REPORTNAME)  like '%" & paramData("sFilter").Trim.ToUpper.Replace("'", "''") & "%' and PD_CODE in (" & sQuery & ")"
            End If
          End If

          ' Appended in every case, so only forms with STATUS 'Y' are listed.
          sCriteria = sCriteria & " And  STATUS='Y' "
          dt = objLab.GetFormatedReportForm(sCriteria)

          If dt.Rows.Count > 0 Then
            Str.AppendLine("<Ul>")
          End If
          For Each row As DataRow In dt.Rows
            ' Each item shows "DATATYPE-REPORTNAME" with the filter text highlighted in red.
            ' Regex.Escape makes characters such as "." or "(" match literally, and IgnoreCase
            ' matches any letter case. The link passes the display text, the report name and
            ' FORMID to InsertForm.
            Str.AppendLine("<li><a href=""javascript:InsertForm('" & row.Item("DATATYPE") & "-" & row.Item("REPORTNAME").ToString.Replace("'", "\'") & "','" & row.Item("REPORTNAME").ToString.Replace("'", "\'") & "','" & row.Item("FORMID") & "');"">" & System.Text.RegularExpressions.Regex.Replace(row.Item("DATATYPE") & "-" & row.Item("REPORTNAME").ToString.Replace("'", "''"), Regex.Escape(paramData("sFilter")).Replace("'", "''"), "<span style='color:red'>" & paramData("sFilter").Replace("'", "''") & "</span>", RegexOptions.IgnoreCase) & "</a></li>")
          Next
          If dt.Rows.Count > 0 Then
            Str.AppendLine("</Ul>")
          Else
            Str.AppendLine("<Ul>")
            Str.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
            Str.AppendLine("</Ul>")
          End If


        Case "LBTechnician"
          ' The technician search passes the filter through unchanged. It lists LTC_DESC, with
          ' LT_CODE handed to InsertTechnicians.
          dt = objLab.GetLabTechnician(paramData("sFilter"), "")
          If dt.Rows.Count > 0 Then
            Str.AppendLine("<Ul>")
            For Each row As DataRow In dt.Rows
              Str.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTechnicians('" & row.Item("LTC_DESC").ToString.Replace("'", "\'") & "','" & row.Item("LT_CODE") & "');"">" & System.Text.RegularExpressions.Regex.Replace(row.Item("LTC_DESC").ToString, Regex.Escape(paramData("sFilter")), "<span style='color:red'>" & paramData("sFilter") & "</span>", RegexOptions.IgnoreCase) & "</a></li>")
            Next
            Str.AppendLine("</Ul>")
          Else
            Str.AppendLine("<Ul>")
            Str.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
            Str.AppendLine("</Ul>")
          End If
        Case "AproveDoctor"
          Dim sCriteria As New Criteria
          sCriteria.Clear()
          Dim paramBO As New LABParameterSettingDTO

          paramBO = New LabResultBLL().GetLabParameter(HttpContext.Current.Session("HoCode"), HttpContext.Current.Session("LbCode"))

          ' The lab setting formattedformpathologist chooses the doctor source. "Y" lists the
          ' hospital's pathologist-type approved doctors; "N" lists active doctors whose name
          ' matches the filter. Any other value adds nothing, so the reply is an empty string.
          Select Case paramBO.formattedformpathologist
            Case "Y"
              Dim sIsPathy As String = "Y"
              Dim Hocode As String = HttpContext.Current.Session("HoCode")

              dt = objLab.GetApprovedDoctorByType(sIsPathy, Hocode, paramData("sFilter"), "")

              If dt.Rows.Count > 0 Then
                Str.AppendLine("<Ul>")
                For Each row As DataRow In dt.Rows
                  Str.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & row.Item("DOC_NAME").ToString.Replace("'", "\'") & "','" & row.Item("DO_CODE") & "');"">" & System.Text.RegularExpressions.Regex.Replace(row.Item("DOC_NAME").ToString, Regex.Escape(paramData("sFilter")), "<span style='color:red'>" & paramData("sFilter") & "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                Next
                Str.AppendLine("</Ul>")
              Else
                Str.AppendLine("<Ul>")
                Str.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                Str.AppendLine("</Ul>")
              End If

            Case "N"
              Dim proBO As New DoctorBLL
              sCriteria.Add("Active", "=", "Y", " And ")
              ' The filter is upper-cased before the LIKE criterion. When no doctor matches, this
              ' branch returns an empty string instead of the "No Data Found" item.
              sCriteria.Add("DocName", "LIKE", paramData("sFilter").ToUpper, "")
              dt = proBO.RetrieveAsDt(sCriteria, "")

              If dt.Rows.Count > 0 Then
                Str.AppendLine("<Ul>")
              End If
              For Each row As DataRow In dt.Rows
                Str.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & row.Item("DocName").ToString.Replace("'", "\'") & "','" & row.Item("DoCode") & "');"">" & System.Text.RegularExpressions.Regex.Replace(row.Item("DocName").ToString, Regex.Escape(paramData("sFilter")), "<span style='color:red'>" & paramData("sFilter") & "</span>", RegexOptions.IgnoreCase) & "</a></li>")
              Next
              If dt.Rows.Count > 0 Then
                Str.AppendLine("</Ul>")
              End If
          End Select
      End Select
      STRFINAL = Str.ToString
    Catch ex As Exception
      Dim _genFun As New GenFunction
      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
      STRFINAL = "Error Happens"
    End Try
    Return STRFINAL
  End Function

  ''' <summary>
  ''' Validates the form in a fixed order: technician, then approving doctor when it is configured
  ''' as mandatory, then report name. It then saves through SaveFormatedFormResultEntry. The first
  ''' failed check shows a warning, focuses the field and returns False without saving.
  ''' </summary>
  Private Function SaveTemplate() As Boolean
    Dim obj As New FormatedFormResultDTO
    Dim labBll As New LabResultBLL
    Try
      _genFun.CheckSession()


      ' A technician counts as chosen if either the visible text or the hidden code is filled.
      If txtLbTechnican.Value.Trim.Length <= 0 And hidLbCode.Value.Trim.Length <= 0 Then

        RunScript("ShowError('Warning','Please select lab technician');")
        txtLbTechnican.Focus()
        Return False
      End If

      ' LoadMandatoryFields sets ViewState("Madatory") only when SRC_RADDOCODE is configured as
      ' mandatory for this screen. When it is Nothing, the approving doctor is optional.
      If Not IsNothing(Me.ViewState("Madatory")) AndAlso DirectCast(Me.ViewState("Madatory"), DataTable).Select("[MDC_SCREEN]='FORMATTED FORM RESULT ENTRY' AND [MDC_FIELD]='SRC_RADDOCODE'").Count > 0 Then
        If txtAprovDoctor.Value.Trim.Length <= 0 And hidAprovDoctor.Value.Trim.Length <= 0 Then
          RunScript("ShowError('Warning','Please select approved doctor');")
          txtAprovDoctor.Focus()

          Return False
        End If
      End If
      If txtReportNameEdit.Value.Trim.Length <= 0 And hdnReportId.Value.Trim.Length <= 0 Then
        RunScript("ShowError('Warning','Please select report name');")
        txtReportNameEdit.Focus()

        Return False
      End If
      ' The visible report name must be non-blank even when hdnReportId holds a value.
      If txtReportNameEdit.Value.Trim.Length <= 0 Then

        RunScript("ShowError('Warning','Please select report name');")
        txtReportNameEdit.Focus()
        Return False

      End If

      ' Patient and result details come from the hidden fields and header divs that LoadLabResult
      ' filled. The procedure code is read from the request and the sub-procedure from HidPD_CODE.
      ' SCAN_NO is 0 for a result that has not been saved yet.
      With obj
        .UserCode = Session("UserCode")
        .MultiHospitalCode = Session("HoCode")
        .bmc_cnt = Request("bmcCnt")
        .bmc_slno = Request("BmcSlno")

        .ou_code = Session("LbCode").ToString.Trim()
        .pd_code = Request("PdCode") 'HidPD_CODE.Value.Trim
        .tsc_pdcodesub = HidPD_CODE.Value.Trim
        .FORMID = hidFormCode.Value.Trim
        .IMPRESSION = txtImpression.Text
        .PT_NO = DivPtId.InnerText.Trim
        .PTC_PTNAME = DivPtName.InnerText.Trim
        .PTC_SEX = hidSex.Value.Trim
        .PTN_DAYAGE = hidDayAge.Value.Trim
        .PTN_MONTHAGE = hidMothAge.Value.Trim
        .PTN_YEARAGE = hidYearAge.Value.Trim
        .REFDO_CODE = RefDoctor.Value.Trim
        .SA_CODE = hidSalutatio.Value.Trim
        .SCAN_NO = hidScanNo.Value.Trim
        .SCANDATA = ckFormContent.Text
        .SRC_RADDOCODE = hidAprovDoctor.Value.Trim
        .LT_CODE = hidLbCode.Value.Trim
        ' TSC_CHECKED and TSC_ProvUserCode are set only when the provisional box is ticked;
        ' otherwise they keep the DTO's defaults.
        If chkProvisional.Checked = True Then
          .TSC_CHECKED = "P"
          .TSC_ProvUserCode = Session("UserCode")
        End If
        If chkHideResult.Checked = True Then
          .TSC_RESULTHIDE = "Y"
        Else
          .TSC_RESULTHIDE = "N"
        End If
        .FooterNote = txtFooterNote.Text
      End With

      obj = labBll.SaveFormatedFormResultEntry(obj)

      ' ReturnStatus "T" means the result was saved. "C" means it is already verified and was not
      ' saved, with ReturnRemarks naming it. Any other status is thrown and ends in the generic
      ' failure message.
      If obj.ReturnStatus = "T" Then

        ' Storing the returned scan number means any later save from this page sends it as
        ' SCAN_NO.
        hidScanNo.Value = obj.SCAN_NO
        _genFun.RunScript(Me, "ShowError('Info','Data saved successfully ')", True)

        Dim dtVerify As New DataTable
        ' After a save, printing is re-enabled from the bill's verification rows. If any row is
        ' hidden (tsc_resulthide 'Y'), printing needs the hidden-results right; with no hidden
        ' rows it is enabled. With no verification rows at all, the button keeps its state.
        dtVerify = _labBLL.GetResultVerification("", HttpContext.Current.Session("lbCode"), " and TESTRESULT.PDC_TESTREPTYPE in ('R') ", HttpContext.Current.Session("HoCode"), Request("BmcSlno"), "", False, False, False, "")
        If dtVerify.Rows.Count > 0 Then
          Dim flag As Integer = 0

          flag = DirectCast(Me.ViewState("Rights"), DataTable).Select("CMENU_UNIQUEID='ALLOW_TO_VIEW_HIDDEN_RESU'").Count

          Dim flg1 As Integer = dtVerify.Select("tsc_resulthide='Y'").Count
          If flg1 > 0 Then
            If flag > 0 Then
              btnPrint.Disabled = False
            Else
              btnPrint.Disabled = True
            End If
          Else
            btnPrint.Disabled = False
          End If
        End If
      ElseIf obj.ReturnStatus = "C" Then
        _genFun.RunScript(Me, "ShowError('Warning','Cannot save the result, " & obj.ReturnRemarks & " is already verified ');", True)
      Else
        Throw New Exception("Error on save")
      End If


    Catch ex As Exception
      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

      RunScript("ShowError('Warning','Failed to save .');")
      Return False
    Finally
    End Try
  End Function

  ''' <summary>
  ''' Loads the chosen form template, identified by FORMID in hidFormCode, into the three editors
  ''' and replaces their current text.
  ''' </summary>
  Protected Sub btnLoad_ServerClick(sender As Object, e As EventArgs) Handles btnLoad.ServerClick
    Try
      Dim labBLL As New LabResultBLL
      Dim dt As New DataTable
      Dim Criteria As String = ""

      ' The template lookup is limited to procedures of the session hospital, as in LoadAjax. A
      ' Result value other than "L" or "R" leaves the criteria empty.
      If Not IsNothing(Request("Result")) Then

        If Request("Result") = "L" Then
          Dim squery As String = "SELECT PRODESCRIPTION.PD_CODE FROM PRODESCRIPTION,vw_prodescription WHERE     PRODESCRIPTION.PDC_STATUS = 'Y'  AND PRODESCRIPTION.pd_code = vw_prodescription.pd_code  AND vw_prodescription.MH_CODE = '" & HttpContext.Current.Session("HoCode") & "'    AND PRODESCRIPTION.PDC_REPTYPE = 'R'"
          ' CInt fails on an empty or non-numeric hidFormCode. That exception, and an empty result
          ' at Rows(0), both end in the "Failed to load template" warning.
          Criteria = " FORMID=" & CInt(hidFormCode.Value.Trim) & "  and PD_CODE in (" & squery & ")"
        ElseIf Request("Result") = "R" Then
          Dim squery As String = " SELECT PRODESCRIPTION.PD_CODE FROM PRODESCRIPTION, vw_prodescription, procategory, progroup  WHERE     PRODESCRIPTION.PDC_STATUS = 'Y' AND PRODESCRIPTION.pd_code = vw_prodescription.pd_code AND vw_prodescription.MH_CODE = '" & HttpContext.Current.Session("HoCode") & "' AND progroup.pg_code = prodescription.pg_code AND progroup.pc_code = procategory.pc_code AND pgc_status = 'Y' AND procategory.pcc_type = 'R'"
          Criteria = " FORMID=" & CInt(hidFormCode.Value.Trim) & "  and PD_CODE in (" & squery & ")"
        End If
      End If

      dt = labBLL.GetFormatedReportForm(Criteria)


      ' As with saved results, "N" means the template parts are RTF and are converted. Otherwise
      ' they are HTML, and null parts become empty.
      If dt.Rows(0).Item("SRC_HTMLDATA") = "N" Then
        If Not IsDBNull(dt.Rows(0).Item("FORMATEDDATA")) Then
          ckFormContent.Text = ConvertRtfToText(dt.Rows(0).Item("FORMATEDDATA"), False, False)
        End If

        If Not IsDBNull(dt.Rows(0).Item("FORMATEDIMP")) Then
          txtImpression.Text = ConvertRtfToText(dt.Rows(0).Item("FORMATEDIMP"), False, False)
        End If
        If Not IsDBNull(dt.Rows(0).Item("Formatedfooter")) Then
          txtFooterNote.Text = ConvertRtfToText(dt.Rows(0).Item("Formatedfooter"), False, False)
        End If

      Else
        ckFormContent.Text = IIf(IsDBNull(dt.Rows(0).Item("FORMATEDDATA")), "", dt.Rows(0).Item("FORMATEDDATA"))
        txtImpression.Text = IIf(IsDBNull(dt.Rows(0).Item("FORMATEDIMP")), "", dt.Rows(0).Item("FORMATEDIMP"))
        txtFooterNote.Text = IIf(IsDBNull(dt.Rows(0).Item("Formatedfooter")), "", dt.Rows(0).Item("Formatedfooter"))
      End If
      txtLbTechnican.Focus()
    Catch ex As Exception
      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
      RunScript("ShowError('Warning','Failed to load template.');")
    Finally
      ' Runs on success and on failure, so the report name box is visible after every load
      ' attempt.
      txtReportNameEdit.Visible = True
    End Try
  End Sub
#End Region

#Region "rtf to html"
  ''' <summary>
  ''' Builds HTML by walking a late-bound rich-text control one character at a time; the argument
  ''' must expose Text, Select, SelectionFont and SelectedText. Bold, italic and underline tags open
  ''' and close as the style changes. A new span starts when the font name or size changes,
  ''' beginning from Arial 12pt.
  ''' </summary>
  Public Shared Function FromRtf(ByVal rtf As Object) As String
    Dim IsBold As Boolean = False
    Dim IsItalic As Boolean = False
    Dim IsUnderline As Boolean = False
    Dim priorFont As String = "Arial"
    Dim priorFontSize As Integer = 12
    Dim html As String = String.Format("<html>{0}<body>{0}" & "<div style=""text-align: left;""><span style=""font-family: Arial; font-size: 12pt;"">", vbCrLf)

    Dim i As Integer = 0
    While i < rtf.Text.Length


      ' Selecting one character makes SelectionFont and SelectedText describe that character.
      rtf.Select(i, 1)

      If rtf.SelectionFont.Bold AndAlso IsBold = False Then
        html += "<b>"
        IsBold = True
      ElseIf Not rtf.SelectionFont.Bold AndAlso IsBold Then
        html += "</b>"
        IsBold = False
      End If

      If rtf.SelectionFont.Italic AndAlso IsItalic = False Then
        html += "<i>"
        IsItalic = True
      ElseIf Not rtf.SelectionFont.Italic AndAlso IsItalic Then
        html += "</i>"
        IsItalic = False
      End If

      If rtf.SelectionFont.Underline AndAlso IsUnderline = False Then
        html += "<u>"
        IsUnderline = True
      ElseIf Not rtf.SelectionFont.Underline AndAlso IsUnderline Then
        html += "</u>"
        IsUnderline = False
      End If

      If priorFont <> rtf.SelectionFont.FontFamily.Name Then
        ' The new span keeps the previous size; a size change is handled by the next check.
        html += String.Format("</span><span style=""font-family: {0}; font-size: {1}pt;"">", rtf.SelectionFont.FontFamily.Name, priorFontSize)
        priorFont = rtf.SelectionFont.FontFamily.Name
      End If

      If priorFontSize <> rtf.SelectionFont.SizeInPoints Then
        html += String.Format("</span><span style=""font-family: {0}; font-size: {1}pt;"">", priorFont, rtf.SelectionFont.SizeInPoints)
        priorFontSize = rtf.SelectionFont.SizeInPoints
      End If

      ' Special characters are replaced inside the control itself, then i moves past the inserted
      ' text. For "<", the control now holds "&lt;" (4 characters) at i, so i advances by 3 here
      ' and by 1 below, landing on the next original character.
      Dim fixSelectedText As String = rtf.SelectedText

      Select Case fixSelectedText
        Case vbCr, vbLf
          fixSelectedText = "<br />"
          i += "<br />".Length - 1
        Case "&"
          fixSelectedText = "&amp;"
          i += "&amp;".Length - 1
        Case "<"
          fixSelectedText = "&lt;"
          i += "&lt;".Length - 1
        Case ">"
          fixSelectedText = "&gt;"
          i += "&gt;".Length - 1
        Case " "
          fixSelectedText = "&nbsp;"
          i += "&nbsp;".Length - 1
      End Select
      rtf.SelectedText = fixSelectedText
      html += fixSelectedText
      i += 1
    End While

    Dim strFinal As String = html & String.Format("</span>{0}</body>{0}</html>", vbCrLf)
    Return strFinal


  End Function
  ''' <summary>
  ''' Converts RTF text to HTML with the SautinSoft RtfToHtml converter. On failure it logs the
  ''' error, queues a client warning and returns Nothing. Every call on this page passes False for
  ''' both font flags.
  ''' </summary>
  Public Function ConvertRtfToText(ByVal input As String, Optional ByVal ChangeFont As Boolean = False, Optional ByVal ChangeFontSize As Boolean = False) As String
    Dim html As String = String.Empty
    Dim conv As New SautinSoft.RtfToHtml.Converter()

    Try
      Dim r As New Random(My.Computer.Clock.TickCount)
      html = conv.ConvertString(input)

      ' Replaces every occurrence of "st1", "st2" and "st3" in the HTML with a prefix, the time
      ' (hhmmssfff) and a random number. This keeps these names different between conversions made
      ' in the same request.
      html = html.Replace("st1", "FST" & Format(Now, "hhmmssfff") & r.Next(1, 30000).ToString())
      html = html.Replace("st2", "SND" & Format(Now, "hhmmssfff") & r.Next(1, 30000).ToString())
      html = html.Replace("st3", "TRD" & Format(Now, "hhmmssfff") & r.Next(1, 30000).ToString())

      ' Optional normalisation: Times New Roman and Helvetica become Arial, and 12pt and 14pt drop
      ' to 10pt and 12pt. The 12pt replacement runs first, so text that starts at 14pt ends at
      ' 12pt and is not reduced a second time.
      If ChangeFont = True Then
        html = html.Replace("font-family: Times New Roman;", "font-family: Arial;")
        html = html.Replace("font-family: TIMES NEW ROMAN;", "font-family: Arial;")
        html = html.Replace("font-family: Helvetica;", "font-family: Arial;")
      End If

      If ChangeFontSize = True Then
        html = html.Replace("font-size: 12pt;", "font-size: 10pt;")
        html = html.Replace("font-size: 14pt;", "font-size: 12pt;")


      End If

    Catch ex As Exception
      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
      RunScript("ShowError('Warning','Failed to load labresult');")
      Return Nothing
    End Try

    Return html
  End Function

  ''' <summary>
  ''' Returns its argument unchanged.
  ''' </summary>
  Public Function NL2BR(ByVal someText As String) As String
    Return someText
  End Function
#End Region

#Region "Clear"
  ''' <summary>
  ''' Clears the chosen template and the editor contents. Technician, doctor and hidden patient
  ''' fields are kept, so a later save still has them.
  ''' </summary>
  Protected Sub btnClear_ServerClick(sender As Object, e As EventArgs) Handles btnClear.ServerClick
    txtReportNameEdit.Value = ""
    hidFormCode.Value = ""

    txtImpression.Text = ""
    ckFormContent.Text = ""
    txtFooterNote.Text = ""
  End Sub
#End Region

#Region "Print"
  ''' <summary>
  ''' Collects the bill's entry-completed formatted ("R") results for this count into a table. It
  ''' stores the table in Session("PrintData") and opens ResultPrintPreview.aspx through
  ''' PrintPreview.
  ''' </summary>
  Protected Sub btnPrint_ServerClick(sender As Object, e As EventArgs) Handles btnPrint.ServerClick
    Dim genFun As New GenFunction

    Try
      Dim dtPrint As New DataTable
      Dim LbBll As New LabResultBLL
      Dim dtResult As New DataTable
      'step 1 get results
      dtResult = LbBll.GetResultVerification("", HttpContext.Current.Session("lbCode"), " and TESTRESULT.PDC_TESTREPTYPE in ('R')  and testresult.BMC_CNT='" & Replace(Request("bmcCnt"), "'", "''") & "'", HttpContext.Current.Session("HoCode"), Request("BmcSlno"), "", False, False, False, "")
      If dtResult.Rows.Count > 0 Then
        Dim flag As Integer = 0

        flag = DirectCast(Me.ViewState("Rights"), DataTable).Select("CMENU_UNIQUEID='ALLOW_TO_VIEW_HIDDEN_RESU'").Count

        Dim flg1 As Integer = dtResult.Select("tsc_resulthide='Y'").Count
        ' If any row is hidden and the user lacks the right, the whole print is refused rather
        ' than printing only the visible rows.
        If flg1 > 0 Then
          If flag = 0 Then
            genFun.RunScript(Me, "ShowError('Warning','Sorry You Have No Permission To View Hidden Results ');", True)
            Exit Sub
          End If
        End If

        'step 2 fill data table 
        dtPrint.Columns.Add("BmcSlno")
        dtPrint.Columns.Add("BmcCnt")
        dtPrint.Columns.Add("BmNo")
        dtPrint.Columns.Add("PdCode")
        dtPrint.Columns.Add("PdSubCode")
        dtPrint.Columns.Add("REPTYPE")
        dtPrint.Columns.Add("PGCODE")
        dtPrint.Columns.Add("SMC_SLNO")

        For Each row As DataRow In dtResult.Rows
          Dim dr As DataRow
          dr = dtPrint.NewRow
          ' Rows marked tsc_printed "B" are never printed. Hidden rows are added only with the
          ' hidden-results right, and at this point that right is always held, because the check
          ' above has already exited otherwise.
          If Not row.Item("tsc_printed") = "B" Then
            If row.Item("tsc_resulthide") = "Y" Then
              If flag > 0 Then
                dr("BmcSlno") = row.Item("BMC_SLNO")
                dr("BmcCnt") = row.Item("BMC_CNT")
                dr("BmNo") = row.Item("bm_no")
                dr("PdCode") = row.Item("PD_CODE")
                dr("PdSubCode") = row.Item("TSC_PDCODESUB")
                dr("REPTYPE") = row.Item("PDC_REPTYPE")
                dr("PGCODE") = row.Item("pg_code")
                dr("SMC_SLNO") = row.Item("SMC_SLNO")
                dtPrint.Rows.Add(dr)
              End If
            Else
              dr("BmcSlno") = row.Item("BMC_SLNO")
              dr("BmcCnt") = row.Item("BMC_CNT")
              dr("BmNo") = row.Item("bm_no")
              dr("PdCode") = row.Item("PD_CODE")
              dr("PdSubCode") = row.Item("TSC_PDCODESUB")
              dr("REPTYPE") = row.Item("PDC_REPTYPE")
              dr("PGCODE") = row.Item("pg_code")
              dr("SMC_SLNO") = row.Item("SMC_SLNO")
              dtPrint.Rows.Add(dr)
            End If

          End If

        Next

      Else
        genFun.RunScript(Me, "ShowError('Warning','Entry completed results not found ');", True)
        Exit Sub
      End If

      Dim Page As String = "ResultPrintPreview.aspx?Page=ResultPrint"
      ' Set before the row check, so an empty table also replaces any earlier PrintData.
      Session("PrintData") = dtPrint
      If dtPrint.Rows.Count > 0 Then
        genFun.RunScript(Me, "PrintPreview('" & Page & "');", True)
      Else
        genFun.RunScript(Me, "ShowError('Warning','Sorry you have no permission to view hidden or blocked results ');", True)
        Exit Sub
      End If


    Catch ex As Exception
      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
      genFun.RunScript(Me, "ShowError('Warning','Something wrong happens');", True)
    End Try
  End Sub
#End Region

#Region "Attachments"

  ''' <summary>
  ''' Lists in the repeater the attachments stored for this patient, procedure and bill, each with a
  ''' link built from the web image path. It needs DivPtId, HidPD_CODE and HidBmcSlno, which
  ''' LoadLabResult fills.
  ''' </summary>
  Private Sub LoadAttachments()
    Dim dt As New DataTable
    dt.Columns.Add("File")
    dt.Columns.Add("VirtualPath")
    Try
      Dim imagepath, imageuser, imagePwd, webimagepath, patientfile As String
      Dim ddt As DataTable
      Dim BLL As New SettingsBLL
      Dim EMRDTO As New HospitalSettingsDto
      EMRDTO = BLL.GetHospitalSettings()
      ' Patient-specific storage settings take priority. If none exist, or their FTP path is
      ' empty, all four values come from the hospital settings.
      ddt = New PatientFileBLL().GetScannedFilePath(Trim(DivPtId.InnerText))
      If ddt.Rows.Count > 0 Then
        imagepath = IIf(IsDBNull(ddt.Rows(0).Item("SFC_FTPPATH")) = True, "", ddt.Rows(0).Item("SFC_FTPPATH"))
        imageuser = IIf(IsDBNull(ddt.Rows(0).Item("SFC_FTPPATHUSNAME")) = True, "", ddt.Rows(0).Item("SFC_FTPPATHUSNAME"))
        imagePwd = IIf(IsDBNull(ddt.Rows(0).Item("SFC_FTPPATHPWD")) = True, "", ddt.Rows(0).Item("SFC_FTPPATHPWD"))
        webimagepath = IIf(IsDBNull(ddt.Rows(0).Item("SFC_HTTPPATH")) = True, "", ddt.Rows(0).Item("SFC_HTTPPATH"))
      Else
        imagepath = EMRDTO.FtpImagePath
        imageuser = EMRDTO.FtpUserName
        imagePwd = EMRDTO.FtpPassword
        webimagepath = EMRDTO.WebImagePath
      End If
      If imagepath = "" Then

        imagepath = EMRDTO.FtpImagePath
        imageuser = EMRDTO.FtpUserName
        imagePwd = EMRDTO.FtpPassword
        webimagepath = EMRDTO.WebImagePath
      End If

      ' The folder name from appSettings "PatientFileFolder" is wrapped in slashes; a missing or
      ' empty value falls back to "/PatientDocs/". UploadImage and DeleteImage build the same
      ' folder, so all three must stay in step.
      patientfile = ConfigurationManager.AppSettings("PatientFileFolder")

      If IsNothing(patientfile) Then
        patientfile = "/PatientDocs/"
      ElseIf String.IsNullOrEmpty(patientfile) Then
        patientfile = "/PatientDocs/"
      Else
        patientfile = "/" & patientfile & "/"
      End If


      ' For example, web path "W/", patient "P1" and file "a.jpg" give
      ' "W/PatientDocs/P1/LabresultFormattedFormImages/a.jpg" once the trailing slash is trimmed.
      Dim PatientFolder As String = patientfile & Trim(DivPtId.InnerText) & "/" & "LabresultFormattedFormImages" & "/"
      imagepath = imagepath.TrimEnd("/")
      webimagepath = webimagepath.TrimEnd("/")

      Dim DFilePath As String = webimagepath & PatientFolder
      Dim rdBLL As New RadiologyBLL
      Dim rdDt As DataTable
      Dim dr As DataRow

      ' "LR" selects this module's attachments. A null or empty table binds an empty list.
      rdDt = rdBLL.GetUploadedData(Trim(DivPtId.InnerText), Trim(HidPD_CODE.Value), "LR", Trim(HidBmcSlno.Value))

      If Not IsNothing(rdDt) Then
        If rdDt.Rows.Count > 0 Then

          For Each row As DataRow In rdDt.Rows

            dr = dt.NewRow
            dr.Item("File") = row.Item("RAC_FILENAME")
            dr.Item("VirtualPath") = DFilePath & row.Item("RAC_FILENAME")
            dt.Rows.Add(dr)

          Next
          dt.AcceptChanges()
        End If
      End If

      rptAttachmants.DataSource = dt

      rptAttachmants.DataBind()

    Catch ex As Exception
      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
      _genFun.RunScript(Me, "ShowError('Warning','Failed to load attachments');", True)
    End Try
  End Sub
  ''' <summary>
  ''' Rebinds the attachment list, then deletes every file in the Temp folder, whoever placed it
  ''' there.
  ''' </summary>
  Protected Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
    LoadAttachments()
    Dim tempPath As String = Server.MapPath("Temp/")
    Dim filename As String = ""
    Dim files() As String = Directory.GetFiles(tempPath)
    For Each filename In files
      File.Delete(filename)
    Next
  End Sub

  ''' <summary>
  ''' Registers loadTabs, then checks the posted file. The extension after the last dot,
  ''' upper-cased, must equal one entry of ViewState("sFileTypes"); for example, "scan.jpg" passes
  ''' with "JPG,PNG". When nothing matches, FirstOrDefault gives Nothing, which VB compares as equal
  ''' to "".
  ''' </summary>
  Private Function ValidateImageData() As Boolean
    _genFun.RunScript(Me, "loadTabs();", False)
    If FupFname.HasFile = True Then

      Dim SelectedFileName As String = FupFname.FileName

      ' ViewState("sFileTypes") is set only when file types are configured, and ToString on a
      ' missing value throws.
      Dim AllowedType() As String = Me.ViewState("sFileTypes").ToString.Split(",")

      Dim matchType = From type In AllowedType
                      Where type.Trim = SelectedFileName.Substring(SelectedFileName.LastIndexOf(".") + 1).ToUpper.Trim And type <> ""
                      Select type

      If matchType.FirstOrDefault = "" Then
        _genFun.RunScript(Me, "ShowError('Warning','Uploaded file type is not allowed');", True)

        spfile.InnerText = ""
        Return False
      End If

    Else
      _genFun.RunScript(Me, "ShowError('Warning','Please select any file');", True)

      Return False
    End If

    Return True

  End Function
  ''' <summary>
  ''' Page method for browser uploads. data is Base64 file content and ext is the extension without
  ''' a dot. The file is written to Temp, sent to the patient's FTP folder and then recorded through
  ''' InsertAttachment. Invalid Base64 throws before the Try, so it never becomes a Failure flag.
  ''' </summary>
  <System.Web.Services.WebMethod()>
  Public Shared Function UploadImage(ByVal data As String, ByVal ext As String, ByVal bmcslno As String, ByVal billdate As String, ByVal ptno As String, ByVal pdcode As String) As Dictionary(Of String, String)
    Dim _genFun As New GenFunction
    Dim b64 As Byte() = System.Convert.FromBase64String(data)
    ' initialize a new MemoryStream object based on the base 64 conversion above
    Dim s As New System.IO.MemoryStream(b64, 0, b64.Length)
    s.Write(b64, 0, b64.Length)

    Dim imagepath As String = ""
    Dim imageuser As String = ""
    Dim imagePwd As String = ""
    Dim patientfile As String = ""
    Dim Fs As FileStream
    Dim Fn As New Dictionary(Of String, String)
    Dim billDate1 As Date
    Try
      ' Rejects the call before any file work unless a user is in the session, ext, ptno and
      ' bmcslno are plain file names, and ext is an allowed type.
      If Len(HttpContext.Current.Session("UserCode")) <= 0 OrElse Not IsPlainName(ext) OrElse Not IsPlainName(ptno) OrElse Not IsPlainName(bmcslno) OrElse Not IsAllowedFileType(ext) Then
        Fn.Add("Flag", "Failure")
        Return Fn
      End If

      Dim imageName As String = ""

      Dim ddt As New DataTable
      Dim BLL As New SettingsBLL
      Dim EMRDTO As New HospitalSettingsDto

      EMRDTO = BLL.GetHospitalSettings()
      ' billdate is parsed as dd/MM/yyyy and re-formatted for use in the file name.
      _genFun.ConvertToDate(billdate, billDate1, "dd/MM/yyyy")
      Dim billdateimg As String = billDate1.ToString("ddMMyyyyhhmmss")
      ddt = New PatientFileBLL().GetScannedFilePath(ptno)

      If ddt.Rows.Count > 0 Then
        imagepath = IIf(IsDBNull(ddt.Rows(0).Item("SFC_FTPPATH")) = True, "", ddt.Rows(0).Item("SFC_FTPPATH"))
        imageuser = IIf(IsDBNull(ddt.Rows(0).Item("SFC_FTPPATHUSNAME")) = True, "", ddt.Rows(0).Item("SFC_FTPPATHUSNAME"))
        imagePwd = IIf(IsDBNull(ddt.Rows(0).Item("SFC_FTPPATHPWD")) = True, "", ddt.Rows(0).Item("SFC_FTPPATHPWD"))
      Else
        imagepath = EMRDTO.FtpImagePath
        imageuser = EMRDTO.FtpUserName
        imagePwd = EMRDTO.FtpPassword
      End If


      If imagepath = "" Then

        imagepath = EMRDTO.FtpImagePath
        imageuser = EMRDTO.FtpUserName
        imagePwd = EMRDTO.FtpPassword
      End If

      patientfile = ConfigurationManager.AppSettings("PatientFileFolder")

      If IsNothing(patientfile) Then
        patientfile = "/PatientDocs/"
      ElseIf String.IsNullOrEmpty(patientfile) Then
        patientfile = "/PatientDocs/"
      Else
        patientfile = "/" & patientfile & "/"
      End If

      ' Same folder layout as LoadAttachments and DeleteImage. FtpCreateFolder is asked to create
      ' it under the FTP root before the file is written; when it returns False, the method ends
      ' with a dictionary holding no Flag entry.
      Dim PatientFolder As String = patientfile & ptno & "/" & "LabresultFormattedFormImages" & "/"

      imagepath = imagepath.TrimEnd("/")

      If _genFun.FtpCreateFolder(imagepath, imageuser, imagePwd, PatientFolder) Then

        ' The name pattern is bmcslno_ptno_billdate_now, with both dates as ddMMyyyyhhmmss. For
        ' example, bill serial B1 and patient P1 give B1_P1_ followed by the two timestamps. The
        ' hh format uses a 12-hour clock.
        Dim filename As String = bmcslno & "_" & ptno & "_" & billdateimg & "_" & Date.Now.ToString("ddMMyyyyhhmmss")

        If Not s Is Stream.Null Or IsNothing(s) = False Then

          Dim tempPath As String = HttpContext.Current.Server.MapPath("Temp/")

          If Not Directory.Exists(tempPath) Then

            Directory.CreateDirectory(tempPath)

          End If

          ' CreateNew throws if a file of that name already exists in Temp, and that ends in
          ' "Failure".
          Fs = New FileStream(tempPath & filename & "." & ext, FileMode.CreateNew, FileAccess.ReadWrite)

          Fs.Write(b64, 0, b64.Length)
          Fs.Dispose()
          imageName = imagepath & "/" & PatientFolder & filename & "." & ext


          ' UploadFile reads the Temp copy rather than the byte array, and deletes that copy after
          ' a successful upload.
          If UploadFile(b64, imageName, imageuser, imagePwd, imagepath, PatientFolder, tempPath & filename & "." & ext) = True Then

            Dim attDTO As New RadiologyAttachmentDTO

            With attDTO
              .PdCode = pdcode.Trim
              .Ptno = ptno.Trim
              .BmcSlno = bmcslno.Trim
              .FileName = filename & "." & ext

            End With

            Dim results = New RadiologyBLL().InsertAttachment(attDTO, "LR")

            ' "Success" is added only when InsertAttachment returns the Boolean True. Any other
            ' result returns the dictionary without a Flag entry.
            If TypeOf (results) Is Boolean AndAlso CBool(results) Then
              Fn.Add("Flag", "Success")

            End If
            Return Fn
          Else
            Fn.Add("Flag", "Failure")
            Return Fn
          End If


        End If


      End If


    Catch ex As Exception
      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
      Fn.Add("Flag", "Failure")
      Return Fn
    Finally
      ' Runs on every exit, including the early Failure returns.
      s.Flush()
      s.Dispose()

    End Try

    Return Fn
  End Function

  ''' <summary>
  ''' A plain name is non-empty, contains no character that is invalid in a file name (which
  ''' excludes path separators), and is not made only of dots and spaces. "a.jpg" passes; ".." and
  ''' "a/b" fail.
  ''' </summary>
  Private Shared Function IsPlainName(ByVal value As String) As Boolean
    Return Not String.IsNullOrEmpty(value) AndAlso value.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) < 0 AndAlso value.Trim("."c).Trim <> ""
  End Function

  ''' <summary>
  ''' Checks ext against the configured comma-separated list, ignoring case and surrounding spaces,
  ''' so "png" matches "JPG, PNG". An empty or missing list allows every extension.
  ''' </summary>
  Private Shared Function IsAllowedFileType(ByVal ext As String) As Boolean
    Dim objAppBLL As New AppsettingsBLL
    Dim sTypes As String = objAppBLL.GetImageFileTypes
    If IsNothing(sTypes) OrElse sTypes.Trim = "" Then
      Return True
    End If
    For Each type As String In sTypes.ToUpper.Split(",")
      If type.Trim <> "" AndAlso type.Trim = ext.Trim.ToUpper Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Creates folder_name under ftpPath with an FTP make-directory request. If the server reports
  ''' the file unavailable with a "cannot find the path" message, it first creates patientfolder and
  ''' then retries folder_name. Other unavailable replies count as the folder already existing.
  ''' Every exit returns True, and other failures are only logged.
  ''' </summary>
  Private Shared Function FolderCreate(folder_name As String, userName As String, pass As String, ftpPath As String, patientfolder As String) As Boolean
    Try

      Dim Request As System.Net.FtpWebRequest
      ' ftpPath and folder_name are joined with a single "/".
      Request = DirectCast(Net.WebRequest.Create(ftpPath & "/" & folder_name), System.Net.FtpWebRequest)
      Request.Credentials = New Net.NetworkCredential(userName, pass)
      Request.Method = Net.WebRequestMethods.Ftp.MakeDirectory
      Request.KeepAlive = False
      Dim Response As Net.FtpWebResponse = DirectCast(Request.GetResponse, Net.FtpWebResponse)
      Response.Close()
    Catch WebEx As WebException
      Dim Response As Net.FtpWebResponse = DirectCast(WebEx.Response, Net.FtpWebResponse)
      Response.Close()
      If Response.StatusCode = FtpStatusCode.ActionNotTakenFileUnavailable Then

        If InStr(Response.StatusDescription, "The system cannot find the path specified") > 0 Then

          If FolderCreate(patientfolder, userName, pass, ftpPath, patientfolder) = True Then

            If FolderCreate(folder_name, userName, pass, ftpPath, patientfolder) = True Then

              Return True
            End If
          Else
            Return True
          End If
        Else
          Return True
        End If

      End If

      Response.Close()
      Dim _genFun As New GenFunction

      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & WebEx.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, WebEx, "", "")

    End Try

    Return True
  End Function
  ''' <summary>
  ''' Uploads the local file named by filename to FtpFileName in passive binary mode, then deletes
  ''' the local file. Returns True on success. A WebException is logged and rethrown to the caller,
  ''' where UploadImage turns it into "Failure".
  ''' </summary>
  Private Shared Function UploadFile(ByVal SourceFile() As Byte, ByVal FtpFileName As String, ByVal ftpUserName As String, ByVal ftpPassword As String, Optional ftppath As String = "", Optional filefolder As String = "", Optional filename As String = "") As Boolean
    Try
      Dim request As FtpWebRequest = DirectCast(Net.WebRequest.Create(FtpFileName), Net.FtpWebRequest)

      request.Method = WebRequestMethods.Ftp.UploadFile
      request.Credentials = New NetworkCredential(ftpUserName, ftpPassword)


      request.UsePassive = True

      request.UseBinary = True

      request.KeepAlive = False

      Dim bytes As Byte()

      ' The whole file is read into memory so that ContentLength can be set before the request
      ' stream opens.
      Using fsSource As FileStream = New FileStream(filename, FileMode.Open)
        bytes = New Byte(fsSource.Length - 1) {}
        fsSource.Read(bytes, 0, fsSource.Length)
        fsSource.Flush()
        fsSource.Close()
        fsSource.Dispose()
      End Using

      request.ContentLength = bytes.Length
      Using requestStream As Stream = request.GetRequestStream()
        requestStream.Write(bytes, 0, bytes.Length)
      End Using
      Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
      response.Close()

      If New IO.FileInfo(filename).Exists Then
        IO.File.Delete(filename)
      End If

      Return True
    Catch WebEx As WebException
      Dim Response As FtpWebResponse = DirectCast(WebEx.Response, FtpWebResponse)
      Dim _genFun As New GenFunction

      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & WebEx.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, WebEx, "", "")
      Throw
    End Try

  End Function

  ''' <summary>
  ''' Page method that deletes imageName from the patient's FTP folder, built as in UploadImage, and
  ''' then removes its attachment row. Returns "Success" or "Failure".
  ''' </summary>
  <WebMethod()>
  Public Shared Function DeleteImage(ByVal imageName As String, ByVal ptno As String, ByVal bmcslno As String, ByVal pdcode As String) As String

    Dim _genFun As New GenFunction
    Dim Path As String = ""
    Dim imagepath As String = ""
    Dim imageuser As String = ""
    Dim imagePwd As String = ""
    Dim patientfile As String = ""
    Try
      If Len(HttpContext.Current.Session("UserCode")) <= 0 OrElse Not IsPlainName(imageName) OrElse Not IsPlainName(ptno) Then
        Return "Failure"
      End If

      Dim ddt As DataTable
      Dim fileName As String
      Dim BLL As New SettingsBLL
      Dim EMRDTO As New HospitalSettingsDto

      EMRDTO = BLL.GetHospitalSettings()
      ddt = New PatientFileBLL().GetScannedFilePath(ptno)
      If ddt.Rows.Count > 0 Then
        imagepath = IIf(IsDBNull(ddt.Rows(0).Item("SFC_FTPPATH")) = True, "", ddt.Rows(0).Item("SFC_FTPPATH"))
        imageuser = IIf(IsDBNull(ddt.Rows(0).Item("SFC_FTPPATHUSNAME")) = True, "", ddt.Rows(0).Item("SFC_FTPPATHUSNAME"))
        imagePwd = IIf(IsDBNull(ddt.Rows(0).Item("SFC_FTPPATHPWD")) = True, "", ddt.Rows(0).Item("SFC_FTPPATHPWD"))
      Else
        imagepath = EMRDTO.FtpImagePath
        imageuser = EMRDTO.FtpUserName
        imagePwd = EMRDTO.FtpPassword
      End If
      If imagepath = "" Then

        imagepath = EMRDTO.FtpImagePath
        imageuser = EMRDTO.FtpUserName
        imagePwd = EMRDTO.FtpPassword
      End If

      patientfile = ConfigurationManager.AppSettings("PatientFileFolder")

      If IsNothing(patientfile) Then
        patientfile = "/PatientDocs/"
      ElseIf String.IsNullOrEmpty(patientfile) Then
        patientfile = "/PatientDocs/"
      Else
        patientfile = "/" & patientfile & "/"
      End If
      Path = patientfile & ptno & "/" & "LabresultFormattedFormImages" & "/"
      imagepath = imagepath.TrimEnd("/")
      fileName = imagepath & Path & imageName

      Dim ftpReq As System.Net.FtpWebRequest = System.Net.FtpWebRequest.Create(fileName)
      ftpReq.Credentials = New System.Net.NetworkCredential(imageuser, imagePwd)
      ftpReq.Method = System.Net.WebRequestMethods.Ftp.DeleteFile
      ftpReq.KeepAlive = False

      ' GetResponse carries out the delete. If it throws, the row delete below does not run.
      Dim ftpresp As System.Net.FtpWebResponse = ftpReq.GetResponse

      Dim affectedRows As Integer = New RadiologyBLL().DeleteImage(ptno, bmcslno, pdcode, imageName)

      ftpresp.Close()


    Catch ex As WebException
      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

      Dim filePathError As System.Net.FtpWebResponse = ex.Response
      ' A file-unavailable reply is reported as "Success"; the attachment row is left as it is.
      If filePathError.StatusCode = FtpStatusCode.ActionNotTakenFileUnavailable Then
        Return "Success"
      Else

        filePathError.Close()
        Return "Failure"

      End If


    Finally

    End Try

    Return "Success"
  End Function

#End Region

  ''' <summary>
  ''' Loads the mandatory-field settings for "LR" and keeps only this screen's approving-doctor rule
  ''' in ViewState("Madatory"). SaveTemplate enforces the rule, and the Mandatory class marks the
  ''' field on the page.
  ''' </summary>
  Private Sub LoadMandatoryFields()
    Try
      Dim dt As DataTable = New SettingsBLL().GetMandatoryFieldsForModule("LR")
      If dt.Select("[MDC_SCREEN]='FORMATTED FORM RESULT ENTRY' AND [MDC_FIELD]='SRC_RADDOCODE'").Count > 0 Then
        Me.ViewState("Madatory") = dt.Select("[MDC_SCREEN]='FORMATTED FORM RESULT ENTRY' AND [MDC_FIELD]='SRC_RADDOCODE'").CopyToDataTable()
        txtAprovDoctor.Attributes.Add("class", "Mandatory")
      Else
        Me.ViewState("Madatory") = Nothing
        txtAprovDoctor.Attributes.Remove("class")
      End If
    Catch ex As Exception
      _genFun.RunScript(Me, "ShowError('Warning','Failed to load mandatory fields !');", True)
      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
    End Try
  End Sub

  ''' <summary>
  ''' Previews all results of the bill selected for temporary print. Rights are read fresh from
  ''' MenuBLL rather than from ViewState. Blocked rows ("B") are skipped, and hidden rows
  ''' (tsc_resulthideParam "Y") need the hidden-results right. Unlike btnPrint, hidden rows without
  ''' the right are simply left out.
  ''' </summary>
  Protected Sub btnViewpreResult_ServerClick(sender As Object, e As EventArgs) Handles btnViewpreResult.ServerClick
    Try
      Dim BmcSlno = Request("BmcSlno")
      Dim dtNo As DataTable
      Dim BLL As New MenuBLL
      dtNo = BLL.GetUserMenuData(HttpContext.Current.Session("HoCode"), HttpContext.Current.Session("UserCode"), HttpContext.Current.Session("UserName"), "LR", "S", "")

      Dim flag As Integer = 0
      flag = dtNo.Select("CMENU_UNIQUEID='ALLOW_TO_VIEW_HIDDEN_RESU'").Count

      Dim dtPrint As New DataTable
      dtPrint.Columns.Add("BmcSlno")
      dtPrint.Columns.Add("BmcCnt")
      dtPrint.Columns.Add("BmNo")
      dtPrint.Columns.Add("PdCode")
      dtPrint.Columns.Add("PdSubCode")
      dtPrint.Columns.Add("REPTYPE")
      dtPrint.Columns.Add("PGCODE")
      dtPrint.Columns.Add("SMC_SLNO")
      Dim sdt As New DataTable
      Dim LbBll As New LabResultBLL

      sdt = LbBll.GetSelectedResultForTempPrint(BmcSlno)

      For Each row In sdt.Rows
        Dim dr As DataRow
        dr = dtPrint.NewRow
        If Not row("tsc_printed") = "B" Then
          If row("tsc_resulthideParam") = "Y" Then
            If flag > 0 Then
              dr("BmcSlno") = row("BMC_SLNO")
              dr("BmcCnt") = row("BMC_CNT")
              dr("BmNo") = row("BM_NO")
              dr("PdCode") = row("pd_code")
              dr("PdSubCode") = row("TSC_PDCODESUB")
              dr("REPTYPE") = row("PDC_TESTREPTYPE")
              dr("PGCODE") = row("PG_CODE")
              dr("SMC_SLNO") = row("SMC_SLNO")
              dtPrint.Rows.Add(dr)
            End If

          Else
            dr("BmcSlno") = row("BMC_SLNO")
            dr("BmcCnt") = row("BMC_CNT")
            dr("BmNo") = row("BM_NO")
            dr("PdCode") = row("pd_code")
            dr("PdSubCode") = row("TSC_PDCODESUB")
            dr("REPTYPE") = row("PDC_TESTREPTYPE")
            dr("PGCODE") = row("PG_CODE")
            dr("SMC_SLNO") = row("SMC_SLNO")
            dtPrint.Rows.Add(dr)
          End If
        End If
      Next

      If dtPrint.Rows.Count > 0 Then
        Dim Page As String = ""
        Dim Reptype As String = ""
        Reptype = "P"

        Page = "ResultPrintPreview.aspx?Page=ResultPreview"
        ' Opens the preview with PrintStat=N and Mode=P. The rows are passed through
        ' Session("PrintData"), as in btnPrint.
        Page = Page & "&PrintStat=N&Mode=" & Reptype
        Session("PrintData") = dtPrint
        _genFun.RunScript(Me, "PrintPreview('" & Page & "');", False)
      Else
        _genFun.RunScript(Me, "ShowError('Warning','No result found ');", False)
        Me.txtReportNameEdit.Focus()
        Exit Sub
      End If


    Catch ex As Exception
      _genFun.RunScript(Me, "ShowError('Warning','Failed to load previous result print ');", False)
      _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

    End Try
  End Sub


End Class
