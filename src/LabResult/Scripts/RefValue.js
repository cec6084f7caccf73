// Client script of the formatted result entry screen: messages, look-ups, save, print, attachments, popups.
var sFileUploadAllowedTypes = '';

// Shows one of the page's messages (kind: Info or Warning) at the top of the window; a click hides it.
function ShowError(kind, message) {
    var box = $('#divMessage');
    if (box.length == 0) {
        box = $('<div id="divMessage" style="position: fixed; top: 0; left: 30%; padding: 6px 12px; border: 1px solid #999; z-index: 10000; cursor: pointer;"></div>')
            .appendTo('body').click(function () { $(this).hide(); });
    }
    box.attr('class', 'Message' + kind).css('background-color', kind == 'Info' ? '#dff0d8' : '#fcf8e3').text(message).show();
}

// Calls a page method of this page with the data as JSON; done gets its answer.
function CallPageMethod(method, data, done) {
    $.ajax({
        type: 'POST', url: window.location.pathname + '/' + method, data: JSON.stringify(data),
        contentType: 'application/json; charset=utf-8', dataType: 'json',
        success: function (answer) { done(answer.d); },
        error: function () { ShowError('Warning', 'Failed to reach the server'); }
    });
}

// Lists under the input what LoadAjax finds of the type for the typed text.
function ShowList(input, type) {
    var list = $('#' + input.id + 'List');
    if (list.length == 0) {
        list = $('<div class="AutoList" style="position: absolute; background: #fff; border: 1px solid #999; z-index: 1000; max-height: 250px; overflow: auto;"></div>')
            .attr('id', input.id + 'List').insertAfter(input);
    }
    var text = input.value;
    CallPageMethod('LoadAjax', { paramData: { Type: type, sFilter: text, ResultType: sResult } }, function (html) { if (input.value == text) list.html(html).show(); });
}

function HideLists() {
    $('.AutoList').hide();
}

function AutoCompleteResultEntryFormD() {
    ShowList(document.getElementById('txtReportNameEdit'), 'FormName');
}

function InsertForm(text, reportName, formId) {
    $('#txtReportNameEdit').val(text);
    $('#hidFormCode').val(formId);
    HideLists();
    $('#btnLoad').click();
}

function InsertTechnicians(name, code) {
    $('#txtLbTechnican').val(name);
    $('#hidLbCode').val(code);
    HideLists();
}

function InsertDoctor(name, code) {
    $('#txtAprovDoctor').val(name);
    $('#hidAprovDoctor').val(code);
    HideLists();
}

function SaveResult() {
    $('#BtnTempSaveButton').click();
}

function PrintPreview(url) {
    window.open(url, 'PrintPreview', 'width=900,height=700,scrollbars=yes,resizable=yes');
}

function PopupDiagnosis() {
    window.open('DiagnosisView.aspx?PtNo=' + encodeURIComponent($.trim($('#DivPtId').text())), 'Diagnosis', 'width=600,height=400,scrollbars=yes');
}

// Checks the chosen file's type, sends it to UploadImage and, when stored, redraws the list of attachments.
function UploadAttachment(input) {
    var file = input.files[0];
    if (!file) return;
    fupcall();
    var ext = file.name.substring(file.name.lastIndexOf('.') + 1);
    if (sFileUploadAllowedTypes != '' && $.inArray(ext.toUpperCase(), sFileUploadAllowedTypes.toUpperCase().split(',')) < 0) {
        ShowError('Warning', 'Uploaded file type is not allowed');
        input.value = '';
        return;
    }
    var reader = new FileReader();
    reader.onload = function () {
        var data = reader.result.substring(reader.result.indexOf(',') + 1);
        CallPageMethod('UploadImage', {
            data: data, ext: ext, bmcslno: $('#HidBmcSlno').val(), billdate: $('#HidBillDate').val(),
            ptno: $.trim($('#DivPtId').text()), pdcode: $('#HidPD_CODE').val()
        }, function (answer) {
            if (answer.Flag == 'Success') {
                $('#btnUpload').click();
            } else {
                ShowError('Warning', 'Failed to upload the file');
            }
        });
    };
    reader.readAsDataURL(file);
}

// Delegated, so that they hold after the update panel is redrawn.
$(document).on('keyup', '#txtReportNameEdit', AutoCompleteResultEntryFormD);
$(document).on('keyup', '#txtLbTechnican', function () { ShowList(this, 'LBTechnician'); });
$(document).on('keyup', '#txtAprovDoctor', function () { ShowList(this, 'AproveDoctor'); });
$(document).on('click', '#btnSave', SaveResult);
$(document).on('click', '#btnclose', function () { window.close(); });
$(document).on('change', '#FupFname', function () { UploadAttachment(this); });
$(document).on('keydown', function (e) {
    if (e.altKey && e.which == 83) {
        e.preventDefault();
        SaveResult();
    }
});
