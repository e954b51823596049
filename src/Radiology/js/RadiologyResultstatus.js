// Client script of the radiology worklist (RadiologyResultStatus.aspx): date pickers, number helpers,
// look-ups while typing, and the dialogs that assign radiologists, set the priority and tag a study.

// A server control of the page by its id (the id renders with its naming containers before it)
function ctl(id) { return $('[id$=_' + id + ']'); }

// Calls a page method with the arguments given; done gets its answer
function callPage(method, args, done) {
    $.ajax({
        type: 'POST', url: location.pathname + '/' + method, data: JSON.stringify(args),
        contentType: 'application/json; charset=utf-8', dataType: 'json',
        success: function (r) { done(r.d); },
        error: function () { ShowError('Error', 'The server did not answer ' + method); }
    });
}

function search() { ctl('btnSearch').click(); }

// Where the search is Exact, a number is padded with zeros to its stored length
function GetNumber(box, length) {
    box.value = $.trim(box.value);
    if (/^\d+$/.test(box.value) && ctl('cmbSearch').val() == 'EX')
        box.value = (new Array(length + 1).join('0') + box.value).slice(-length);
}
function GetBIllNumber(box) { GetNumber(box, 6); }
function NumbersOnly(e) { var key = e.which || e.keyCode; return key < 32 || (key >= 48 && key <= 57); }

function DateFunction() {
    ctl('txtFromDate').add(ctl('txtToDate')).datepicker({ dateFormat: 'dd/mm/yy', changeMonth: true, changeYear: true });
}

// The table is bound again: its hidden columns stay hidden
function SetDatatable() { $('.clsHideRow').hide(); }

// Look-ups: the list of LoadAjax under the box typed in; an item fills the box and its hidden code
var lookupTypes = {
    txtTest: 'Test', txtProGroup: 'Progroup', txtCategory: 'ProCategory', txtRefDr: 'ReferDr', txtTagSearch: 'RadiologyTagSearch',
    txtAssignedDr: 'Radiologist', txtRadiologist: 'Radiologist', txtNewTag: 'RadiologyTag'
};
var lookupBox;
$(document).on('keyup', 'input[type=text]', function (e) {
    var type = lookupTypes[this.id.split('_').pop()], box = this;
    if (!type || e.which == 9 || e.which == 13) return;
    $(box).siblings('input[type=hidden]').val('');
    callPage('LoadAjax', { paramData: { Type: type, sFilter: box.value } }, function (list) {
        lookupBox = box;
        $('#divLookup').html(list).css({ left: $(box).offset().left, top: $(box).offset().top + $(box).outerHeight() }).show();
    });
});
$(document).on('click', function () { $('#divLookup').hide(); });

function fill(name, code) {
    $(lookupBox).val(name).siblings('input[type=hidden]').val(code);
    $('#divLookup').hide();
}
var InsertProc = fill, InsertProGroup = fill, InsertProCategory = fill, InsertDoctor = fill, InsertRadiolgyTag = fill, InsertRadiolgyTagSearch = fill;
function InsertRadiolgist(name, code) {
    if (lookupBox.id != 'txtRadiologist') return fill(name, code);
    $('#txtRadiologist').val('');
    if ($('#ulRadiologists li[data-code="' + code + '"]').length == 0)
        $('<li></li>').attr('data-code', code).text(name + ' ').append('<img src="../img/clear.png" class="NewButton btnRemove" title="Remove" />').appendTo('#ulRadiologists');
}

// The studies (comma lists of bmcslno, bmccnt, pdcode) of the dialog open
var studies;
function studiesOf(items) {
    var list = function (name) { return $(items).map(function () { return $(this).attr('data-' + name); }).get().join(','); };
    return { bmcslno: list('bmcslno'), bmccnt: list('bmccnt'), pdcode: list('pdcode') };
}
// After a save: the error, or the list searched again
function afterSave(answer, then) {
    if (answer != 'Success') return ShowError('Error', answer);
    then();
    search();
}
function openDialog(div, title, buttons) {
    div.dialog({ title: title, modal: true, width: 450, height: 'auto', buttons: $.extend(buttons, { Close: function () { $(this).dialog('close'); } }) });
}

// Assign: the ticked rows, else the row of the icon
$(document).on('click', '.btnAssign', function () {
    var ticked = $('.chkSelectItem:checked');
    studies = studiesOf(ticked.length > 0 ? ticked : this);
    ctl('divRadiologist').html('<label>Radiologist</label> <input type="text" id="txtRadiologist" autocomplete="off" /><ul id="ulRadiologists"></ul>');
    openDialog(ctl('divRadiologist'), 'Assign Radiologist', {
        Assign: function () {
            var details = $('#ulRadiologists li').map(function () { return ',' + $(this).attr('data-code'); }).get().join('~');
            callPage('AssignStudy', $.extend({ paramData: { RadiologistDetails: details }, docode: String(DoCode) }, studies), function (answer) {
                afterSave(answer, function () { ctl('divRadiologist').dialog('close'); });
            });
        }
    });
});
$(document).on('click', '.btnRemove', function () { $(this).parent().remove(); });

$(document).on('click', '.btnPriority', function () {
    studies = studiesOf($(this).closest('td'));
    callPage('LoadPriority', $.extend({ docode: String(DoCode) }, studies), function (priority) { ctl('cmbPriority').val(priority); });
    openDialog(ctl('divPriority'), 'Set Priority', {
        Save: function () {
            callPage('savePriority', $.extend({ priority: ctl('cmbPriority').val() }, studies), function (answer) {
                afterSave(answer, function () { ctl('divPriority').dialog('close'); });
            });
        }
    });
});

// Tags: the study's tags with their sub-tags, a new tag (with a sub-tag), sub-tags of a tag, deletion
function loadTags() { callPage('LoadTag', studies, function (table) { $('#divTagList').html(table); }); }
$(document).on('click', '.clsTags', function () {
    studies = studiesOf(this);
    loadTags();
    if ($('#txtNewTag').length == 0)
        ctl('divTags').append('<div style="padding-top:8px;"><label>New tag</label> <input type="text" id="txtNewTag" autocomplete="off" /> <label>Sub-tag</label> <input type="text" id="txtNewSubTag" /></div>');
    $('#txtNewTag, #txtNewSubTag').val('');
    openDialog(ctl('divTags'), 'Tags: ' + $(this).attr('data-prodesc'), {
        Save: function () {
            var subTags = $('#txtNewSubTag').val() ? ',' + $('#txtNewSubTag').val() + ',0~' : '';
            $('#divTagList input.txtSubTag').each(function () {
                if ($(this).val()) subTags += ',' + $(this).val() + ',' + $(this).attr('data-trno') + '~';
            });
            callPage('saveTagRadiology', $.extend({ tagname: $('#txtNewTag').val(), subtaglist: subTags }, studies), function (answer) {
                afterSave(answer, function () { $('#txtNewTag, #txtNewSubTag').val(''); loadTags(); });
            });
        }
    });
});
$(document).on('click', '.btnaddnewtag', function () { $(this).closest('tr').find('input.txtSubTag').show().focus(); });
$(document).on('click', '#divTagList .btnDelete', function () {
    callPage('DeleteTagRadiology', { tagslno: parseInt($(this).attr('data-code'), 10) }, function (answer) { afterSave(answer, loadTags); });
});

$(function () {
    $('body').append('<div id="divLookup" class="divLookup" style="display:none;"></div>');
    DateFunction();
    if (ctl('hdnPageAutoRefresh').val() == 'Y')
        setInterval(function () { if ($('.ui-dialog:visible').length == 0) search(); }, 60000);
});
