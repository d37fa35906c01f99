// The nursing handover page's own scripts.
function ShowError(type, message) {
    $(function () { $('#divErrorMessage').text(type + ': ' + message); });
}

// Asks for the reason of a cancel; its OK saves again with the reason.
function cancelreason() {
    $('#divCancelReason').dialog({
        modal: true,
        buttons: {
            OK: function () {
                $('#hdnreason').val($('#txtReason').val());
                $(this).dialog('destroy').remove();
                $('#btSave').click();
            }
        }
    });
}

// Fits the list to the window.
function Setwindow() {
    $('#divbillmst').height($(window).height() - $('#AppSearch').outerHeight() - 50);
}

// Lets the list's rows scroll.
function scrolltbl() {
    $('#divbillmst > table').wrap('<div style="overflow: auto;"></div>').parent().height($('#divbillmst').height() - $('#FilterDiv').outerHeight());
}

// ASP.NET AJAX calls pageLoad after the first load and after each partial postback, which replaces the form.
function pageLoad() {
    $('#txtNurses').autocomplete({
        source: function (request, response) {
            $.getJSON('NurseList.axd', { term: request.term }, function (nurses) {
                response($.map(nurses, function (nurse) { return { label: nurse.NurseName, value: nurse.NurseName, nurse: nurse }; }));
            });
        },
        select: function (event, ui) {
            $('#hdnToNurses').val(ui.item.nurse.NurseCode);
            $('#hdnToNursesUser').val(ui.item.nurse.UserCode);
        }
    });
    $('[id$=ChkMarkall]').click(function () { $('.Approve').prop('checked', this.checked); });
    $('[id$=chkApproveAll]').click(function () { $('.Approve1').prop('checked', this.checked); });
    $('#btClose').click(function () { window.close(); });
}
