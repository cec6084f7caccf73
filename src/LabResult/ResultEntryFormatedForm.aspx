<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="ResultEntryFormatedForm.aspx.vb" Inherits="LR_ResultEntryFormatedForm" %>

<%@ Register Assembly="CKEditor.NET" Namespace="CKEditor.NET" TagPrefix="CKEditor" %>
<!DOCTYPE html>
<html>
<head>
    <title></title>
    <meta http-equiv="X-UA-Compatible" content="IE=edge,chrome=1" />
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />

    <link href="../Transactions/Style/style.css" rel="stylesheet" type="text/css" />
    <link href="../LabResult/Styles/master.css" rel="stylesheet" type="text/css" />


    <link href="../CSS/LabMaster.css" rel="stylesheet" type="text/css" />

    <script type="text/javascript" src="../Scripts/jquery.min.js"></script>
    <script type="text/javascript" src="../LabResult/Scripts/RefValue.js"></script>
    <script type="text/javascript">


        $(document).ready(function (e) {

            $('#txtReportNameEdit').focusin(function () {
                AutoCompleteResultEntryFormD();
            });

        });


    </script>
    <script type="text/javascript" src="../Scripts/jquery-1.9.1.js"></script>
    <script type="text/javascript">
        var sResult = '<%= Request("Result")%>';
    </script>
    <script type="text/javascript">
        function setformheight() {
            var lastUsedPage = getCook('LastPage');

        }
        function getCook(cookiename) {
            // Get name followed by anything except a semicolon
            var cookiestring = RegExp("" + cookiename + "[^;]+").exec(document.cookie);
            // Return everything after the equal sign, or an empty string if the cookie name not found
            return unescape(!!cookiestring ? cookiestring.toString().replace(/^[^=]+=/, '') : '');
        }  
    </script>
    <script src="../Scripts/jquery-ui-1.11.4.js" type="text/javascript"></script>
    <script src="../Scripts/jquery-1.9.1.js" type="text/javascript"></script>
    <link href="../Content/jquery.ui.combogrid.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        function fupcall() {
            sFileUploadAllowedTypes = "<%= sAllowedTypes%>";
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server">
    </asp:ScriptManager>
          <asp:UpdateProgress ID="divLoadMessage" runat="server">
            <ProgressTemplate>
                <div class="divLoadStatus">
                    Processing.. Please Wait...</div>
            </ProgressTemplate>
        </asp:UpdateProgress>
    <asp:UpdatePanel ID="Upd1" runat="server">
        <ContentTemplate>
            <%-- Pateint info starts--%><div class="" style="height: 10%; width: 100%;">
                <table style="width: 100%;">
                    <tr>
                        <td style="width: 15%">
                            <div class="bedshift_popup_txt1">
                                Pt. Id</div>
                            <div id="DivPtId" runat="server" class="bedshift_popup_txt2">
                                </div>
                        </td>
                        <td style="width: 40%;">
                            <div class="bedshift_popup_txt1">
                                Pt. Name</div>
                            <div id="DivPtName" runat="server" style="" class="bedshift_popup_txt2">
                                </div>
                            </td>
                       <td style="width:38%;">
                                 <div class="bedshift_popup_txt1">
                                    Gender/Age</div>
                                <div id="DivPtAge" runat="server" style=" " class="bedshift_popup_txt2">
                                </div>
                                <div id="DivPtype" runat="server">
                                </div>
                                <div class="bedshift_popup_txt1">
                                    Bill #</div>
                                <div id="DivBillNo" runat="server" class="bedshift_popup_txt2">
                                </div>
                            
                            </td>
                            <td>
                             <div id="DvSample" runat="server">
                                <div class="bedshift_popup_txt1">
                                    Sample #</div>
                                <div id="DivSample" runat="server" style="" class="bedshift_popup_txt2">
                                </div>
                                     </div>
                           
                            

                                <input type="hidden" id="hidSex" runat="server" />
                                <input type="hidden" id="hidDayAge" runat="server" />
                                <input type="hidden" id="hidMothAge" runat="server" />
                                <input type="hidden" id="hidYearAge" runat="server" />
                                <input type="hidden" id="RefDoctor" runat="server" />
                                <input type="hidden" id="hidSalutatio" runat="server" />
                                <input type="hidden" id="hidScanNo" runat="server" />
                           
                            </td>
                            <td>
                                    <div class="bedshift_popup_txt1">
                                    Doctor</div>
                                <div id="DivDoctor" runat="server" class="bedshift_popup_txt2">
                                </div>
                                <div id="DivpatType" runat="server" style="margin-left: 6px;">
                              </div>
                                <div class="bedshift_popup_txt1">
                                    Referred/<br />
                                    Consultant by</div>
                                <div id="DivRefDoctor" runat="server" style="" class="bedshift_popup_txt2">
                                </div>
                            </td>
                             <td>
                              <div class="bedshift_popup_txt1">
                                    Billed Hospital/Clinic</div>
                                <div id="DivHospitalClinic" runat="server" style="" class="bedshift_popup_txt2">
                                </div>
                            </td>
                               <td>
                                <div id="DivworkList" runat="server">
                                <div class="bedshift_popup_txt1">
                                    Worklist #</div>
                                <div id="DivworkListNo" runat="server" tyle="" class="bedshift_popup_txt2">
                                </div>
                                    </div>
                            </td>
                        </tr>
                        <tr>
                            <td>
                                <div id="DivElapse" runat="server">
                                    <div class="bedshift_popup_txt1">
                                        Elapse Time</div>
                                    <div id="DivSampleTime" runat="server" style="" class="bedshift_popup_txt2">
                                    </div>
                                </div>
                            </td>
                            <td>
                                <input type="hidden" id="HidBmcCnt" runat="server" />
                <input type="hidden" id="HidBmcSlno" runat="server" />
                <input type="hidden" id="hidRPC_SLNO" runat="server" />
                <input type="hidden" id="HidPD_CODE" runat="server" />
                <input type="hidden" id="HidBillDate" runat="server" />
                            </td>
                            <td colspan="2">
                                <label id="lblProcedure" runat="server">
                        </label>
                            </td>
                            <td>
                                <div id="divvv">
                                    <table style="width: 100%">
                                        <tr>
                                            <td style="width: 4%">
                                                <label for="txtReportNameEdit">
                                                    Report<span style='color: red; float: right; margin-right: 3px; padding: 0px 2px;'></span></label>
                                            </td>
                                            <td style="width: 73%">
                                    <input type="text" autofocus class="Mandatory" placeholder="Please Select Report Name From List" id="txtReportNameEdit" runat="server" style="width: 73%;" />
                                    <input type="hidden" id="hdnReportId" runat="server" />
                                </td>
                                <td style="width: 23%">
                                    <input type="hidden" id="hidFormCode" runat="server" />
                                    <span>Lab Technician</span>
                                    <input type="text" class="Mandatory" disabled id="txtLbTechnican" runat="server" />
                                    <input type="hidden" id="hidLbCode" runat="server" />
                                </td>
                                <td style="width: 24%">
                                    <span>Approved Doctor</span>
                                    <input type="text" id="txtAprovDoctor" runat="server" />
                                    <input type="hidden" id="hidAprovDoctor" runat="server" />
                                </td>
                                <td style="width: 11%">
                                    <input type="checkbox" id="chkProvisional" runat="server" />
                                    <span>Provisional</span>
                                </td>
                                <td style="width: 15%;">
                                    <input type="checkbox" id="chkHideResult" runat="server" />
                                    <span>Hide Result</span>
                                </td>
                                <td style="width: 10%">
                                    <input type="button" class="NewButton" style="float: right;width:75px;" id="btnClear" runat="server" value="Clear" />
                                            </td>
                                        </tr>
                                    </table>
                                </div>
                            </td>
                        </tr>
                    </table>
                </div>
                <%--Patient Info Ends--%><%-- Editor Starts--%><div class="" style="height: 53%; width: 99%">
                    <CKEditor:CKEditorControl ID="ckFormContent" BasePath="~/ckeditor" runat="server"
                        Height="230px" CssClass="Mandatory" ExtraPlugins="font,justify,indentblock">
                    </CKEditor:CKEditorControl>
                    <br />
                    <div class="" style="float: left; width: 50%; text-align: right;">
                        <b>Impression</b>
                    </div>
                    <br />
                    <CKEditor:CKEditorControl ID="txtImpression" BasePath="~/ckeditor" runat="server"
                        Height="100px" CssClass="Mandatory" ExtraPlugins="font,justify,indentblock">
                    </CKEditor:CKEditorControl>
                    <br />
                    <div class="" style="float: left; width: 50%; text-align: right;">
                        <b>Footer Note</b>
                    </div>
                    <br />
                    <CKEditor:CKEditorControl ID="txtFooterNote" BasePath="~/ckeditor" runat="server"
                        Height="100px" CssClass="Mandatory" ExtraPlugins="font,justify,indentblock">
                    </CKEditor:CKEditorControl>
                    <br />
                    <input type="hidden" id="hidFileName" runat="server" />
                        <input type="hidden" id="hidVirtualPath" runat="server" />
                        <asp:Repeater ID="rptAttachmants" runat="server">
                            <HeaderTemplate>
                                <table style="width:auto;">
                            </HeaderTemplate>
                            <ItemTemplate>
                                <tr>
                                    <td>
                                        <%#Container.ItemIndex + 1%>
                                        <input id="hidSlno" runat="server" value='<%#Container.ItemIndex + 1%>' type="hidden" />
                                        <input type="hidden" id="hidFilename" runat="server" value='<%#Container.DataItem("File")%>' />
                                    </td>
                                    <td>
                                        
                                        <img src='<%#Container.DataItem("VirtualPath")%>' height="70" width="115" />
                                        <input id="hidPath" runat="server" value='<%#Container.DataItem("VirtualPath")%>' type="hidden" />
                                    </td>
                                </tr>
                            </ItemTemplate>
                            <FooterTemplate>
                                </table>
                            </FooterTemplate>
                        </asp:Repeater>
                        
                    
                    <!--update panel for File upload-->
                    <asp:UpdatePanel ID="UpdatePanel2" runat="server">
                        <ContentTemplate>
                                File Name
                                <asp:FileUpload ID="FupFname" runat="server" CssClass="Mandatory"
                                    Width="70%" />
                                <input id="hidfile" runat="server" type="hidden" />
                            
                                
                                <asp:Label ID="lblAllowedTypes" runat="server" Style="color: brown; font-size: 11px;" />
                                <span id="spfile" runat="server" style="color: Red"></span>
                                <asp:Button ID="btnUpload" runat="server" CssClass="NewButton" Style="top: 3px; width: 100px;
                                    display: none;" Text=" Save " UseSubmitBehavior="false" />
                            </ContentTemplate>
                  
                    </asp:UpdatePanel>
                    <!--update panel for File upload-->
                   
                </div>
                <%--Editor Ends--%>
                <div style="height: 9%">
                            <input type="checkbox" id="ChkPanic" runat="server" /><label for="ChkPanic" style="margin-left: 5px;
                                color: Black; cursor: pointer;">Panic</label>
                            <input type="checkbox" id="chkAbnormal" runat="server" style="margin-left: 15px;" />

                </div>
                <table style="width: 100%;">
                    <tr>
                        <td>
                            <input type="button" id="Anch_Diag_View" runat="server" style="float: left"
                                value="Diagnosis View" title="View Diagnosis" class="NewButton  BtnStyle" onclick="PopupDiagnosis();" />
                            </td>
                            <td>
                                  <input type="button" id="BtnTempSaveButton" runat="server" style="display: none;" />
                                <input type="hidden" id="hdnMode" runat="server" />
                                <input type="button" id="btnSave" runat="server" style="float: left"
                                    value="Save [Alt+S]" title="Click Here To Save" class="NewButton  BtnStyle eventSave" />
                                <input type="button" class="NewButton NButton" style="margin-right: 40px; display: none" id="btnLoad" runat="server" value="Save" />
                                <input type="button" disabled="true" accesskey="P" id="btnPrint" runat="server"
                                    value="Print[Alt+P]" title="Click Here To Print Result" class="NewButton BtnStyle eventPreview" />
                            </td>
                            <td>
							<input type="button" id="btnViewpreResult" runat="server" 
                                    value="View Previous" title="Click Here To View previous entered result in  same bill" class="NewButton BtnStyle" />
                                </td>
                                <td>
                                <input type="button" id="btnclose" runat="server" accesskey="O"
                                    value="Close [Alt+O]" title="Click Here To Close Window" class="NewButton BtnStyle eventNew" />
                            </td>
                        </tr>
                    </table>
                </div>
        </ContentTemplate>
        <Triggers>
            <asp:AsyncPostBackTrigger ControlID="BtnTempSaveButton" EventName="ServerClick" />
        </Triggers>
    </asp:UpdatePanel>
    </form>
</body>
</html>
