// Scripts shared by the care desk pages: the warning the pages show, and the key filters of their inputs.

function ShowError(title, message) {
    $(function () {
        var box = $('#divErrorMessage').stop(true, true).empty().show();
        $('<b></b>').text(title + ': ').appendTo(box);
        $('<span></span>').text(message).appendTo(box);
        box.delay(6000).fadeOut('slow');
    });
}

// True for control keys and for a character that the pattern takes.
function keyAllowed(event, pattern) {
    var key = event.which || event.keyCode;
    return key < 32 || pattern.test(String.fromCharCode(key));
}

function ValidAlphabet(event) { return keyAllowed(event, /[A-Za-z0-9 ]/); }

function numPlusOnly(event) { return keyAllowed(event, /[0-9+]/); }

function alphabetOnly(event) { return keyAllowed(event, /[A-Za-z ]/); }
