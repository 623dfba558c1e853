// Paging of the search screen's grids: after every load and partial postback, hidHeight gets the number of grid rows
// that fit in the window below the grids' top, which the page makes the grids' page size.

var GridRowHeight = 44, GridHeaderAndPagerHeight = 60;

function SetPagingHeight() {
    var room = $(window).height() - $('[id$=_BLgrid]').offset().top - GridHeaderAndPagerHeight;
    $('[id$=_hidHeight]').val(Math.floor(room / GridRowHeight));
}

$(function () {
    SetPagingHeight();
    Sys.Application.add_load(SetPagingHeight);
});
