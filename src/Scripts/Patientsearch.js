// Patient Search: the Doctor field offers the user's doctors (UserDoctors, written by the page) and puts the picked
// doctor's code into hdnDoCode; the OP/IP choice shows while "Enable Visit Search" is checked.

$(document).on('input', '.clsDictList', function () {
    var field = $(this), text = field.val().toUpperCase(), list = $('#divDictionary');
    $('[id$=_hdnDoCode]').val('');
    if (!list.length) {
        list = $('<div id="divDictionary"></div>').appendTo('body')
            .css({ position: 'absolute', background: '#fff', border: '1px solid #999', cursor: 'pointer' });
    }
    list.empty();
    $.each(text ? window.UserDoctors || [] : [], function (i, doctor) {
        if (doctor.DocName.toUpperCase().indexOf(text) >= 0) {
            $('<div class="dictItem"></div>').text(doctor.DocName).data('code', doctor.DoCode).appendTo(list);
        }
    });
    list.css({ left: field.offset().left, top: field.offset().top + field.outerHeight() }).toggle(list.children().length > 0);
});

$(document).on('click', '#divDictionary .dictItem', function () {
    $('.clsDictList').val($(this).text());
    $('[id$=_hdnDoCode]').val($(this).data('code'));
    $('#divDictionary').hide();
});

// Called by the page's script manager after every load and partial postback.
function pageLoad() {
    $('[id$=_selOPIPFilter]').toggle($('[id$=_chkVisitSearch]').is(':checked'));
}

$(document).on('change', '[id$=_chkVisitSearch]', pageLoad);
